' Multi-binding counterpart that yields ReferenceEqualsValue only when every bound value is the
' same non-null instance as the first. Its result properties are set per subclass, as in the
' single-value version.
Imports System.Globalization
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Data
Imports System.Windows.Media

Namespace MVVMFramework.Converters
Public Class ReferenceEqualsToValueMultiConverter(Of T)
   Inherits BaseReferenceEqualsToValueConverter
   Implements IMultiValueConverter

   Public Property ReferenceNotEqualsValue As T

   Public Property ReferenceEqualsValue As T

   Public Function Convert(ByVal values As Object(), ByVal targetType As Type, ByVal parameter As Object, ByVal culture As CultureInfo) As Object Implements IMultiValueConverter.Convert
      ' A missing array, fewer than two values, or a null first value all give the not-equal
      ' result.
      If values Is Nothing Then Return ReferenceNotEqualsValue
      If (values.Count < 2) Then Return ReferenceNotEqualsValue
      If (values(0) Is Nothing) Then Return ReferenceNotEqualsValue

      Dim result = True
      Dim baseObject = values(0)
      ' The loop starts with the first value itself, which trivially matches, and stops at the
      ' first null or different instance. Given {a, a, b}, the third item sets result to False and
      ' ends the loop.
      For Each targetObject In values
         If (targetObject Is Nothing) Then
            result = False
            Exit For
         End If

         ' Compares identity only, so objects that are equal by Equals but distinct still fail.
         result = Object.ReferenceEquals(baseObject, targetObject)
         If (result = False) Then
            Exit For
         End If
      Next

      ' The result stays True only when every element proved identical to the first.
      Return If(result, ReferenceEqualsValue, ReferenceNotEqualsValue)
   End Function

   Public Function ConvertBack(ByVal value As Object, ByVal targetTypes As Type(), ByVal parameter As Object, ByVal culture As CultureInfo) As Object() Implements IMultiValueConverter.ConvertBack
      ' Display only. Writing back throws.
      Throw New NotImplementedException("ReferenceEqualsToValueMultiConverter(Of T).ConvertBack: Not implemented")
   End Function
End Class
Public Class ReferenceEqualsToBrushMultiConverter
   Inherits ReferenceEqualsToValueMultiConverter(Of Brush)

End Class
Public Class ReferenceEqualsToVisibilityMultiConverter
   Inherits ReferenceEqualsToValueMultiConverter(Of Visibility)

End Class
''' <summary>
''' Both results default to False here, so the output is always False until ReferenceEqualsValue is
''' set to True.
''' </summary>
Public Class ReferenceEqualsToBooleanMultiConverter
    Inherits ReferenceEqualsToValueMultiConverter(Of Boolean)

End Class
End Namespace
