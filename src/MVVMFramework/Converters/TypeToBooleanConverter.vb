' Gives True when the exact type of the bound value equals Type, otherwise False.
Namespace MVVMFramework.Converters
Public Class TypeToBooleanConverter
	Inherits TypeToConverter(Of Boolean)

	Public Sub New()
		Me.TrueValue = True
		Me.FalseValue = False
	End Sub
End Class
End Namespace
