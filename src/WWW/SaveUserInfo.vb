' Writes user data into the local SQL Server Compact database through the connection held by an
' AccessController. The protected hash code and single-field updates go to the UserInfo row for
' the current app type plus major version, while named flags go to the Parameters table keyed by
' app type alone. Each write runs in its own transaction, committed immediately.
' SoftwareParameters uses SetParameter to persist the values it downloads from the server.
Imports System.Data.SqlServerCe
Imports System.Security
Imports System.Security.Cryptography
Imports System.Text

Namespace WWW
Friend Class SaveUserInfo

    Private _accessController As AccessController

    Public Sub New(accessController As AccessController)
        _accessController = accessController
    End Sub

    Public Sub SetHashCode(code As String)

        ' The code is protected with Windows ProtectedData under the CurrentUser scope with a
        ' fixed ASCII entropy string, so only the same Windows account, supplying the same
        ' entropy, can unprotect the stored bytes.
        Dim bytApp() As Byte = System.Text.Encoding.ASCII.GetBytes(code)
        Dim bytScope() As Byte = System.Text.Encoding.ASCII.GetBytes("HASH_ENTROPY_PLACEHOLDER")
        Dim bytEncrypted() As Byte = ProtectedData.Protect(bytApp, bytScope, DataProtectionScope.CurrentUser)

        Using trans As SqlCeTransaction = _accessController.DbConnection.Connection.BeginTransaction()
            Using cmd As New SqlCeCommand("UPDATE UserInfo SET HashCode = @a WHERE SoftwareTypeID = @b", _accessController.DbConnection.Connection)
                cmd.Parameters.Add(New SqlCeParameter("@a", bytEncrypted))
                cmd.Parameters.Add(New SqlCeParameter("@b", CoreApplicationServices.AppType & CoreApplicationServices.AppMajor))
                cmd.ExecuteNonQuery()
            End Using
            trans.Commit(CommitMode.Immediate)
        End Using
    End Sub

    ''' <summary>
    ''' Acts as an upsert: the existing row for this app type and name is deleted, then a new one is
    ''' inserted. Names longer than 255 characters are ignored without error, and an omitted date
    ''' falls back to the fixed default.
    ''' </summary>
    Public Sub SetParameter(parameterName As String, parameterAlias As String, parameterValue As Boolean, Optional ByRef parameterDate As Date = #12/31/2099#)
        If parameterName.Length <= 255 Then
            Using trans As SqlCeTransaction = _accessController.DbConnection.Connection.BeginTransaction
                Dim sql As String = "DELETE FROM Parameters WHERE (SoftwareTypeID = @a) AND (ParameterName = @b)"
                Using cmd As New SqlCeCommand(sql, _accessController.DbConnection.Connection)
                    cmd.Parameters.Add(New SqlCeParameter("@a", CoreApplicationServices.AppType))
                    cmd.Parameters.Add(New SqlCeParameter("@b", parameterName))
                    cmd.ExecuteNonQuery()
                End Using
                sql = "INSERT INTO Parameters (SoftwareTypeID, ParameterName, ParameterAlias, ParameterValue, ParameterDate) VALUES (@a, @b, @c, @d, @e)"
                Using cmd As New SqlCeCommand(sql, _accessController.DbConnection.Connection)
                    cmd.Parameters.Add(New SqlCeParameter("@a", CoreApplicationServices.AppType))
                    cmd.Parameters.Add(New SqlCeParameter("@b", parameterName))
                    cmd.Parameters.Add(New SqlCeParameter("@c", parameterAlias))
                    cmd.Parameters.Add(New SqlCeParameter("@d", parameterValue))
                    cmd.Parameters.Add(New SqlCeParameter("@e", parameterDate))
                    cmd.ExecuteNonQuery()
                End Using
                trans.Commit(CommitMode.Immediate)
            End Using
        End If
    End Sub

    ''' <summary>
    ''' fieldName is placed into the SQL text as a column name, so it must name an actual UserInfo
    ''' column. Every call also stamps LastUpdated with the current time.
    ''' </summary>
    Public Sub SetValue(fieldName As String, fieldValue As Object)
        Using trans As SqlCeTransaction = _accessController.DbConnection.Connection.BeginTransaction()
            Using cmd As New SqlCeCommand("UPDATE UserInfo SET " & fieldName & " = @a, LastUpdated  = @b WHERE SoftwareTypeID = @c", _accessController.DbConnection.Connection)
                cmd.Parameters.Add(New SqlCeParameter("@a", fieldValue))
                cmd.Parameters.Add(New SqlCeParameter("@b", Now))
                cmd.Parameters.Add(New SqlCeParameter("@c", CoreApplicationServices.AppType & CoreApplicationServices.AppMajor))
                cmd.ExecuteNonQuery()
            End Using
            trans.Commit(CommitMode.Immediate)
        End Using
    End Sub

End Class
End Namespace
