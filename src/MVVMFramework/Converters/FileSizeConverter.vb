' Formats a byte count as text scaled to KB, MB, GB or TB with two decimals. Anything other than
' the four accepted integer types, or null, gives an empty string.
Imports System.Globalization

Namespace MVVMFramework.Converters
Public Class FileSizeConverter
    Inherits BaseMarkupConverter

    Public Overrides Function Convert(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As CultureInfo) As Object
        If value Is Nothing Then Return String.Empty

        ' Short, Byte, Double and other numeric types fall outside this test and yield an empty
        ' string.
        If ((TypeOf value Is Integer) _
                    Or (TypeOf value Is Long) _
                    Or (TypeOf value Is UInteger) _
                    Or (TypeOf value Is ULong)) Then
            ' A ULong above Long's range makes CLng throw an overflow.
            Dim longValue = CLng(value)

            ' The thresholds are strict, so exactly 1048576 bytes shows as "1024.00 KB", not "1.00
            ' MB".
            If (longValue > OneTeraByte) Then
                Return String.Format("{0:F2} TB", (longValue / OneTeraByte))
            End If

            If (longValue > OneGigaByte) Then
                Return String.Format("{0:F2} GB", (longValue / OneGigaByte))
            End If

            If (longValue > OneMegaByte) Then
                Return String.Format("{0:F2} MB", (longValue / OneMegaByte))
            End If

            ' Everything at or under one megabyte lands here: 512 bytes gives "0.50 KB", and
            ' negative counts are shown in KB too.
            Return String.Format("{0:F2} KB", (longValue / OneKiloByte))
        End If

        Return String.Empty
    End Function

    Public Overrides Function ConvertBack(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As CultureInfo) As Object
        Throw New NotImplementedException()
    End Function

    ''' <summary>
    ''' The constants are Decimal, so each division is done in decimal arithmetic before it is
    ''' formatted.
    ''' </summary>
    Private Const OneKiloByte As Decimal = 1024D
    Private Const OneMegaByte As Decimal = OneKiloByte * 1024D
    Private Const OneGigaByte As Decimal = OneMegaByte * 1024D
    Private Const OneTeraByte As Decimal = OneGigaByte * 1024D
End Class
End Namespace
