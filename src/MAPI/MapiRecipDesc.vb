' Recipient record marshalled to native code with ANSI strings; field order and types define its
' unmanaged layout.
Imports System.Runtime.InteropServices

Namespace MAPI
    <StructLayout(LayoutKind.Sequential, CharSet:=CharSet.Ansi)> _
    Public Class MapiRecipDesc
        Public reserved As Integer
        Public recipClass As Integer
        Public name As String
        Public address As String
        Public eIDSize As Integer
        Public enTryID As IntPtr
    End Class
End Namespace
