' Holds one named string value for a web request. The name is read-only after construction because
' WebParameters uses it as the lookup key, while the value can still be changed.
Namespace WWW
Public Class WebParameter

    Private _name As String
    Private _value As String

    Public ReadOnly Property Name() As String
        Get
            Return _name
        End Get
    End Property

    Public Property Value() As String
        Get
            Return _value
        End Get
        Set(ByVal value As String)
            _value = value
        End Set
    End Property

    Public Sub New(name As String, value As String)
        _name = name
        _value = value
    End Sub

End Class
End Namespace
