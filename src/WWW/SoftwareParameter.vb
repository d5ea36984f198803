' Holds one named on/off flag with an alias and an expiry date; SoftwareParameters keys these
' items by Name.
Namespace WWW
Public Class SoftwareParameter

    Public Property AliasName As String
    Public Property Name As String
    Public Property Value As Boolean
    Public Property ExpiryDate As Date

    Public Sub New()
    End Sub

    Public Sub New(name As String, aliasName As String, value As Boolean, expiryDate As DateTime)
        Me.Name = name
        Me.Value = value
        Me.ExpiryDate = expiryDate
        Me.AliasName = aliasName
    End Sub

End Class
End Namespace
