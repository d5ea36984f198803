Imports System.IO.Compression
Imports System.Text
Imports System.Xml
Imports Microsoft.IO

Public Class CompressionTests
    Implements IDisposable

    ''' <summary>
    ''' Each test instance gets a unique temp file name plus a second name beside it. File.Delete
    ''' does not throw for a missing file, so Dispose cleans up even when a test never wrote _other.
    ''' </summary>
    Private ReadOnly _file As String = System.IO.Path.Combine(System.IO.Path.GetTempPath(), Guid.NewGuid().ToString("N"))
    Private ReadOnly _other As String = _file & ".out"

    ' Over 4096 bytes of two-byte UTF-8 characters, so they also straddle the read buffer's ends.
    Private Shared ReadOnly Xml As String = "<r a=""é"">-" & New String("é"c, 5000) & "</r>"

    Public Sub Dispose() Implements IDisposable.Dispose
        File.Delete(_file)
        File.Delete(_other)
    End Sub

    ''' <summary>
    ''' The inner Using closes the gzip stream before ToArray, so the final compressed block is
    ''' flushed into the buffer first.
    ''' </summary>
    Private Shared Function GZip(bytes As Byte()) As Byte()
        Using ms As New MemoryStream()
            Using gz As New GZipStream(ms, CompressionMode.Compress)
                gz.Write(bytes, 0, bytes.Length)
            End Using
            Return ms.ToArray()
        End Using
    End Function

    <Theory>
    <InlineData(True)>
    <InlineData(False)>
    Public Sub SaveXmlFile_ThenLoadXmlFile_RoundTripsNonAsciiText(compress As Boolean)
        Dim doc As New XmlDocument()
        doc.LoadXml(Xml)

        ' Whether or not compression is chosen, IsXmlFileCompressed must report the choice, and
        ' loading must return the same markup.
        Assert.True(GARTERO.IO.Compression.SaveXmlFile(doc, _file, compress))

        Assert.Equal(compress, GARTERO.IO.Compression.IsXmlFileCompressed(_file))
        Assert.Equal(doc.OuterXml, GARTERO.IO.Compression.LoadXmlFile(_file).OuterXml)
    End Sub

    <Fact>
    Public Sub LoadXmlFile_ReadsPlainXmlThatStartsWithAByteOrderMark()
        ' UTF8Encoding(True) writes a byte order mark before the text, and the loader must skip
        ' it.
        File.WriteAllText(_file, Xml, New UTF8Encoding(True))

        Assert.Equal(Xml, GARTERO.IO.Compression.LoadXmlFile(_file).OuterXml)
    End Sub

    <Fact>
    Public Sub DecompressToFile_WritesTheUnzippedBytesOverALongerExistingFile()
        Dim data As Byte() = Encoding.UTF8.GetBytes(Xml)
        File.WriteAllBytes(_file, GZip(data))
        ' The target is pre-filled with more zero bytes than the data. The test fails if the
        ' output overwrites the start without truncating the rest.
        File.WriteAllBytes(_other, New Byte(data.Length + 100) {})

        GARTERO.IO.Compression.DecompressToFile(_file, _other)

        Assert.Equal(data, File.ReadAllBytes(_other))
    End Sub

    <Theory>
    <InlineData(0)>
    <InlineData(100000)>
    Public Sub Decompress2_ReturnsTheUnzippedBytesFromTheStart(capacity As Integer)
        Dim data As Byte() = Encoding.UTF8.GetBytes(Xml)

        ' Both a zero capacity and one far above the data size must give a stream positioned at
        ' the start, since CopyTo reads from the current position.
        Using result = GARTERO.IO.RecyclableMemoryStreamHelper.Decompress2(GZip(data), capacity, New RecyclableMemoryStreamManager())
            Dim copy As New MemoryStream()
            result.CopyTo(copy)
            Assert.Equal(data, copy.ToArray())
        End Using
    End Sub

End Class
