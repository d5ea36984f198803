Imports System.Globalization
Imports GARTERO.MVVMFramework.Converters

Public Class GuidConverterTests

    <Fact>
    Public Sub GuidConverter_RoundTripsAGuidThroughItsHyphenatedText()
        Dim converter As New GuidConverter()
        Dim id As New Guid("0f8fad5b-d9cb-469f-a165-70867728950e")
        ' The output is lowercase and hyphenated, with no braces.
        Dim text = converter.ConvertToString(Nothing, CultureInfo.InvariantCulture, id)
        Assert.Equal("0f8fad5b-d9cb-469f-a165-70867728950e", text)
        ' Braces and uppercase in the input still give the same Guid.
        Assert.Equal(id, converter.ConvertFromString(Nothing, CultureInfo.InvariantCulture, "{0F8FAD5B-D9CB-469F-A165-70867728950E}"))
    End Sub

    <Theory>
    <InlineData(GetType(String), True)>
    <InlineData(GetType(Guid), False)>
    Public Sub GuidConverter_ConvertsOnlyFromAndToString(type As Type, expected As Boolean)
        Dim converter As New GuidConverter()
        ' The same flag is expected for both directions: String is accepted, and Guid itself is
        ' not a source or target.
        Assert.Equal(expected, converter.CanConvertFrom(type))
        Assert.Equal(expected, converter.CanConvertTo(type))
    End Sub

End Class
