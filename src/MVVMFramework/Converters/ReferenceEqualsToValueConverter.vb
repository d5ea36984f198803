' Maps a bound object to one of two values by checking whether it is the very same instance as
' ObjectToCheckAgainst. The non-generic base holds the comparison object as a dependency property
' so it can itself be bound in XAML. The generic class does the test, and the Visibility and Brush
' subclasses fix the result type.
Imports System.Globalization
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Data
Imports System.Windows.Media

Namespace MVVMFramework.Converters
Public Class BaseReferenceEqualsToValueConverter
    Inherits DependencyObject

    ''' <summary>
    ''' No metadata is given, so the default is null and there is no change callback.
    ''' </summary>
    Public Shared ReadOnly ObjectToCheckAgainstProperty As DependencyProperty = DependencyProperty.Register(
       "ObjectToCheckAgainst",
       GetType(Object),
       GetType(BaseReferenceEqualsToValueConverter))

    Public Property ObjectToCheckAgainst As Object
        Get
            Return GetValue(ObjectToCheckAgainstProperty)
        End Get
        Set(ByVal value As Object)
            SetValue(ObjectToCheckAgainstProperty, value)
        End Set
    End Property
End Class

Public Class ReferenceEqualsToValueConverter(Of T)
    Inherits BaseReferenceEqualsToValueConverter
    Implements IValueConverter

    ''' <summary>
    ''' Neither result has a default. For Brush both start as Nothing, and for Visibility both start
    ''' as Visible, so they must be set to see a difference.
    ''' </summary>
    Public Property ReferenceNotEqualsValue As T

    Public Property ReferenceEqualsValue As T

    Public Function Convert(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As CultureInfo) As Object Implements IValueConverter.Convert

        ' Two nulls do not count as the same reference. Null on either side gives the not-equal
        ' value.
        If value Is Nothing OrElse ObjectToCheckAgainst Is Nothing Then
            Return ReferenceNotEqualsValue
        End If

        ' This tests identity, not Equals, so two separate string instances with the same text
        ' still give ReferenceNotEqualsValue.
        Return If(Object.ReferenceEquals(value, ObjectToCheckAgainst), ReferenceEqualsValue, ReferenceNotEqualsValue)
    End Function

    Public Function ConvertBack(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
        ' Display only. Writing back throws.
        Throw New NotImplementedException("ReferenceEqualsToValueConverter(Of T).ConvertBack: Not implemented")
    End Function
End Class

Public Class ReferenceEqualsToVisibilityConverter
    Inherits ReferenceEqualsToValueConverter(Of Visibility)
End Class

Public Class ReferenceEqualsToBrushConverter
    Inherits ReferenceEqualsToValueConverter(Of Brush)
End Class
End Namespace
