' Maps a match against StringValue to True, and anything else to False.
Namespace MVVMFramework.Converters
Public Class StringToBooleanConverter
	Inherits StringToValueConverter(Of Boolean)

	Public Sub New()
		Me.TrueValue = True
		Me.FalseValue = False
	End Sub
End Class
End Namespace
