' Maps a double to one of two configured values, depending on whether it equals ValueToMatch. A
' generic base holds the comparison, and the Boolean and Visibility subclasses only preset the two
' results. Conversion runs one way only.
Imports System.Globalization
Imports System.Windows
Imports System.Windows.Controls

Namespace MVVMFramework.Converters
Public MustInherit Class DoubleToValueConverter(Of T)
    Inherits BaseMarkupConverter

    Public Property EqualValue As T

    Public Property NotEqualValue As T

    ''' <summary>
    ''' Defaults to 0, so a converter left unset treats 0.0 as the match.
    ''' </summary>
    Public Property ValueToMatch As Double

    Public Overrides Function Convert(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As CultureInfo) As Object
        If (value Is Nothing) Then
            Return NotEqualValue
        End If
        ' Only a boxed Double passes, so an Integer 3 or the string "3" gives NotEqualValue even
        ' when ValueToMatch is 3.
        If (Not TypeOf (value) Is Double) Then
            Return NotEqualValue
        End If
        ' The equality is exact, so a computed 0.1 + 0.2 does not match a ValueToMatch of 0.3.
        Return If(CDbl(value) = ValueToMatch, EqualValue, NotEqualValue)
    End Function

    Public Overrides Function ConvertBack(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As CultureInfo) As Object
        ' There is no way back, so the binding must be one-way.
        Throw New NotImplementedException()
    End Function
End Class

Public Class DoubleToBooleanConverter
    Inherits DoubleToValueConverter(Of Boolean)

    Public Sub New()
        EqualValue = True
        NotEqualValue = False
    End Sub
End Class

Public Class DoubleToVisibilityConverter
    Inherits DoubleToValueConverter(Of Visibility)

    Public Sub New()
        EqualValue = Visibility.Visible
        ' Non-matching values collapse the element, so it takes no layout space.
        NotEqualValue = Visibility.Collapsed
    End Sub
End Class
End Namespace
