' Shows the element (Visible) when the string matches StringValue, and collapses it otherwise.
Imports System.Windows

Namespace MVVMFramework.Converters
Public Class StringToVisibilityConverter
	Inherits StringToValueConverter(Of Visibility)

	Public Sub New()
		Me.TrueValue = Visibility.Visible
		Me.FalseValue = Visibility.Collapsed
	End Sub
End Class
End Namespace
