' Finds the local OneDrive folder for the current user and stores it in the inherited UserFolder
' property during Initialize. Sources are tried in order until one yields a value: the OneDrive
' environment variable, two per-user SkyDrive keys read through the managed Registry class, then
' the personal and Business1 sync-root keys under HKEY_LOCAL_MACHINE, read through direct advapi32
' calls. RegQueryValue turns the raw bytes from RegQueryValueEx into a .NET value by the registry
' type it reports. Exceptions are logged as warnings, not thrown.
Imports System.ComponentModel
Imports System.Runtime.InteropServices
Imports System.Security.Principal
Imports System.Text
Imports Microsoft.Win32

Namespace IO
    Public Class OneDriveProvider
        Inherits CloudDriveProvider

        Private Const ERROR_SUCCESS As Long = 0
        Private Const KEY_ENUMERATE_SUB_KEYS As Integer = 8
        Private Const KEY_NOTIFY As Integer = 16
        Private Const KEY_QUERY_VALUE As Integer = 1
        Private Const KEY_READ As Integer = 131353
        Private Const KEY_SET_VALUE As Integer = 2
        Private Const KEY_WOW64_32KEY As Integer = 512
        Private Const KEY_WOW64_64KEY As Integer = 256
        Private Const KEY_WRITE As Integer = 131078
        ''' <summary>
        ''' Registry value type codes reported through lpType; RegQueryValue selects its conversion
        ''' by them.
        ''' </summary>
        Private Const REG_BINARY As Integer = 3
        Private Const REG_DWORD As Integer = 4
        Private Const REG_DWORD_BIG_ENDIAN As Integer = 5
        Private Const REG_EXPAND_SZ As Integer = 2
        Private Const REG_FULL_RESOURCE_DESCRIPTOR As Integer = 9
        Private Const REG_LINK As Integer = 6
        Private Const REG_MULTI_SZ As Integer = 7
        Private Const REG_NONE As Integer = 0
        Private Const REG_QWORD As Integer = 11
        Private Const REG_RESOURCE_LIST As Integer = 8
        Private Const REG_RESOURCE_REQUIREMENTS_LIST As Integer = 10
        Private Const REG_SZ As Integer = 1
        Private Const STANDARD_RIGHTS_READ As Integer = 131072
        Private Const SYNCHRONIZE As Integer = 1048576

        ''' <summary>
        ''' Releases a handle opened by RegOpenKeyEx; Initialize calls it after each sync-root
        ''' lookup.
        ''' </summary>
        <DllImport("advapi32.dll", EntryPoint:="RegCloseKey")>
        Private Shared Function RegCloseKey(hKey As IntPtr) As Integer
        End Function

        <DllImport("Advapi32.dll", EntryPoint:="RegOpenKeyExW", CharSet:=CharSet.Unicode)>
        Private Shared Function RegOpenKeyEx(hKey As IntPtr, <[In]()> lpSubKey As String, ulOptions As Integer, samDesired As Integer, ByRef phkResult As IntPtr) As Integer
        End Function

        ''' <summary>
        ''' On entry lpcbData must hold the buffer size; on return it holds the byte count written
        ''' and lpType holds the value's type.
        ''' </summary>
        <DllImport("Advapi32.dll", EntryPoint:="RegQueryValueExW", CharSet:=CharSet.Unicode)>
        Private Shared Function RegQueryValueEx(hKey As IntPtr, <[In]()> lpValueName As String, lpReserved As IntPtr, ByRef lpType As Integer, <Out()> lpData As Byte(), ByRef lpcbData As Integer) As Integer
        End Function

        Private Shared ReadOnly HKEY_CLASSES_ROOT As New IntPtr(-2147483648)
        Private Shared ReadOnly HKEY_CURRENT_CONFIG As New IntPtr(-2147483643)
        Private Shared ReadOnly HKEY_CURRENT_USER As New IntPtr(-2147483647)
        Private Shared ReadOnly HKEY_DYN_DATA As New IntPtr(-2147483642)
        Private Shared ReadOnly HKEY_LOCAL_MACHINE As New IntPtr(-2147483646)
        Private Shared ReadOnly HKEY_PERFORMANCE_DATA As New IntPtr(-2147483644)
        Private Shared ReadOnly HKEY_USERS As New IntPtr(-2147483645)

        Public Sub New()
        End Sub

        Public Overrides ReadOnly Property Name As String
            Get
                Return "OneDrive"
            End Get
        End Property

        Protected Overrides Sub Initialize()
            Dim folder As Object
            Dim personalKey As IntPtr
            Dim sid, keyPath As String
            Dim businessKey As IntPtr
            Try
                ' The environment variable wins; the registry is read only when it is unset or
                ' empty.
                UserFolder = Environment.GetEnvironmentVariable("OneDrive")
                If String.IsNullOrEmpty(UserFolder) Then
                    ' Registry.GetValue returns Nothing when the key or value is missing, which
                    ' moves the search to the next source.
                    folder = Registry.GetValue("HKEY_CURRENT_USER\Software\Microsoft\SkyDrive", "UserFolder", Nothing)
                    If folder Is Nothing Then
                        folder = Registry.GetValue("HKEY_CURRENT_USER\Software\Microsoft\Windows\CurrentVersion\SkyDrive", "UserFolder", Nothing)
                    End If
                    If folder Is Nothing Then
                        ' The sync-root key path embeds the user's SID, and the value holding the
                        ' folder is also named by that SID.
                        sid = WindowsIdentity.GetCurrent().User.Value
                        keyPath = "SOFTWARE\Microsoft\Windows\CurrentVersion\Explorer\SyncRootManager\OneDrive!" & sid & "!Personal\UserSyncRoots"
                        ' The value is read only when the key opened; otherwise folder stays
                        ' Nothing and the Business1 key is tried next.
                        If RegOpenKeyEx(HKEY_LOCAL_MACHINE, keyPath, 0, KEY_READ, personalKey) = ERROR_SUCCESS Then
                            folder = RegQueryValue(personalKey, sid)
                        End If
                        RegCloseKey(personalKey)
                    End If
                    If folder Is Nothing Then
                        Dim businessSid As String = WindowsIdentity.GetCurrent().User.Value
                        Dim businessKeyPath As String = "SOFTWARE\Microsoft\Windows\CurrentVersion\Explorer\SyncRootManager\OneDrive!" & businessSid & "!Business1\UserSyncRoots"
                        If RegOpenKeyEx(HKEY_LOCAL_MACHINE, businessKeyPath, 0, KEY_READ, businessKey) = ERROR_SUCCESS Then
                            folder = RegQueryValue(businessKey, businessSid)
                        End If
                        RegCloseKey(businessKey)
                    End If
                    If folder IsNot Nothing Then
                        ' If no source answered, UserFolder keeps the empty value from the
                        ' environment variable.
                        UserFolder = CStr(folder)
                    End If
                End If
            Catch ex As Exception
                ' Failures, such as a Win32Exception from RegQueryValue, are only logged and not
                ' rethrown.
                CoreApplicationServices.LogManager.GetLogger.Warn("Cannot initialize OneDriveProvider. {0}", ex)
            End Try
        End Sub

        ''' <summary>
        ''' Assigns and returns the value so the While condition in RegQueryValue can store and test
        ''' the error code in one expression.
        ''' </summary>
        Private Shared Function InlineAssignHelper(Of T)(ByRef target As T, value As T) As T
            target = value
            Return value
        End Function

        Private Shared Function RegQueryValue(key As IntPtr, value As String) As Object
            Return RegQueryValue(key, value, Nothing)
        End Function

        Private Shared Function RegQueryValue(key As IntPtr, value As String, defaultValue As Object) As Object
            Dim result As Object
            Dim errorCode As Integer
            Dim valueType As Integer = 0
            ' dataSize is reset to the full buffer size before every call because the API
            ' overwrites it with the bytes written.
            Dim bufferSize As Integer = 65000
            Dim dataSize As Integer = bufferSize
            Dim data(bufferSize - 1) As Byte
            ' While the call returns 234, the buffer doubles (65000, 130000, 260000, ...) and the
            ' query is retried with a fresh array.
            While InlineAssignHelper(errorCode, RegQueryValueEx(key, value, IntPtr.Zero, valueType, data, dataSize)) = 234
                bufferSize *= 2
                dataSize = bufferSize
                ReDim data(bufferSize - 1)
            End While
            ' Code 2 yields defaultValue; any other non-zero code is raised as a Win32Exception.
            If errorCode = 2 Then
                result = defaultValue
            Else
                If errorCode <> ERROR_SUCCESS Then
                    Throw New Win32Exception(errorCode)
                End If
                Select Case valueType
                    Case REG_NONE, REG_BINARY
                        result = data
                    Case REG_DWORD
                        ' Little-endian: bytes 01 00 00 00 give 1.
                        result = CInt(data(0)) Or (CInt(data(1)) << 8) Or (CInt(data(2)) << 16) Or (CInt(data(3)) << 24)
                    Case REG_DWORD_BIG_ENDIAN
                        ' Reversed byte order: bytes 00 00 00 01 give 1.
                        result = CInt(data(3)) Or (CInt(data(2)) << 8) Or (CInt(data(1)) << 16) Or (CInt(data(0)) << 24)
                    Case REG_QWORD
                        ' Both halves are built unsigned so the top bit does not sign-extend
                        ' before they are combined into a Long.
                        Dim low As UInteger = CUInt(data(0)) Or (CUInt(data(1)) << 8) Or (CUInt(data(2)) << 16) Or (CUInt(data(3)) << 24)
                        result = CLng((CULng(CUInt(data(4)) Or (CUInt(data(5)) << 8) Or (CUInt(data(6)) << 16) Or (CUInt(data(7)) << 24)) << 32) Or low)
                    Case REG_SZ
                        ' dataSize counts the two-byte UTF-16 terminator, which is dropped: a
                        ' 10-byte "abcd" value yields 4 characters.
                        result = Encoding.Unicode.GetString(data, 0, dataSize - 2)
                    Case REG_EXPAND_SZ
                        result = Environment.ExpandEnvironmentVariables(Encoding.Unicode.GetString(data, 0, dataSize))
                    Case REG_MULTI_SZ
                        Dim values As New List(Of String)
                        Dim text As String = Encoding.Unicode.GetString(data, 0, dataSize)
                        Dim startIndex As Integer = 0
                        Dim endIndex As Integer = text.IndexOf(ControlChars.NullChar, startIndex)
                        ' Stops at the first empty entry, which the closing double null produces:
                        ' "a\0bc\0\0" gives {"a", "bc"}.
                        While endIndex > startIndex
                            values.Add(text.Substring(startIndex, endIndex - startIndex))
                            startIndex = endIndex + 1
                            endIndex = text.IndexOf(ControlChars.NullChar, startIndex)
                        End While
                        result = values.ToArray()
                    Case Else
                        ' Link and resource types have no conversion.
                        Throw New NotSupportedException()
                End Select
            End If
            Return result
        End Function

    End Class
End Namespace
