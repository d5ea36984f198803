' Message record marshalled to native code with fields in declaration order and ANSI strings;
' IntPtr fields hold unmanaged pointers, and reordering or retyping a field changes the native
' layout.
Imports System.Runtime.InteropServices

Namespace MAPI
    <StructLayout(LayoutKind.Sequential, CharSet:=CharSet.Ansi)> _
    Public Class MapiMessage
        Public reserved As Integer
        Public subject As String
        Public noteText As String
        Public messageType As String
        Public dateReceived As String
        Public conversationID As String
        Public flags As Integer
        Public originator As IntPtr
        Public recipCount As Integer
        Public recips As IntPtr
        Public fileCount As Integer
        Public files As IntPtr
    End Class
End Namespace
