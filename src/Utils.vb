Imports System
Imports System.Data.Common
Imports System.Data.SqlClient
Imports System.Data.SqlServerCe
Imports System.Data.SQLite
Imports System.IO
Imports System.Linq
Imports System.Linq.Expressions
Imports System.Runtime.InteropServices
Imports System.Text
Imports Microsoft.Win32
Imports GARTERO.Management
Imports System.Security
Imports System.Security.Principal

''' <summary>
''' This class holds shared helpers only.
''' </summary>
Public Class Utils

    'Create a registry path from the root with the elements
    Public Shared Function CreateRegKeyPath(ByVal rootKey As RegistryKey, ByVal path As String) As RegistryKey
        Dim pathElements() As String = path.Split("\")

        Dim regKey As RegistryKey = rootKey
        For Each pathElement As String In pathElements
            Dim subKey As RegistryKey = regKey.CreateSubKey(pathElement, RegistryKeyPermissionCheck.ReadWriteSubTree)
            If regKey IsNot rootKey Then regKey.Close()
            regKey = subKey
        Next

        Return regKey
    End Function

    ''' <summary>
    ''' Nothing or an empty string gives String.Empty, and "it's" becomes "it''s".
    ''' </summary>
    Public Shared Function EscapeQuoteSQL(ByVal sql As String) As String
        If String.IsNullOrEmpty(sql) Then
            Return String.Empty
        End If
        'Single quotes need to be doubled for SQL
        Return sql.Replace("'", "''")
    End Function

    'Retrieve the AccountDomainSid for the local machine from the first account.
    '(There will always be one account).
    <DebuggerNonUserCode>
    <DebuggerHidden>
    Public Shared Function GetComputerSid() As String
        ' The method name is returned as a marker value when any step fails, for example when
        ' there is no child or no objectSID.
        Dim sid As String = "GetComputerSid"
        Try
            Using machine As DirectoryServices.DirectoryEntry = New DirectoryServices.DirectoryEntry(String.Format("WinNT://{0},Computer", Environment.MachineName))
                Dim firstChild As DirectoryServices.DirectoryEntry = machine.Children.Cast(Of DirectoryServices.DirectoryEntry).First
                Dim rawSid As Byte() = CType(firstChild.InvokeGet("objectSID"), Byte())
                Dim securityIdentifier As System.Security.Principal.SecurityIdentifier = New SecurityIdentifier(rawSid, 0)
                ' AccountDomainSid drops the final relative id, so every local account yields the
                ' same machine part: S-1-5-21-x-y-z-500 becomes S-1-5-21-x-y-z.
                sid = securityIdentifier.AccountDomainSid.Value
            End Using
        Catch ex As Exception
            'Do nothing
        End Try
        Return sid
    End Function

    Public Shared Function GetFiletypeDescriptionFromFileExtension(ByVal fileExtension As String) As String
        If String.IsNullOrWhiteSpace(fileExtension) Then
            Return Nothing
        End If

        'Only accept file extensions (not just called extensions).
        If Not fileExtension.Substring(0, 1) = "." Then
            Return Nothing
        End If

        Const NoDescription As String = " file"

        Dim classesRootKey As RegistryKey = Microsoft.Win32.Registry.ClassesRoot
        Using extensionKey As RegistryKey = classesRootKey.OpenSubKey(fileExtension)
            If extensionKey IsNot Nothing Then
                ' The default value of the extension key names its file type key, and that key's
                ' default value holds the description.
                Dim filetypeKeyName As String = extensionKey.GetValue(String.Empty)
                If Not String.IsNullOrEmpty(filetypeKeyName) Then
                    Using filetypeKey As RegistryKey = classesRootKey.OpenSubKey(filetypeKeyName)
                        If filetypeKey IsNot Nothing Then
                            ' When the file type key exists but has no default value, this returns Nothing
                            ' rather than the fallback text.
                            Return CStr(filetypeKey.GetValue(String.Empty))
                        End If
                    End Using
                End If
            End If
        End Using

        ' For example, ".xyz" with no registry entry gives ".xyz file".
        Return fileExtension & NoDescription
    End Function

    ''' <summary>
    ''' An invalid Base64 string throws FormatException. The output is lowercase, for example "AQI="
    ''' gives the bytes 1 and 2 and returns "0102".
    ''' </summary>
    Public Shared Function GetHexStringFromBase64(ByVal base64String As String) As String
        Dim bytes = Convert.FromBase64String(base64String)
        Dim hex As New StringBuilder(bytes.Length * 2)
        For Each value In bytes
            hex.AppendFormat("{0:x2}", value)
        Next
        Return hex.ToString()
    End Function

    Public Shared Function GetOperatingSystemNameAndArchitecture() As String
        Try
            Dim managementObjectData As New ManagementObjectData
            ' Trim removes the separating space when either part is empty.
            Return String.Format("{0} {1}", managementObjectData.OperatingSystemName, managementObjectData.OperatingSystemArchitecture).Trim
        Catch ex As Exception
            'Do nothing
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' For example, GetPropertyName(Function() Me.Name) returns "Name". A lambda body that is not a
    ''' plain member access throws InvalidCastException.
    ''' </summary>
    Public Shared Function GetPropertyName(Of TValue)(ByVal propertyId As Expression(Of Func(Of TValue))) As String
        Return DirectCast(propertyId.Body, MemberExpression).Member.Name
    End Function

    ''' <summary>
    ''' This walks only the BaseType chain and includes toCheck itself. For example, a class that
    ''' inherits List(Of Integer) matches GetType(List(Of )). Interfaces are never checked.
    ''' </summary>
    Public Shared Function IsSubclassOfRawGeneric(ByVal generic As Type,
                                              ByVal toCheck As Type) As Boolean
        Do While toCheck IsNot Nothing AndAlso Not toCheck Is GetType(Object)
            Dim cur As Type = If(toCheck.IsGenericType, toCheck.GetGenericTypeDefinition, toCheck)
            If generic Is cur Then
                Return True
            End If
            toCheck = toCheck.BaseType
        Loop
        Return False
    End Function

    Private Shared _richTextBox As Windows.Forms.RichTextBox
    Public Shared Function RichTextIsNullOrWhiteSpace(ByVal richText As String) As Boolean
        Return String.IsNullOrWhiteSpace(RichTextToPlainText(richText))
    End Function

    ''' <summary>
    ''' One RichTextBox is created on the first call and reused for every later call. Setting Rtf to
    ''' text that is not valid RTF throws ArgumentException.
    ''' </summary>
    Public Shared Function RichTextToPlainText(ByVal richText As String) As String
        If String.IsNullOrWhiteSpace(richText) Then
            Return Nothing
        End If
        If _richTextBox Is Nothing Then
            _richTextBox = New Windows.Forms.RichTextBox()
        End If
        _richTextBox.Rtf = richText
        Return _richTextBox.Text
    End Function

    ''' <summary>
    ''' Only the low 32 bits of x are used, so &amp;H11223344 becomes &amp;H44332211.
    ''' </summary>
    Private Shared Function SwapEndianness(x As ULong) As UInteger
        Return CType(((x And &HFF) << 24) + ((x And &HFF00) << 8) + ((x And &HFF0000) >> 8) + ((x And &HFF000000UI) >> 24), UInteger)
    End Function

End Class
