Imports GARTERO.Extensions

Partial Public Class ErrorDialogView
End Class
