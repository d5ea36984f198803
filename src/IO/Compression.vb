Imports System.IO
Imports System.IO.Compression
Imports System.Text
Imports System.Xml

Namespace IO
''' <summary>
''' Reads and writes XML files that are either plain text or gzip-compressed.
''' </summary>
Public Class Compression

#Region " Static File Methods "

    ''' <summary>
    ''' Determines whether a specified filename contains a compressed payload and returns the XML contents of that file.
    ''' </summary>
    ''' <param name="filename">File whose XML equivalent is to be returned.</param>
    ''' <returns>XmlDocument containing the contents of the file.</returns>
    ''' <remarks></remarks>
    Public Shared Function LoadXmlFile(ByVal filename As String) As XmlDocument
        ' Only a file that starts with the gzip signature takes the gzip path.
        If IsXmlFileCompressed(filename) Then
            Return DecompressToXml(filename)
        End If
        Dim doc As New XmlDocument()
        doc.Load(filename)
        Return doc
    End Function

    ''' <summary>
    ''' Saves an XML document to disk, optionally compressing it along the way. Returns true upon success.
    ''' </summary>
    ''' <param name="xmlString">The well formed xmlString to save.</param>
    ''' <param name="filename">Filename to save the file to. It is recommended to use something other than an xml extension for the compressed data.</param>
    ''' <param name="compress">If set to true, a compressed version of the xml document will be saved.</param>
    ''' <returns>True if file was saved successfully</returns>
    ''' <remarks></remarks>
    Public Shared Function SaveXmlFile(ByVal xmlString As String, ByVal filename As String, ByVal compress As Boolean) As Boolean
        If compress Then
            ' LoadXmlFile reads compressed files with GZipStream, so this output must be gzip for
            ' the file to load back.
            Dim Bytes As Byte() = GARTERO.Shared.IO.StreamHelper.Compress(Encoding.UTF8.GetBytes(xmlString))
            File.WriteAllBytes(filename, Bytes)
        Else
            ' WriteAllText writes UTF-8 without a byte-order mark. Markup that starts with '<'
            ' therefore keeps '<' as its first byte and is later detected as uncompressed.
            File.WriteAllText(filename, xmlString)
        End If
        ' This always returns True. Any failure surfaces as an exception from the write instead.
        Return True
    End Function

    ''' <summary>
    ''' Saves an XML document to disk, optionally compressing it along the way. Returns true upon success.
    ''' </summary>
    ''' <param name="xml">The xml to save.</param>
    ''' <param name="filename">Filename to save the file to. It is recommended to use something other than an xml extension for the compressed data.</param>
    ''' <param name="compress">If set to true, a compressed version of the xml document will be saved.</param>
    ''' <returns>True if file was saved successfully</returns>
    ''' <remarks></remarks>
    Public Shared Function SaveXmlFile(ByVal xml As XmlDocument, ByVal filename As String, ByVal compress As Boolean) As Boolean
        Return SaveXmlFile(xml.OuterXml, filename, compress)
    End Function

    ''' <summary>
    ''' Attempts to determine whether file contents are actually compressed by trying to find out.
    ''' </summary>
    ''' <param name="sourceFilename">The file to check for a payload. May be a text file, compressed file, etc.</param>
    ''' <returns>True if file's contents meet criteria and looks compressed.</returns>
    ''' <remarks>I suppose you could get fancy, but this is just a quick read and see sort of thing. Reads the first few bytes and checks for the gzip signature.</remarks>
    Public Shared Function IsXmlFileCompressed(ByVal sourceFilename As String) As Boolean
        Dim result = False
        Using sourceStream As New FileStream(sourceFilename, FileMode.Open, FileAccess.Read)
            ' The buffer holds 127 bytes, but only the first two are inspected: gzip data begins
            ' with 1F 8B. Plain XML may begin with a byte-order mark, whitespace or UTF-16.
            Dim bytes(126) As Byte
            sourceStream.Read(bytes, 0, bytes.Length)
            result = bytes(0) = &H1F AndAlso bytes(1) = &H8B
        End Using
        Return result
    End Function

    ''' <summary>
    ''' Decompresses a file stored in the filesystem and copies the results to another file.
    ''' </summary>
    ''' <param name="sourceFilename">The filename containing the compressed payload.</param>
    ''' <param name="destinationFilename">The destination filename containing the decompressed output.</param>
    ''' <remarks></remarks>
    Public Shared Sub DecompressToFile(ByVal sourceFilename As String, ByVal destinationFilename As String)
        Using sourceStream As New FileStream(sourceFilename, FileMode.Open, FileAccess.Read)
            Using decompressedStream As New GZipStream(sourceStream, CompressionMode.Decompress)
                ' FileMode.Create truncates an existing destination file.
                Using destinationStream As New FileStream(destinationFilename, FileMode.Create, FileAccess.Write)
                    Dim buffer(4095) As Byte
                    Dim bytesRead As Integer = decompressedStream.Read(buffer, 0, buffer.Length)
                    ' The loop ends when Read returns 0 at the end of the decompressed data.
                    Do While (bytesRead <> 0)
                        destinationStream.Write(buffer, 0, bytesRead)
                        bytesRead = decompressedStream.Read(buffer, 0, buffer.Length)
                    Loop
                End Using
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Decompresses a file stored in the filesystem and copies the results into an XmlDocument
    ''' </summary>
    ''' <param name="sourceFilename">The filename containing the compressed payload.</param>
    ''' <returns>XmlDocument containing the deserialized output.</returns>
    ''' <remarks></remarks>
    Public Shared Function DecompressToXml(ByVal sourceFilename As String) As XmlDocument
        Dim strBuilder As New StringBuilder()
        Using sourceStream As New FileStream(sourceFilename, FileMode.Open, FileAccess.Read)
            Using decompressedStream As New GZipStream(sourceStream, CompressionMode.Decompress)
                Dim buffer(4095) As Byte
                Dim utf8 As Decoder = Encoding.UTF8.GetDecoder()
                Dim chars(Encoding.UTF8.GetMaxCharCount(buffer.Length)) As Char
                Dim bytesRead As Integer = decompressedStream.Read(buffer, 0, buffer.Length)
                Do While (bytesRead <> 0)
                    '' Read the bytes, just in case.

                    strBuilder.Append(chars, 0, utf8.GetChars(buffer, 0, bytesRead, chars, 0))
                    bytesRead = decompressedStream.Read(buffer, 0, buffer.Length)
                Loop
                ' The trailing newline is whitespace after the root element, which LoadXml
                ' accepts.
                strBuilder.AppendLine()
            End Using
        End Using

        Dim doc As New XmlDocument

        doc.LoadXml(strBuilder.ToString)
        strBuilder.Clear()

        Return doc
    End Function

#End Region

End Class
End Namespace
