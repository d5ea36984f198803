' Reports whether the bound item is in a configured ObservableCollection. Null input, a wrong type
' or a missing collection all give False. It answers one way only.
Imports System.Globalization
Imports System.Windows.Data
Imports System.Collections.ObjectModel

Namespace MVVMFramework.Converters
Public Class IsItemInCollectionToBooleanConverter(Of T)
    Implements IValueConverter

    ''' <summary>
    ''' The converter does not subscribe to collection changes. Adding an item later does not by
    ''' itself re-run the binding.
    ''' </summary>
    Public Property Collection As ObservableCollection(Of T)

    Public Function Convert(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As CultureInfo) As Object _
          Implements IValueConverter.Convert
        If (value Is Nothing) Then
            Return False
        End If
        ' A value of another type gives False rather than a cast error.
        If (Not TypeOf value Is T) Then
            Return False
        End If
        If (Collection Is Nothing) Then
            Return False
        End If

        Dim item = CType(value, T)
        ' Contains uses the default equality of T, so an overridden Equals decides membership.
        Return Collection.Contains(item)
    End Function

    Public Function ConvertBack(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As CultureInfo) As Object _
          Implements IValueConverter.ConvertBack
        Throw New NotImplementedException
    End Function
End Class
End Namespace
