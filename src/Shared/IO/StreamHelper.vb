Namespace [Shared].IO
    ''' <summary>
    ''' Byte helpers for streams.
    ''' </summary>
    Public Class StreamHelper

        ''' <summary>
        ''' Returns the bytes gzip-compressed, as Compression.DecompressToXml reads them back.
        ''' </summary>
        Public Shared Function Compress(bytes As Byte()) As Byte()
            Using output As New System.IO.MemoryStream()
                Using gzip As New System.IO.Compression.GZipStream(output, System.IO.Compression.CompressionMode.Compress)
                    gzip.Write(bytes, 0, bytes.Length)
                End Using
                Return output.ToArray()
            End Using
        End Function

    End Class
End Namespace
