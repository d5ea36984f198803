Imports System.IO
Imports Microsoft.IO

Namespace IO
''' <summary>
''' Decompresses gzip data into streams taken from a RecyclableMemoryStreamManager.
''' </summary>
Public Class RecyclableMemoryStreamHelper

#Region " Methods "

    ''' <summary>
    ''' Flattens compressed bytes and returns an uncompressed stream.
    ''' </summary>
    ''' <param name="compressedBytes">Compressed bytes that are arguably compressed somehow.</param>
    ''' <param name="capacity">Capacity of the target recyclable stream to generate.</param>
    ''' <param name="manager">An existing RecyclableMemoryStreamManager</param>
    ''' <returns>Flattened IO.Stream</returns>
    Public Shared Function Decompress2(ByVal compressedBytes As Byte(), ByVal capacity As Integer, ByVal manager As RecyclableMemoryStreamManager) As Stream
        Using objCompressedStream As Stream = manager.GetStream(Nothing, compressedBytes.Length)
            objCompressedStream.Write(compressedBytes, 0, compressedBytes.Length)
            objCompressedStream.Position = 0
            Using objGZIPStream As New System.IO.Compression.GZipStream(objCompressedStream, System.IO.Compression.CompressionMode.Decompress)
                ' The capacity is used as the initial size only when it exceeds the compressed
                ' length; otherwise the stream grows as needed. The returned stream is not
                ' disposed here, so the caller owns it and must dispose it to return its blocks to
                ' the pool.
                Dim objStream As Stream = If(capacity > compressedBytes.Length, manager.GetStream(Nothing, capacity), manager.GetStream())
                Try
                    objGZIPStream.CopyTo(objStream)
                Catch
                    objStream.Dispose()
                    Throw
                End Try
                objGZIPStream.Close()
                objStream.Position = 0
                Return objStream
            End Using
        End Using
    End Function
#End Region

End Class
End Namespace
