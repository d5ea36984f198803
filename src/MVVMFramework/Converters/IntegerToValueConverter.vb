' Maps an integer to one of two configured values, depending on whether it equals ValueToMatch.
' The generic base does the test, and the Boolean and Visibility subclasses only preset the two
' results. Conversion runs one way only.
Imports System.Globalization
Imports System.Windows
Imports System.Windows.Controls

Namespace MVVMFramework.Converters
Public MustInherit Class IntegerToValueConverter(Of T)
    Inherits BaseMarkupConverter

    Public Property EqualValue As T

    Public Property NotEqualValue As T

    ''' <summary>
    ''' Defaults to 0, so an unset converter matches zero.
    ''' </summary>
    Public Property ValueToMatch As Integer

    Public Overrides Function Convert(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As CultureInfo) As Object
        If (value Is Nothing) Then
            Return NotEqualValue
        End If
        ' Only a boxed Integer passes, so a Long 5, a Short 5 or a Double 5.0 gives NotEqualValue
        ' even when ValueToMatch is 5.
        If (Not TypeOf (value) Is Integer) Then
            Return NotEqualValue
        End If

        ' For example, with ValueToMatch 2, a count of 2 gives EqualValue and a count of 3 gives
        ' NotEqualValue.
        Return If(CInt(value) = ValueToMatch, EqualValue, NotEqualValue)
    End Function

    Public Overrides Function ConvertBack(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As CultureInfo) As Object
        ' No way back, so the binding must be one-way.
        Throw New NotImplementedException()
    End Function
End Class

Public Class IntegerToBooleanConverter
    Inherits IntegerToValueConverter(Of Boolean)

    Public Sub New()
        EqualValue = True
        NotEqualValue = False
    End Sub
End Class

Public Class IntegerToVisibilityConverter
    Inherits IntegerToValueConverter(Of Visibility)

    Public Sub New()
        EqualValue = Visibility.Visible
        ' Non-matching integers collapse the element rather than only hiding it.
        NotEqualValue = Visibility.Collapsed
    End Sub
End Class
End Namespace
