' Collects web parameters keyed by name. AddItem wraps a name and value in a new parameter, and a
' repeated name makes Add throw ArgumentException.
Imports System.Collections.ObjectModel
Imports GARTERO.WWW

Namespace WWW
Public Class WebParameters
    Inherits KeyedCollection(Of String, WebParameter)


    Protected Overrides Function GetKeyForItem(item As WebParameter) As String
        Return item.Name
    End Function

    Public Function AddItem(name As String, value As String) As WebParameter
        Dim param As New WebParameter(name, value)
        Me.Add(param)
        Return param
    End Function

End Class
End Namespace
