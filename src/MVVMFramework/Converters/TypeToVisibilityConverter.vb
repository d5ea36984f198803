' TypeToConverter for Visibility. TrueValue and FalseValue keep their default values until they
' are assigned.
Imports System.Windows

Namespace MVVMFramework.Converters
Public Class TypeToVisibilityConverter
	Inherits TypeToConverter(Of Visibility)

End Class
End Namespace
