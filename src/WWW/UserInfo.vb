' Reads the user's licence and contact details from the UserInfo table of a SQL Server Compact
' database, which holds one row per app type plus major version. The constructor makes sure a row
' exists for the current version. An empty table gets a bare row, a licensed previous-version row
' whose support has not expired is copied in full, and otherwise the contact details of the most
' recently updated row are copied. Each property runs its own query through GetValue, so values
' are read fresh and missing rows or NULL columns yield defaults.
Imports System.Data.SqlServerCe
Imports System.ComponentModel
Imports System.Text
Imports GARTERO.Logging

Namespace WWW
Public Class UserInfo

    Private _connection As SqlCeConnection
    Private _logger As ILogger = CoreApplicationServices.LogManager.GetLogger

    ''' <summary>
    ''' The connection must already be open, because EnsureDataExists queries it straight away.
    ''' </summary>
    Public Sub New(connection As SqlCeConnection)
        _connection = connection

        ' Sets up this table with the basic data
        EnsureDataExists()
    End Sub

    Public ReadOnly Property Address1() As String
        Get
            Return GetString("Address1")
        End Get
    End Property


    Public ReadOnly Property Address2() As String
        Get
            Return GetString("Address2")
        End Get
    End Property


    Public ReadOnly Property Address3() As String
        Get
            Return GetString("Address3")
        End Get
    End Property


    Public ReadOnly Property LicenceCode() As String
        Get
            ' GetString yields an empty string rather than Nothing for a missing value, so ToUpper
            ' never receives Nothing.
            Return GetString("LicenceCode").ToUpper
        End Get
    End Property

    Public ReadOnly Property LicenceCodeWithDashes() As String
        Get
            'BXXXX-XXXXX-XXXXX-XXXXX-XXXXX
            Dim modifiedCode As String
            Dim code As String = LicenceCode
            ' Only a 25-character code is grouped: "ABCDEFGHIJKLMNOPQRSTUVWXY" becomes
            ' "ABCDE-FGHIJ-KLMNO-PQRST-UVWXY". Any other length is returned unchanged.
            If (Not String.IsNullOrEmpty(code)) AndAlso (code.Length = 25) Then
                modifiedCode = code.Substring(0, 5) & "-" &
                               code.Substring(5, 5) & "-" &
                               code.Substring(10, 5) & "-" &
                               code.Substring(15, 5) & "-" &
                               code.Substring(20, 5)
            Else
                modifiedCode = code
            End If
            Return modifiedCode

        End Get
    End Property

    Public ReadOnly Property Company() As String
        Get
            Return GetString("Company")
        End Get
    End Property


    Public ReadOnly Property Email() As String
        Get
            Return GetString("Email")
        End Get
    End Property


    Public ReadOnly Property Fax() As String
        Get
            Return GetString("Fax")
        End Get
    End Property


    Public ReadOnly Property LastUpdated() As Date
        Get
            ' A missing or NULL date returns the fixed default passed here rather than GetDate's
            ' own default.
            Return GetDate("LastUpdated", #5/30/1977#)
        End Get
    End Property


    Public ReadOnly Property LicenceExpiry() As Date
        Get
            Return GetDate("LicenceExpiry", #5/30/1977#)
        End Get
    End Property


    Public ReadOnly Property Mobile() As String
        Get
            Return GetString("Mobile")
        End Get
    End Property


    Public ReadOnly Property Password() As String
        Get
            Return GetString("Password")
        End Get
    End Property


    Public ReadOnly Property Postcode() As String
        Get
            Return GetString("Postcode")
        End Get
    End Property


    Public ReadOnly Property SupportExpiry() As Date
        Get
            Return GetDate("SupportExpiry", #5/30/1977#)
        End Get
    End Property


    Public ReadOnly Property Tel() As String
        Get
            Return GetString("Tel")
        End Get
    End Property


    Public ReadOnly Property VatNumber() As String
        Get
            Return GetString("VatNumber")
        End Get
    End Property

    Public ReadOnly Property UserID() As Integer
        Get
            ' A missing row or a NULL UserID reads as 0.
            Dim rtn As Integer = CInt(GetValue("UserID", 0))
            Return rtn
        End Get
    End Property

    Public ReadOnly Property UserName() As String
        Get
            Return GetString("UserName")
        End Get
    End Property

    ''' <summary>
    ''' Returns the bytes exactly as SaveUserInfo.SetHashCode stored them, still protected. No row,
    ''' a NULL value or any read error gives Nothing.
    ''' </summary>
    Public ReadOnly Property HashCode() As Byte()
        Get
            Dim v As Byte()
            Dim str As String = "SELECT HashCode FROM UserInfo WHERE SoftwareTypeID = @a"
            Dim cmd As SqlCeCommand = New SqlCeCommand(str, _connection)
            cmd.Parameters.Add(New SqlCeParameter("@a", CoreApplicationServices.AppType & CoreApplicationServices.AppMajor.ToString))
            Dim dr As SqlCeDataReader = cmd.ExecuteReader()

            Try
                If dr.Read() Then
                    ' A NULL column cannot be cast to Byte(), so that case lands in the catch and
                    ' returns Nothing.
                    v = CType(dr("HashCode"), Byte())
                Else
                    v = Nothing
                End If
            Catch ex As Exception
                v = Nothing
            Finally
                dr.Close()
                dr = Nothing

                cmd.Dispose()
                cmd = Nothing
            End Try

            Return v
        End Get
    End Property

    ''' <summary>
    ''' Inserts a row holding only the current SoftwareTypeID and LastUpdated, so every other
    ''' property reads its default. Errors are logged and swallowed, which lets the constructor
    ''' finish with no row.
    ''' </summary>
    Private Sub AddBasicRecord()
        Try

            Using trans As SqlCeTransaction = _connection.BeginTransaction()
                Using cmd As SqlCeCommand = New SqlCeCommand("INSERT INTO UserInfo (SoftwareTypeID, LastUpdated) VALUES (@a, @b)", _connection)
                    cmd.Parameters.Add(New SqlCeParameter("@a", CoreApplicationServices.AppType & CoreApplicationServices.AppMajor.ToString))
                    cmd.Parameters.Add(New SqlCeParameter("@b", Date.Now.ToString("yyyy-MM-dd HH:mm:ss")))
                    cmd.ExecuteNonQuery()

                End Using
                trans.Commit(CommitMode.Immediate)
            End Using
            _logger.Info("AddBasicRecord", "AddBasicRecord completed")
        Catch ex As Exception
            _logger.ErrorException("AddBasicRecord", ex)
        End Try
    End Sub

    Private Sub AddFullyPopulatedRecord()
        ' Copies the contents of the PREVIOUS version to the new version (most likely because of an upgrade, but could possibly be any blank scenario)
        Try
            Dim sb As New StringBuilder
            ' Copies the previous version's row, including licence, password and hash code, under
            ' the current SoftwareTypeID.
            sb.AppendLine("INSERT INTO UserInfo ( UserName, UserID, Company, Address1, Address2, Address3, Postcode, Email, Tel, Mobile, Fax, VatNumber, LicenceCode, Password, HashCode, SupportExpiry, LicenceExpiry, SoftwareTypeID ) ")
            sb.AppendLine("SELECT UserName, UserID, Company, Address1, Address2, Address3, Postcode, Email, Tel, Mobile, Fax, VatNumber, LicenceCode, Password, HashCode, SupportExpiry, LicenceExpiry, '" & Utils.EscapeQuoteSQL(CoreApplicationServices.AppTypeAndAppMajor) & "' ")
            ' Arithmetic binds tighter than &, so AppMajor - 1 is computed before concatenation;
            ' with AppMajor 5, the source row's ID is AppType followed by 4.
            sb.AppendLine("FROM UserInfo WHERE SoftwareTypeID = '" & Utils.EscapeQuoteSQL(CoreApplicationServices.AppType) & CoreApplicationServices.AppMajor - 1 & "'")

            Using trans As SqlCeTransaction = _connection.BeginTransaction()
                Using cmd As SqlCeCommand = New SqlCeCommand(sb.ToString, _connection)
                    cmd.Parameters.Add(New SqlCeParameter("@a", CoreApplicationServices.AppType & CoreApplicationServices.AppMajor - 1))
                    cmd.ExecuteNonQuery()

                End Using
                trans.Commit(CommitMode.Immediate)
            End Using
        Catch ex As Exception
            _logger.ErrorException("AddFullyPopulatedRecord", ex)
        End Try
    End Sub

    Private Sub AddPopulatedRecord()
        ' Copies the most recent AssociateBasic record and adds it to the current appver slot
        Try
            Dim sb As New StringBuilder
            sb.Append("INSERT INTO UserInfo (SoftwareTypeID, UserName, Company, Address1, Address2, Address3, Postcode, Email, Tel, Mobile, Fax, VatNumber, LastUpdated) ")
            ' Copies only the contact fields from the row with the latest LastUpdated, whatever
            ' its version, and stamps GETDATE(). UserID, licence, password, hash code and expiry
            ' dates stay NULL, so they read as defaults.
            sb.Append(String.Format("SELECT TOP 1 '{0}' AS SoftwareTypeID, UserName, Company, Address1, Address2, Address3, Postcode, Email, Tel, Mobile, Fax, VatNumber, GETDATE() FROM UserInfo ORDER BY LastUpdated DESC", Utils.EscapeQuoteSQL(CoreApplicationServices.AppTypeAndAppMajor)))

            Using trans As SqlCeTransaction = _connection.BeginTransaction()
                Using cmd As SqlCeCommand = New SqlCeCommand(sb.ToString, _connection)
                    cmd.ExecuteNonQuery()

                End Using
                trans.Commit(CommitMode.Immediate)
            End Using
        Catch ex As Exception
            _logger.ErrorException("AddPopulatedRecord", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Inserts a row only when the current version has none, choosing the first path that applies:
    ''' an empty table, then an upgradable previous-version row, then a copy of the latest row.
    ''' </summary>
    Private Sub EnsureDataExists()
        If Not IsAlreadyThere() Then
            If IsFirstRecord() Then
                AddBasicRecord()
            ElseIf IsUpgradable() Then
                AddFullyPopulatedRecord()
            Else
                AddPopulatedRecord()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Every caller in this class passes its own default, so the optional default here is not
    ''' reached by them.
    ''' </summary>
    Private Function GetDate(fieldName As String, Optional defaultValue As Date = #12/31/2099#) As Date
        Return CDate(GetValue(fieldName, defaultValue))
    End Function

    Private Function GetString(fieldName As String) As String
        Return CStr(GetValue(fieldName))
    End Function

    ''' <summary>
    ''' fieldName is placed into the SQL text as a column name. ExecuteScalar returns Nothing when
    ''' no row matches and DBNull when the column is NULL; both cases give defaultValue, which is an
    ''' empty string unless a caller passes one.
    ''' </summary>
    Private Function GetValue(fieldName As String, Optional defaultValue As Object = "") As Object
        Using cmd As SqlCeCommand = New SqlCeCommand("SELECT " & fieldName & " FROM UserInfo WHERE SoftwareTypeID = @a", _connection)
            cmd.Parameters.Add(New SqlCeParameter("@a", CoreApplicationServices.AppTypeAndAppMajor))
            Dim v As Object = cmd.ExecuteScalar()

            If v Is Nothing Then
                Return defaultValue
            End If

            If IsDBNull(v) Then
                Return defaultValue
            End If

            Return v
        End Using
    End Function

    Private Function IsAlreadyThere() As Boolean
        Using sql As SqlCeCommand = New SqlCeCommand("SELECT COUNT(*) FROM UserInfo WHERE SoftwareTypeID = @a", _connection)
            sql.Parameters.Add(New SqlCeParameter("@a", CoreApplicationServices.AppTypeAndAppMajor))
            Return CInt(sql.ExecuteScalar()) > 0
        End Using
    End Function

    ' Is the very first record OR have we not used this thing before OR is there a table but it is EMPTY?
    Private Function IsFirstRecord() As Boolean
        ' A table with zero rows counts as the first record. COUNT(*) returns one row, so in
        ' practice the Read-failed branch that returns False is not reached.
        Dim cmd As SqlCeCommand = New SqlCeCommand("SELECT COUNT(*) FROM UserInfo", _connection)
        Dim rdr As SqlCeDataReader = cmd.ExecuteReader()
        cmd.Dispose()

        If rdr.Read Then
            If Int32.Parse(rdr.Item(0).ToString) > 0 Then
                IsFirstRecord = False
            Else
                IsFirstRecord = True
            End If
        Else
            IsFirstRecord = False
        End If
        rdr.Close()
        rdr = Nothing
    End Function

    Private Function IsUpgradable() As Boolean
        ' A previous-version row qualifies only if its licence code is not DEMO and its
        ' SupportExpiry is on or after now, which is compared as formatted text. Any one matching
        ' row makes the data upgradable.
        Dim cmd As SqlCeCommand = New SqlCeCommand("SELECT * FROM UserInfo WHERE [LicenceCode] <> 'DEMO' AND SoftwareTypeID = '" & Utils.EscapeQuoteSQL(CoreApplicationServices.AppType) & CoreApplicationServices.AppMajor - 1 & "' AND SupportExpiry >= '" & Date.Now.ToString("yyyy-MM-dd HH:mm:ss") & "'", _connection)
        Dim rdr As SqlCeDataReader = cmd.ExecuteReader()
        cmd.Dispose()

        cmd = Nothing

        If rdr.Read Then
            IsUpgradable = True
        Else
            IsUpgradable = False
        End If
        rdr.Close()
    End Function

End Class
End Namespace
