' Resolves the shared-data and per-user roaming data folders once, in the shared constructor,
' before any member is first used. Each can be overridden by a string value under the current
' user's registry key. If the value is missing, not a string or blank, a folder under the matching
' Windows special folder is used.
Imports Microsoft.Win32


Namespace IO

	Public Class FolderLocations

		Private Shared _sharedDataFolder As String
		Private Shared _roamingAppDataFolder As String

		Public Shared Property SharedDataFolder As String
			Get
				Return _sharedDataFolder
			End Get
			Protected Set(value As String)
				_sharedDataFolder = value
			End Set
		End Property

		Public Shared Property RoamingAppDataFolder As String
			Get
				Return _roamingAppDataFolder
			End Get
			Protected Set(value As String)
				_roamingAppDataFolder = value
			End Set
		End Property

		Shared Sub New()
			LookupFolderLocations()
		End Sub

		Private Shared Sub LookupFolderLocations()

			' The defaults end with a backslash, while registry values are returned exactly as
			' stored.
			SharedDataFolder = GetFolderFromRegistryOrDefault("HKEY_CURRENT_USER\Software\GARTERO", "SharedDataFolder", DirectoryHelper.PathCombine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), "GARTERO\"))
			RoamingAppDataFolder = GetFolderFromRegistryOrDefault("HKEY_CURRENT_USER\Software\GARTERO", "UserRoamingDataFolder", DirectoryHelper.PathCombine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "GARTERO\"))

		End Sub

		Private Shared Function GetFolderFromRegistryOrDefault(regKey As String, valueName As String, defaultFolder As String) As String
			' Registry.GetValue returns Nothing when the key or the value is missing. A non-string
			' value, such as a DWORD, also falls back to the default.
			Dim regValue = Registry.GetValue(regKey, valueName, Nothing)
			If regValue Is Nothing Then
				Return defaultFolder
			ElseIf Not TypeOf regValue Is String Then
				Return defaultFolder
			End If

			Dim value = CStr(regValue)
			If String.IsNullOrWhiteSpace(value) Then
				Return defaultFolder
			Else
				Return value
			End If

		End Function


	End Class

End Namespace
