' Decides whether the application may run by combining a local SQL Server Compact registration
' database with licence data fetched from a web service. Initialize must run first: it creates or
' migrates the database file and opens the shared DbConnection, which UserInfo and MetaInfo read
' lazily. AllowAccess then refreshes licence dates over the web, verifies the stored hash code,
' shows the registration view when needed, and can compare the support expiry with the entry
' assembly's build time. On success it starts a Heartbeat that posts to the server every ten
' minutes, while MetaInfo keeps the last server time and local clock offset as name/value rows.
Imports System
Imports System.ComponentModel
Imports System.Data
Imports System.Data.SqlServerCe
Imports System.IO
Imports System.Management
Imports System.Reflection
Imports System.Runtime.InteropServices
Imports System.Text
Imports System.Windows.Forms
Imports System.Xml
Imports System.Linq
Imports GARTERO.IO
Imports GARTERO.IO.Installer
Imports GARTERO.Logging
Imports GARTERO.Validation
Imports Newtonsoft.Json

Namespace WWW

    ''' <summary>
    ''' Callers must run Initialize before touching UserInfo, MetaInfo or any web method, because
    ''' those read _dbConnection, which stays Nothing until Initialize assigns it.
    ''' </summary>
    Public Class AccessController

#Region "Fields"

		''' <summary>
		''' Assigned once in Initialize and shared by UserInfo and MetaInfo, both created on first
		''' use.
		''' </summary>
		Private _dbConnection As DbConnection
		Private _logger As ILogger
		Private _metaInfo As MetaInfo
		''' <summary>
		''' Set only after the registration view closes without being cancelled; stays 0 otherwise.
		''' </summary>
		Private _selectedRegOptionValue As Integer
		Private _softwareParameters As New SoftwareParameters(Me)
		Private _userInfo As UserInfo

#End Region

		''' <summary>
		''' Raised before the view model is built and the splash screen is hidden, so listeners can
		''' react before the view opens.
		''' </summary>
		Public Event RegistrationWizardNeedsDisplaying()

#Region "Enumerations"

        Public Enum CheckForUpdatesLevel
            ShowAllMessages
            ShowOnlyIfNewVersionAvailable
            ShowNoVersionAvailable
        End Enum

#End Region

#Region "Constructors"

		Friend Sub New()
			' Only the logger is set here; the database is opened later by Initialize.
			_logger = CoreApplicationServices.LogManager.GetLogger()
		End Sub

#End Region

#Region "Properties"

		Public ReadOnly Property IsDemoVersion As Boolean
			Get
				' Demo status depends only on the stored licence code matching
				' MagicStrings.DEMO_LicenceCode, not on any date.
				Return (UserInfo.LicenceCode = MagicStrings.DEMO_LicenceCode)
			End Get
		End Property

        Public ReadOnly Property IsSupportCurrent As Boolean
            Get
                ' Compared against the server time stored by the last successful GetLicenceInfo
                ' call rather than the local clock; until a server time is saved, MetaInfo's
                ' default applies.
                Return (UserInfo.SupportExpiry > ServerTime)
            End Get
        End Property

        Public ReadOnly Property LocalTimeOffset As Double
            Get
                ' Seconds by which the stored server time was ahead of the local clock when it was
                ' saved; see MetaInfo.SetServerTime.
                Return MetaInfo.LocalTimeOffset
            End Get
        End Property

        ''' <summary>
        ''' Passed by reference to the registration view model in AllowAccess, which is where its
        ''' options can be filled and read.
        ''' </summary>
        Private _RegOptions As New List(Of RegistrationScreenOption)
        Public ReadOnly Property RegOptions As List(Of RegistrationScreenOption)
            Get
                Return _RegOptions
            End Get
        End Property

        Public ReadOnly Property SelectedRegOptionValue As Integer
            Get
                SelectedRegOptionValue = _selectedRegOptionValue
                Return SelectedRegOptionValue
            End Get
        End Property

        ''' <summary>
        ''' Last server time saved in the MetaData table, not a live query.
        ''' </summary>
        Public ReadOnly Property ServerTime As DateTime
            Get
                Return MetaInfo.ServerTime
            End Get
        End Property

        Public ReadOnly Property SoftwareParameters As SoftwareParameters
            Get
                SoftwareParameters = _softwareParameters
                Return SoftwareParameters
            End Get
        End Property

        ''' <summary>
        ''' Created on first access from the open connection; reading it before Initialize fails
        ''' because _dbConnection is still Nothing.
        ''' </summary>
        Public ReadOnly Property UserInfo As UserInfo
            Get
                If _userInfo Is Nothing Then
                    _userInfo = New UserInfo(DbConnection.Connection)
                End If

                Return _userInfo
            End Get
        End Property

        <Obsolete("Use CoreApplicationService.VersionString")>
        Public ReadOnly Property VersionString As String
            Get
                Return String.Format("{0}.{1}.{2}", CoreApplicationServices.AppMajor, CoreApplicationServices.AppMinor, CoreApplicationServices.AppRevision)
            End Get
        End Property

        Friend ReadOnly Property DbConnection As DbConnection
            Get
                Return _dbConnection
            End Get
        End Property

        Friend ReadOnly Property MetaInfo As MetaInfo
            Get
                If _metaInfo Is Nothing Then
                    ' Same lazy pattern as UserInfo; both use the one SqlCeConnection owned by
                    ' DbConnection.
                    _metaInfo = New MetaInfo(_dbConnection.Connection)
                End If

                Return _metaInfo
            End Get
        End Property

#End Region

#Region "Methods - Public"

        ''' <summary>Checks if the user is granted access to the software, and if they are not, prompts them with the RegistationWizard.</summary>
        ''' <param name="forceShowingSoftwareVersionSelectionMenu">If True, and the user is fully registered, this forces the display of the Software Edition Selection Menu. If user logs in as a demo user this forces the display of the RegistrationWizard.</param>
        ''' <returns>Returns True if the user is granted access to the software. Returns False otherwise.</returns>
        Public Function AllowAccess(ByVal forceShowingSoftwareVersionSelectionMenu As Boolean, ByVal checkBuildTimeAgainstSupportExpiry As Boolean) As Boolean

            ' 1. Run the registration wizard if the user has NEVER EVER logged in or cancelled the registration process,
            '    otherwise we go online to check their licence and support expiry dates.

            '-----------------------------
            ' Step 1 - check the licence /
            '-----------------------------

            Dim runRegistrationWizard As Boolean
            ' Only read when the wizard runs; each path that sets runRegistrationWizard to True
            ' also assigns a status.
            Dim registrationStatus As RegistrationStatus
            ' Stays 0 on the first-time path, so the view then receives 0 days remaining.
            Dim licenceDaysRemaining As Double

            ' A UserID of 0 means no registration has been saved yet; no web call is made in that
            ' case.
            If (UserInfo.UserID = 0) Then

                runRegistrationWizard = True
                registrationStatus = RegistrationStatus.FirstTime

            Else

                'OK, so we are NOT registering for the first time, so let's hit the web to check the user's support and licence expiry dates.
                RefreshWebData()

                ' The later of the local clock and the stored server time is used, so setting the
                ' local clock back cannot extend a licence. Local 1 March with server 5 March
                ' gives 5 March.
                Dim currentDateTime As DateTime

                If DateTime.Now < ServerTime Then
                    currentDateTime = ServerTime
                Else
                    currentDateTime = DateTime.Now
                End If

                ' Validate registration.
                licenceDaysRemaining = (UserInfo.LicenceExpiry - currentDateTime).TotalDays

                ' licenceDaysRemaining is fractional: an expiry at 10 March 12:00 checked at 9
                ' March 00:00 gives 1.5, and any negative value means expired.
                If IsDemoVersion Then

                    'Grant the demo user access regardless of LicenceExpiry and SupportExpiry
                    runRegistrationWizard = True

                    ' Demo users always get the wizard; only the status differs, and exactly 0
                    ' days remaining still counts as installed.
                    If (licenceDaysRemaining >= 0) Then
                        registrationStatus = RegistrationStatus.DemoInstalled
                    Else
                        registrationStatus = RegistrationStatus.DemoExpired
                    End If

                Else

                    'If the user is NOT a demo user, then there is a little hack here to ensure that some people can NEVER share their software.
                    If Not HashCodeCheck(UserInfo.HashCode) Then

                        If UserInfo.UserID = 20064 Then
                            If (Environment.MachineName = "DEV-PC1") OrElse (Environment.MachineName = "DEV-PC2") Then
                                Dim saveData As New SaveUserInfo(Me)
                                saveData.SetHashCode("20064")

                                runRegistrationWizard = False
                            Else
                                registrationStatus = RegistrationStatus.HashCodeChanged
                                runRegistrationWizard = True
                            End If
                        Else
                            ' The stored hash code no longer decrypts to this user's ID under the
                            ' current Windows user, so the user is sent back through registration.
                            registrationStatus = RegistrationStatus.HashCodeChanged
                            runRegistrationWizard = True
                        End If


                    Else
                        ' Hash code verified; the expiry check below can still force the wizard.
                        runRegistrationWizard = False
                    End If

                    ' Expiry is tested only when the hash check passed, so a hash failure keeps
                    ' the HashCodeChanged status even if the licence has also expired.
                    If (Not runRegistrationWizard AndAlso (licenceDaysRemaining < 0)) Then
                        runRegistrationWizard = True
                        registrationStatus = RegistrationStatus.FullVersionExpired
                    End If

                    'Display the Product Selection Menu if "Forced" to do so
                    If (Not runRegistrationWizard) Then
                        ' Reached only for a valid, unexpired full licence; the flag then reopens
                        ' the wizard purely for edition choice.
                        If (forceShowingSoftwareVersionSelectionMenu) Then
                            runRegistrationWizard = True
                            registrationStatus = RegistrationStatus.FullyRegisteredButNeedsEditionChoiceMenu
                        End If
                    End If

                End If

            End If


            If runRegistrationWizard Then
                RaiseEvent RegistrationWizardNeedsDisplaying()

                Dim view = CoreApplicationServices.RegistrationView
                Dim viewModel As New RegistrationViewModel()
                ' CType to Integer uses banker's rounding, so 1.5 days becomes 2, 2.5 becomes 2
                ' and -0.4 becomes 0.
                viewModel.Initialize(Me, registrationStatus, CType(licenceDaysRemaining, Integer), CoreApplicationServices.AssemblyTitle, view, _RegOptions)
                view.ViewModel = viewModel

                ' The splash screen is hidden before ShowMe, which is treated as blocking:
                ' Cancelled and SelectedRegOption are read as soon as it returns.
                CoreApplicationServices.HideSplashScreenDelegate.Invoke(Nothing)

                view.ShowMe()

                If Not viewModel.Cancelled Then

                    ' Recomputed with the same later-of-two-clocks rule, captured before
                    ' GetLicenceInfo may store a newer server time.
                    Dim currentDateTime As DateTime

                    If DateTime.Now < ServerTime Then
                        currentDateTime = ServerTime
                    Else
                        currentDateTime = DateTime.Now
                    End If

                    ' Dereferenced without a check, so the view must set SelectedRegOption
                    ' whenever it is not cancelled.
                    _selectedRegOptionValue = viewModel.SelectedRegOption.Value

                    'get new LicenceExpiryDate after Registration in case user changes it while registering.
                    GetLicenceInfo()

                    licenceDaysRemaining = (UserInfo.LicenceExpiry - currentDateTime).TotalDays

                    ' After registration, access depends only on the refreshed licence expiry
                    ' date, for demo and full users alike.
                    If licenceDaysRemaining >= 0 Then
                        AllowAccess = True
                    Else
                        AllowAccess = False
                    End If
                Else
                    AllowAccess = False
                End If
            Else
                ' No wizard needed: hash code valid, licence unexpired and no forced menu.
                AllowAccess = True
            End If

            If AllowAccess Then
                If checkBuildTimeAgainstSupportExpiry Then
                    Dim buildTime As DateTime
                    ' 2. If the Support has expired, but the software was built AFTER the support date then tell the user that they cannot use software they have not paid for.   The buildTime is encoded into the AssemblyInfo.vb of each project.
                    AllowAccess = CheckIfSupportExpiryIsOlderThanAssemblyBuildTimeAttribute(UserInfo.SupportExpiry, buildTime)
                    ' False only when support ended on or before the entry assembly's build time.
                    ' Without a build-time attribute the check returns True, so buildTime is only
                    ' shown in the message after it has been assigned.
                    If Not AllowAccess Then
                        Dim buffer = New System.Text.StringBuilder()
                        buffer.AppendLine(String.Format("You are Not entitled to run version {0} of {1}.", CoreApplicationServices.VersionString, CoreApplicationServices.AssemblyProduct))
                        buffer.AppendLine()
                        buffer.AppendLine(String.Format("This version of {0} was built on {1} but your support for User ID {2} expired on {3}.", CoreApplicationServices.AssemblyProduct, buildTime.ToShortDateString(), UserInfo.UserID, UserInfo.SupportExpiry.ToShortDateString()))
                        buffer.AppendLine()
                        buffer.AppendLine(String.Format("Please call our Accounts Management Team on {0} to discuss your options.", MagicStrings.AccountManagementPhoneNumber))

                        ' IntPtr.Zero passes no owner window for this message box.
                        CoreApplicationServices.MessageBoxDelegate.Invoke(buffer.ToString(), CoreApplicationServices.AssemblyProduct, IntPtr.Zero, MessageBoxButtons.OK, MessageBoxIcon.Hand)
                    End If
                End If
            End If

            If AllowAccess Then
                ' Starts the periodic heartbeat only after every check, including the build-time
                ' check, has passed.
                Heartbeat.Initialize(UserInfo.UserID, CoreApplicationServices.VersionString)
            End If

        End Function

        ''' <summary>
        ''' Posts the user's credentials and current version to the download handler and maps the
        ''' XML reply into a NewVersionAvailableResult; Success stays False when no XML comes back
        ''' or the reply contains an error element.
        ''' </summary>
        Public Function CheckForUpdates() As NewVersionAvailableResult
            Dim result As New NewVersionAvailableResult()
            result.Success = False

            Dim poster = New WebPoster(CoreApplicationServices.GetUrl("Download/Client.ashx"))

            poster.WebParameters.AddItem("function", "checkforupdates")
            poster.WebParameters.AddItem("assoc_id", UserInfo.UserID.ToString())
            poster.WebParameters.AddItem("assoc_pswd", UserInfo.Password)
            poster.WebParameters.AddItem("software_type", CoreApplicationServices.AppType)
            poster.WebParameters.AddItem("software_version", CoreApplicationServices.VersionString)

            Dim node As XmlNode = poster.PostItAndReturnXml()

            If node IsNot Nothing Then
                ' An error element anywhere in the reply ends parsing, and its description text
                ' becomes ErrorMessage.
                If node.SelectSingleNode("//error") IsNot Nothing Then
                    result.ErrorMessage = node.SelectSingleNode("//error/description").InnerText
                    Return result
                End If

                ' These elements and the download fields are read without null checks, so the
                ' reply must contain them; only release_notes is optional.
                Dim major As Integer = CInt(node.SelectSingleNode("version/major").InnerText)
                Dim minor As Integer = CInt(node.SelectSingleNode("version/minor").InnerText)
                Dim revision As Integer = CInt(node.SelectSingleNode("version/revision").InnerText)

                Dim releaseNotes As String = Nothing
                If node.SelectSingleNode("release_notes") IsNot Nothing Then
                    releaseNotes = node.SelectSingleNode("release_notes").InnerText
                End If

                result.NewVersionAvailable = New IO.Installer.Version(major, minor, 0, revision) With {
                    .DownloadUrl = node.SelectSingleNode("download_url").InnerText,
                    .MoreInfoUrl = node.SelectSingleNode("download_page").InnerText,
                    .ReleaseDate = CDate(node.SelectSingleNode("release_date").InnerText),
                    .ReleaseNotes = releaseNotes
                }

                result.Success = True
            End If

            Return result
        End Function

        ''' <summary>
        ''' Public entry to GetLicenceInfo; any failure is silent and leaves the stored values
        ''' unchanged.
        ''' </summary>
        Public Sub RefreshWebData()
            GetLicenceInfo()
        End Sub

        Public Function TestWebConnection() As Boolean
	        ' Silent variant: no message box and no owner window.
	        Return TestWebConnection(False, IntPtr.Zero)
        End Function

        ''' <summary>
        ''' Succeeds only when the reply contains a success element whose text converts to True. No
        ''' reply, a missing element or False all give False.
        ''' </summary>
        Public Function TestWebConnection(ByVal verbose As Boolean, ByVal callerHwnd As IntPtr) As Boolean
            Dim poster As New WebPoster(CoreApplicationServices.GetUrl("api/testwebconnection"))
            Dim node As XmlNode = poster.PostItAndReturnXml()

            Dim success As Boolean

            If node IsNot Nothing Then
                Dim successNode As XmlNode = node.SelectSingleNode("//success")
                If (successNode IsNot Nothing) AndAlso CBool(successNode.InnerText) Then
                    success = True
                End If
            End If

            If Not success Then
                If verbose Then
					Dim message = New StringBuilder()
					message.AppendLine("Unable to connect.")
					message.AppendLine()
					message.AppendLine("Please check you are connected to the internet.")
					message.AppendLine("If you have a firewall please ensure that it Is set to allow " & CoreApplicationServices.AssemblyProduct & " to access the internet.")
					message.AppendLine()
                    message.AppendFormat("For assistance call the GARTERO Support Team on {0}.", MagicStrings.SupportPhoneNumber)

                    ' callerHwnd lets the warning be owned by the caller's window.
                    CoreApplicationServices.MessageBoxDelegate.Invoke(message.ToString(), CoreApplicationServices.AssemblyProduct, callerHwnd, MessageBoxButtons.OK, MessageBoxIcon.Warning)
                End If
            End If

            Return success
        End Function

#End Region

#Region "Methods - Friend"

        ''' <summary>
        ''' Must run before any member that reads DbConnection. Creates the registration database
        ''' when it is missing, runs the migration utility against each older registration file
        ''' found, then opens the shared connection once.
        ''' </summary>
        Friend Sub Initialize(ByVal callerHwnd As IntPtr)

			' The database lives in the roaming application data folder, so it follows the Windows
			' user profile.
			Dim regDotDatFilePath = DirectoryHelper.PathCombine(FolderLocations.RoamingAppDataFolder, "reg.dat.sdf")

            ' In SQL Server Compact, MaxBufferSize is in kilobytes, MaxDatabaseSize in megabytes
            ' and FlushInterval in seconds; an AutoshrinkThreshold of 100 turns automatic
            ' shrinking off.
            Dim sqlConnectionStringBuilder = New SqlServerCe.SqlCeConnectionStringBuilder() With {
                .DataSource = regDotDatFilePath,
                .Password = "REG_DB_PASSWORD_PLACEHOLDER",
                .MaxBufferSize = 640,
                .MaxDatabaseSize = 128,
                .FlushInterval = 1,
                .AutoshrinkThreshold = 100
            }
            Dim connectionString As String = sqlConnectionStringBuilder.ConnectionString

            ' Creation comes before migration, so the migration utility's destination file already
            ' exists.
            If Not System.IO.File.Exists(regDotDatFilePath) Then
                _logger.Info("Creating {0}", regDotDatFilePath)

                If Not CreateRegDotDat(connectionString) Then
                    CoreApplicationServices.MessageBoxDelegate.Invoke("Unable to create the file '" & regDotDatFilePath & "'.", CoreApplicationServices.AssemblyProduct, callerHwnd, MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    Return
                End If

            End If

			'now to check if we have a reg.dat from a previous version,
			'if so, convert it into GARTERO 3 .NET and copy it into \appdata\roaming

            Dim migrationUtilityName = "RegDotDatMigration.exe"

            ' Migration runs only when both the old file and the utility exist; the utility name
            ' is relative, so it is resolved against the current working directory.
            Dim oldRegDatFilePath = DirectoryHelper.PathCombine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), "GARTERO\Common Files\reg.dat.sdf")
            If System.IO.File.Exists(oldRegDatFilePath) Then
                If System.IO.File.Exists(migrationUtilityName) Then
                    Dim processInfo As New ProcessStartInfo(migrationUtilityName)
                    processInfo.WindowStyle = ProcessWindowStyle.Hidden
                    processInfo.Arguments = String.Format("-source:""{0}"" -destination:""{1}"" -code:""{2}""", oldRegDatFilePath, regDotDatFilePath, CoreApplicationServices.AppTypeAndAppMajor)
                    Dim proc = Process.Start(processInfo)
                    ' Blocks until the utility exits; the exit code is only logged, so a failed
                    ' migration does not stop start-up.
                    proc.WaitForExit()
                    Dim exitCode = proc.ExitCode
                    _logger.Info("Running {0} against {1}. Exit code = {2}", migrationUtilityName, oldRegDatFilePath, exitCode)
                End If
            End If

            ' Second legacy location: the same migration is repeated for the older file without
            ' the .sdf extension, into the same destination.
            oldRegDatFilePath = DirectoryHelper.PathCombine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), "GARTERO\Common Files\reg.dat")

            If System.IO.File.Exists(oldRegDatFilePath) Then
                If System.IO.File.Exists(migrationUtilityName) Then
                    Dim processInfo As New ProcessStartInfo(migrationUtilityName)
                    processInfo.WindowStyle = ProcessWindowStyle.Hidden
                    processInfo.Arguments = String.Format("-source:""{0}"" -destination:""{1}"" -code:""{2}""", oldRegDatFilePath, regDotDatFilePath, CoreApplicationServices.AppTypeAndAppMajor)
                    Dim proc = Process.Start(processInfo)
                    proc.WaitForExit()
                    Dim exitCode = proc.ExitCode
                    _logger.Info("Running {0} against {1}. Exit code = {2}", migrationUtilityName, oldRegDatFilePath, exitCode)
                End If
            End If

            ' Keeps one connection per controller if Initialize is called again.
            If (_dbConnection Is Nothing) Then
				_dbConnection = New DbConnection(connectionString)
				Dim conn = _dbConnection.Connection
			End If
		End Sub

#End Region

#Region "Methods - Private"

		''' <summary>
		''' Returns True when the support expiry is strictly later than the build time in the entry
		''' assembly's AssemblyBuildTimeAttribute, or when no such attribute exists. Support to 1
		''' June with a build on 15 May gives True; a build on 1 June gives False.
		''' </summary>
		Private Function CheckIfSupportExpiryIsOlderThanAssemblyBuildTimeAttribute(ByVal supportExpiryDate As DateTime, ByRef buildTime As DateTime) As Boolean
			Dim attributes As Object() = Assembly.GetEntryAssembly().GetCustomAttributes(GetType(AssemblyBuildTimeAttribute), True)
			Dim attrib As AssemblyBuildTimeAttribute

			If attributes IsNot Nothing Then
				attrib = attributes.Cast(Of AssemblyBuildTimeAttribute).SingleOrDefault()
                If attrib IsNot Nothing Then
                    buildTime = attrib.BuildTime
					Return supportExpiryDate > buildTime
				End If
			End If
            Return True
        End Function

        Private Function CreateRegDotDat(ByVal connectionstring As String) As Boolean

            ' CreateDatabase writes the password-protected file described by the connection
            ' string; the schema is then created from an embedded script over a new connection.
            Using engine As New SqlServerCe.SqlCeEngine(connectionstring)
                engine.CreateDatabase()

                Using conn As New SqlServerCe.SqlCeConnection(connectionstring)

                    conn.Open()

					ExecuteScript(conn, "CreateRegDotDat")

                    conn.Close()

                End Using
            End Using

            Return True
        End Function

		''' <summary>
		''' Runs an embedded SQL script against a connection that is already open, one batch at a
		''' time.
		''' </summary>
		Private Sub ExecuteScript(ByVal conn As SqlCeConnection, ByVal scriptName As String)
			If conn Is Nothing Then
				Throw New ArgumentNullException("conn")
			End If

			If conn.State <> ConnectionState.Open Then
				Throw New Exception("Cannot run code on a closed database connection")
			End If

			_logger.Info("ExecuteScript: Execting {0}.sql against '{1}'", scriptName, conn.Database)

			Dim assembly As Assembly = Assembly.GetExecutingAssembly()
			Dim script As String

			' The resource name is the assembly's simple name, a dot, the script name and .sql,
			' e.g. MyApp.CreateRegDotDat.sql for an assembly named MyApp.
			Using stream As Stream = assembly.GetManifestResourceStream(assembly.GetName().Name & "." & scriptName & ".sql")
				Using reader As New StreamReader(stream)
					script = reader.ReadToEnd()
				End Using
			End Using

			' The split is case-sensitive and ignores line breaks, so an uppercase GO anywhere in
			' the text, even inside a name, ends a batch; empty pieces are dropped.
			Dim statements As String() = script.Split(New String() {"GO"}, StringSplitOptions.RemoveEmptyEntries)

			Using command As New SqlCeCommand()
				command.Connection = conn

				' Batches run in order on one command with no wrapping transaction, so an
				' exception leaves the earlier batches applied.
				For Each statement As String In statements
					command.CommandText = statement
					command.ExecuteNonQuery()
				Next
			End Using
		End Sub

		''' <summary>
		''' Posts the credentials to the licence handler and, only when the Associate element's
		''' Result attribute is SUCCESS in any case, saves the licence and support expiry dates
		''' through SaveUserInfo and the server time through MetaInfo. Every other outcome returns
		''' silently.
		''' </summary>
		Private Sub GetLicenceInfo()
			Dim poster As New WebPoster(CoreApplicationServices.GetUrl("Download/Client.ashx"))
			poster.WebParameters.AddItem("function", "getlicenceinfo")
			poster.WebParameters.AddItem("assoc_id", UserInfo.UserID.ToString())
			poster.WebParameters.AddItem("assoc_pswd", UserInfo.Password)
			poster.WebParameters.AddItem("software_type", CoreApplicationServices.AppType)
			poster.WebParameters.AddItem("software_version", CoreApplicationServices.VersionString)

			Dim node As XmlNode = poster.PostItAndReturnXml()

			If (node Is Nothing) Then
				Return
			End If

			Dim n2 As XmlNode = node.SelectSingleNode("//Licence/Associate")

			If n2 Is Nothing Then
				Return
			End If

			Dim attribute As XmlNode = n2.Attributes.GetNamedItem("Result")
			If (attribute Is Nothing) OrElse (attribute.InnerText.ToUpper() <> "SUCCESS") Then
				Return
			End If

			Dim Info As New SaveUserInfo(Me)
			' Each attribute is optional and written on its own: LicenceDate feeds LicenceExpiry
			' and ExpiryDate feeds SupportExpiry.
			attribute = n2.Attributes.GetNamedItem("LicenceDate")

			If attribute IsNot Nothing Then
				' CDate parses the text using the current culture.
				Info.SetValue("LicenceExpiry", CDate(attribute.InnerText))
			End If

			attribute = n2.Attributes.GetNamedItem("ExpiryDate")

			If attribute IsNot Nothing Then
				Info.SetValue("SupportExpiry", CDate(attribute.InnerText))
			End If

			attribute = n2.Attributes.GetNamedItem("ServerDate")

			If attribute IsNot Nothing Then
				' Also records the local clock offset; ServerTime, and through it AllowAccess and
				' IsSupportCurrent, read what is stored here.
				MetaInfo.SetServerTime(CDate(attribute.InnerText))
			End If
		End Sub

		''' <summary>
		''' Decrypts the stored hash code with Windows DPAPI for the current user and the fixed
		''' entropy, and passes only when the text equals the user ID in decimal; ID 123 must
		''' decrypt to the ASCII bytes of 123. Data that cannot be unprotected for this user returns
		''' False through the catch.
		''' </summary>
		Private Function HashCodeCheck(ByVal encoded As Byte()) As Boolean
			Dim decoded As Byte()
			' These bytes must match the entropy used when the hash code was protected, or every
			' check fails.
			Dim entropy As Byte() = System.Text.Encoding.ASCII.GetBytes("HASH_ENTROPY_PLACEHOLDER")
			Try
				decoded = System.Security.Cryptography.ProtectedData.Unprotect(encoded, entropy, System.Security.Cryptography.DataProtectionScope.CurrentUser)
			Catch ex As Exception
				Return False
			End Try

			If System.Text.Encoding.ASCII.GetString(decoded) = UserInfo.UserID.ToString Then
				Return True
			Else
				Return False
			End If
		End Function

		Private Function IconFromFilePath(filePath As String) As System.Drawing.Icon
			Dim result As System.Drawing.Icon = Nothing
			Try
				result = System.Drawing.Icon.ExtractAssociatedIcon(filePath)
			Catch

			End Try
			Return result
		End Function

#End Region

	End Class

	''' <summary>
	''' Owns one SqlCeConnection opened in the constructor; Connection returns that same instance to
	''' every caller.
	''' </summary>
	Friend Class DbConnection

#Region "Fields"

		Private _connection As SqlCeConnection

#End Region

#Region "Properties"

        Public ReadOnly Property Connection As SqlCeConnection
            Get
                Return _connection
            End Get
        End Property

#End Region

#Region "Methods - Private"

		Private Sub Disconnect()
			Try
				_connection.Close()
				_connection.Dispose()
				_connection = Nothing
			Catch ex As System.Exception

			End Try
		End Sub

		Private Sub CreateDatabase()

		End Sub

#End Region

#Region "Constructors"

        Public Sub New(ByVal connectionString As String)

            ' Initialise the Connection
            _connection = New SqlCeConnection(connectionString)
            ' Opening here means a bad path or password throws from the constructor, before
            ' Initialize assigns _dbConnection.
            _connection.Open()

        End Sub

#End Region

	End Class

    ''' <summary>
    ''' Process-wide reporter: Initialize stores the user, version and operating system, posts once
    ''' at once on a background worker, then again on each timer tick.
    ''' </summary>
    Friend NotInheritable Class Heartbeat

#Region "Properties"

        ''' <summary>
        ''' WithEvents lets the Handles clauses below attach to DoWork and Elapsed.
        ''' </summary>
        Private Shared WithEvents _bgWorker As New BackgroundWorker()
        Private Shared WithEvents _timer As New Timers.Timer()
        Private Shared _userID As Integer
        Private Shared _softwareVersion As String
        Private Shared _operatingSystem As String

#End Region

#Region "Methods - Public"

        Public Shared Sub Initialize(ByVal userID As Integer, ByVal versionString As String)
            Dim operatingSystemNameAndArchitecture = Utils.GetOperatingSystemNameAndArchitecture()
            ' An empty value leaves the previous one in place, so a repeated Initialize keeps
            ' earlier data.
            If Not String.IsNullOrEmpty(operatingSystemNameAndArchitecture) Then
                _operatingSystem = operatingSystemNameAndArchitecture
            End If

            If Not String.IsNullOrEmpty(versionString) Then
                _softwareVersion = versionString
            End If

            _userID = userID

            _bgWorker.RunWorkerAsync()

            _timer.Interval = 600000 '10 minutes
            _timer.Start()
        End Sub

#End Region

#Region "Methods - Private"

        Private Shared Sub _timer_Elapsed(ByVal sender As Object, ByVal e As System.Timers.ElapsedEventArgs) Handles _timer.Elapsed
            ' Skips a tick while the previous post is still running, since RunWorkerAsync throws
            ' on a busy worker.
            If _bgWorker.IsBusy = False Then _bgWorker.RunWorkerAsync()
        End Sub

        Private Shared Sub _bgWorker_DoWork(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles _bgWorker.DoWork
            e.Result = DoHeartbeat()
        End Sub

        ''' <summary>
        ''' The response content is ignored; only whether the post throws decides the result.
        ''' </summary>
        Private Shared Function DoHeartbeat() As Boolean
            Try
                Dim poster = New WebPoster(CoreApplicationServices.GetUrl("api/heartbeat"))
                poster.WebParameters.AddItem("assoc_id", _userID.ToString())
                poster.WebParameters.AddItem("software_version", _softwareVersion)
                poster.WebParameters.AddItem("operating_system", _operatingSystem)
                poster.PostItAndReturnString()

                Return True
            Catch ex As Exception 'don't really care if this fails, just try again later.
                Return False
            End Try
        End Function

#End Region

    End Class

	''' <summary>
	''' Constants used across the registration code; IsDemoVersion compares against
	''' DEMO_LicenceCode, and the phone numbers appear in the user messages above.
	''' </summary>
	Public Class MagicStrings

		Public Const DEMO_LicenceCode As String = "DEMO"
		Public Const DEMO_Password As String = "PASSWORD"
        Public Const SalesPhoneNumber As String = "0100 000 0098"
        Public Const AccountManagementPhoneNumber As String = "0100 000 0092"
        Public Const SupportPhoneNumber As String = "0100 000 0099"
        Public Const WebServerURL As String = "https://secure.vendor.example/"
        Public Const DATE_TIME_FORMAT As String = "yyyy-MM-dd HH:mm:ss"

    End Class

	''' <summary>
	''' Name/value store over the MetaData table through the shared connection; values are written
	''' as strings and come back as the stored objects.
	''' </summary>
	Friend Class MetaInfo
		Private _connection As SqlCeConnection

		Public Sub New(connection As SqlCeConnection)
			_connection = connection
		End Sub

		Friend Sub SetServerTime(theTime As DateTime)
			' Positive when the server is ahead: server 12:00:30 with local 12:00:00 gives 30.
			Dim localOffset As Double = (theTime - DateTime.Now).TotalSeconds

			' The s format is the sortable ISO 8601 pattern, which ServerTime converts back with
			' CDate.
			SetMetaValue("ServerTime", theTime.ToString("s"))
			SetMetaValue("LocalTimeOffset", localOffset.ToString)
		End Sub

		Friend Sub SetMetaValue(fieldName As String, fieldValue As String)
			Using transaction As SqlCeTransaction = _connection.BeginTransaction()
				Dim doesExist As Boolean
				Using countCommand As New SqlCeCommand("SELECT COUNT(*) FROM [MetaData] WHERE [MetaName] = @a", _connection)
					countCommand.Parameters.AddWithValue("@a", fieldName)

					If DirectCast(countCommand.ExecuteScalar(), Integer) > 0 Then
						doesExist = True
					End If
				End Using

				' Update-or-insert keeps one row per MetaName.
				If doesExist Then
					Using updateCommand As New SqlCeCommand("UPDATE [MetaData] SET [MetaValue] = @b WHERE [MetaName] = @a", _connection)
						updateCommand.Parameters.AddWithValue("@a", fieldName)
						updateCommand.Parameters.AddWithValue("@b", fieldValue)

						updateCommand.ExecuteNonQuery()
					End Using
				Else
					Using insertCommand As New SqlCeCommand("INSERT INTO [MetaData] ([MetaName], [MetaValue]) VALUES (@a, @b)", _connection)
						insertCommand.Parameters.AddWithValue("@a", fieldName)
						insertCommand.Parameters.AddWithValue("@b", fieldValue)

						insertCommand.ExecuteNonQuery()
					End Using
				End If

				' CommitMode.Immediate writes to disk at commit rather than waiting for the
				' connection's one-second flush interval.
				transaction.Commit(CommitMode.Immediate)
			End Using
		End Sub

		Friend ReadOnly Property SchemaVersion As Integer
			Get
				' A missing row yields the default passed in: 0 for SchemaVersion and
				' LocalTimeOffset, and the fixed date literal for ServerTime.
				Return CInt(GetMetaValue("SchemaVersion", 0))
			End Get
		End Property

		Friend ReadOnly Property LocalTimeOffset As System.Double
			Get
				Return CDbl(GetMetaValue("LocalTimeOffset", 0))
			End Get
		End Property

		Friend ReadOnly Property ServerTime As System.DateTime
			Get
				Return CDate(GetMetaValue("ServerTime", #5/30/1977#))
			End Get
		End Property

		Friend Function GetMetaValue(fieldName As String, Optional defaultValue As Object = "") As Object
			Using command As New SqlCeCommand("SELECT MetaValue FROM MetaData WHERE MetaName = @a", _connection)
				command.Parameters.AddWithValue("@a", fieldName)

				Dim value As Object = command.ExecuteScalar()

				' Nothing means no matching row; a row whose value is NULL returns DBNull instead,
				' which the callers' CInt, CDbl and CDate conversions do not accept.
				If value Is Nothing Then
					Return defaultValue
				End If

				Return value
			End Using
		End Function
	End Class

	Public Class ProxyConfiguration
		Public Property ProxyType As ProxyType
		Public Property Username As String
		Public Property Password As String
		Public Property Domain As String
		Public Property Port As Integer
		Public Property Address As String
	End Class

	''' <summary>
	''' Read-only option offered by the registration view; AllowAccess copies the chosen option's
	''' Value into SelectedRegOptionValue.
	''' </summary>
	Public Class RegistrationScreenOption

#Region "Fields"

		Private _isDemoOption As Boolean
		Private _name As String
		Private _description As String
		Private _value As Integer

#End Region

#Region "Properties"

		Public ReadOnly Property Name As String
			Get
				Return _name
			End Get
		End Property

		Public ReadOnly Property Description As String
			Get
				Return _description
			End Get
		End Property

		Public ReadOnly Property Value As Integer
			Get
				Return _value
			End Get
		End Property

		Public ReadOnly Property IsDemoOption As Boolean
			Get
				Return _isDemoOption
			End Get
		End Property

#End Region

#Region "Constructors"

		Public Sub New(name As String, description As String, value As Integer, isDemoOption As Boolean)
			_name = name
			_description = description
			_value = value
			_isDemoOption = isDemoOption
		End Sub

#End Region

	End Class

End Namespace
