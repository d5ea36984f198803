' Finds where cloud-sync clients keep the user's synced folder by reading each client's local
' settings. The base constructor calls the overridden Initialize, and each provider fills
' UserFolder there. IsInstalled is simply whether that folder was found. A read failure is logged
' and leaves the folder unset. CloudDriveProviders builds each provider once and returns those
' instances.
Imports System.Data.SQLite
Imports GARTERO.CoreApplicationServices

Namespace IO

	Public MustInherit Class CloudDriveProvider

		Public MustOverride ReadOnly Property Name As String
		Protected MustOverride Sub Initialize()

		Private _userFolder As String
		Private _Image As String
		Public Sub New()
			' Initialize runs from the base constructor, before any derived constructor body, so
			' overrides must not depend on state that the derived class sets up there.
			Initialize()
		End Sub
		Public Property UserFolder As String
			Get
				Return _userFolder
			End Get
			Protected Set(value As String)
				_userFolder = value
			End Set
		End Property
		Public ReadOnly Property IsInstalled As Boolean
			Get
				' A provider counts as installed only if Initialize set a non-empty folder.
				Return String.IsNullOrEmpty(UserFolder) = False
			End Get
		End Property
		Public Property Image As String
			Get
				Return _Image
			End Get
			Set
				_Image = Value
			End Set
		End Property


	End Class

	Public Class GoogleDriveProvider
		Inherits CloudDriveProvider

		Public Overrides ReadOnly Property Name As String
			Get
				Return "Google Drive"
			End Get
		End Property

		Protected Overrides Sub Initialize()
			'Determine if we are using the newer version of google drive or older

			Dim syncConfigDbPath As String = DirectoryHelper.PathCombine(
				Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), "Google\Drive\sync_config.db")
			' The first settings database location is tried first, and the user_default subfolder
			' only if it is missing. If neither exists, UserFolder stays unset.
			If System.IO.File.Exists(syncConfigDbPath) = False Then
				syncConfigDbPath = DirectoryHelper.PathCombine(
				Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), "Google\Drive\user_default\sync_config.db")
			End If

			If System.IO.File.Exists(syncConfigDbPath) = False Then
				Return
			End If

			Dim sq_connectionstring As String = "Data Source=" & syncConfigDbPath & ";Version=3;New=False;Compress=True;"
			'read values from the sqllite database
			Try

				Using conn = New SQLiteConnection(sq_connectionstring)
					conn.Open()
					Using cmd = New SQLiteCommand(conn)
						cmd.CommandText = "select * from data where entry_key='local_sync_root_path'"
						Using reader As SQLiteDataReader = cmd.ExecuteReader()
							' If no row matches, reading data_value throws, and the catch below
							' logs it and leaves UserFolder unset.
							reader.Read()
							' The stored value's first four characters are dropped to get the
							' folder path.
							UserFolder = reader("data_value").ToString().Substring(4)
						End Using
					End Using
				End Using
			Catch ex As Exception
				LogManager.GetLogger.Warn("Cannot initialize GoogleDriveProvider. {0}", ex)
			End Try


		End Sub
	End Class

	Public Class DropboxProvider
		Inherits CloudDriveProvider

		Public Overrides ReadOnly Property Name As String
			Get
				Return "Dropbox"
			End Get
		End Property

		Protected Overrides Sub Initialize()
			'Read from dropbox info.json file
			Try
				Dim jsonFilePath As String = DirectoryHelper.PathCombine(
					Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "Dropbox\info.json")

				' The roaming location is tried first, then the local one.
				If System.IO.File.Exists(jsonFilePath) = False Then
					jsonFilePath = DirectoryHelper.PathCombine(
					Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), "Dropbox\info.json")
				End If

				If System.IO.File.Exists(jsonFilePath) Then
					Dim info As Newtonsoft.Json.Linq.JObject = Newtonsoft.Json.Linq.JObject.Parse(System.IO.File.ReadAllText(jsonFilePath))
					Dim businessInfo As Newtonsoft.Json.Linq.JToken = info.SelectToken("business")
					' A business account path takes precedence; the personal path is only looked
					' at when there is no business section.
					If businessInfo IsNot Nothing Then
						Dim token = businessInfo.SelectToken("path")
						If token IsNot Nothing Then UserFolder = token.ToString()
					Else
						Dim personalInfo As Newtonsoft.Json.Linq.JToken = info.SelectToken("personal")
						If personalInfo IsNot Nothing Then
							Dim token = personalInfo.SelectToken("path")
							If token IsNot Nothing Then UserFolder = token.ToString()
						End If
					End If
				End If
			Catch ex As Exception
				LogManager.GetLogger.Warn("Cannot initialize DropboxProvider. {0}", ex)
			End Try
		End Sub
	End Class

	Public Class CloudDriveProviders

		''' <summary>
		''' Each provider is constructed once, when this object is created, so its detection work
		''' runs then.
		''' </summary>
		Private _oneDriveProvider As New OneDriveProvider
		Private _googleDriveProvider As New GoogleDriveProvider
		Private _dropboxProvider As New DropboxProvider

		Public ReadOnly Property Items As IEnumerable(Of CloudDriveProvider)
			Get
				' Each call builds a new list but holds the same provider instances, in the order
				' OneDrive, Dropbox, Google Drive.
				Return New List(Of CloudDriveProvider)({
					OneDriveProvider,
					DropboxProvider,
					GoogleDriveProvider
				})
			End Get
		End Property

		Public ReadOnly Property DropboxProvider As DropboxProvider
			Get
				Return _dropboxProvider
			End Get
		End Property

		Public ReadOnly Property GoogleDriveProvider As GoogleDriveProvider
			Get
				Return _googleDriveProvider
			End Get
		End Property

		Public ReadOnly Property OneDriveProvider As OneDriveProvider
			Get
				Return _oneDriveProvider
			End Get
		End Property

	End Class

End Namespace
