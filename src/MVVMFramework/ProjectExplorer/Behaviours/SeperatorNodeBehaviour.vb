' A node behaviour whose Name is the fixed string "-". All its other settings are inherited
' unchanged.
Imports GARTERO.MVVMFramework.ProjectExplorer.Behaviours

Namespace MVVMFramework.ProjectExplorer.Behaviours
Public Class SeperatorNodeBehaviour
	Inherits BaseNodeBehaviour

	Public Overrides ReadOnly Property Name As String
		Get
			Return "-"
		End Get
	End Property

End Class
End Namespace
