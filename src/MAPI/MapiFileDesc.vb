' Plain class of public fields describing one file entry, with no behavior.
Namespace MAPI

    Public Class MapiFileDesc
        Public reserved As Integer
        Public flags As Integer
        Public position As Integer
        Public path As String
        Public name As String
        Public type As IntPtr
    End Class

End Namespace
