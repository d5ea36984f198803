' Converts images between WPF BitmapSource/BitmapImage and GDI+ Bitmap/Image by encoding them into
' memory streams, and it also creates, rotates, overlays and saves images. The file type checks
' first test the extension in IsFilenameValidImage and then read the file's leading bytes, and
' IsImage tries the four formats in turn. Images stored as Base64 text in XML are read by loading
' a document, selecting one node by XPath and decoding its value. The file-based XML helpers feed
' the XmlDocument overload and turn any exception into Nothing.
Imports System.Drawing
Imports System.IO
Imports System.Windows.Controls
Imports System.Windows.Media.Imaging
Imports System.Xml
Imports GARTERO.Extensions
Imports GARTERO.IO

Namespace Imaging
Public Class ImageHelper
    ''' <summary>
    ''' Encodes the source as a one-frame BMP in memory and has GDI+ decode that stream into a new
    ''' Bitmap.
    ''' </summary>
    Public Shared Function BitmapFromSource(bitmapSource As BitmapSource) As System.Drawing.Bitmap
        ' GDI+ reads from the stream for the bitmap's whole life, so the stream is left open.
        Dim outStream = New MemoryStream()
        Dim enc = New BmpBitmapEncoder
        enc.Frames.Add(BitmapFrame.Create(bitmapSource))
        enc.Save(outStream)
        ' Saving leaves the position at the end of the data, so without this rewind the Bitmap
        ' constructor would find nothing to read.
        outStream.Position = 0
        Return New Bitmap(outStream)
    End Function
    ''' <summary>
    ''' With OnLoad, EndInit reads the whole file into memory, so the file is not held open
    ''' afterwards. New Uri needs an absolute path or file URI; a relative name throws.
    ''' </summary>
    Public Shared Function BitmapImageFromFilename(ByVal filename As String) As BitmapImage
        Dim bmpImage = New BitmapImage
        bmpImage.BeginInit()
        bmpImage.CacheOption = BitmapCacheOption.OnLoad
        bmpImage.UriSource = New Uri(filename)
        bmpImage.EndInit()
        Return bmpImage
    End Function
    ''' <summary>
    ''' Returns False for a width or height below 1. Returns True without writing anything when the
    ''' file already exists, so an existing file of another size or colour is kept. Otherwise it
    ''' fills a new bitmap with the colour and saves it as PNG whatever the file's extension.
    ''' </summary>
    Public Shared Function CreateImage(ByVal width As Integer, ByVal height As Integer, ByVal col As Color, ByVal filename As String) As Boolean
        If width < 1 Then Return False
        If height < 1 Then Return False
        If File.Exists(filename) Then Return True
        Dim bmp As Bitmap
        Dim gfx As Graphics
        bmp = New Bitmap(width, height)
        gfx = Graphics.FromImage(bmp)
        Dim myBrush As SolidBrush = New SolidBrush(col)
        gfx.FillRectangle(myBrush, 0, 0, width, height)
        myBrush.Dispose()
        gfx.Dispose()
        bmp.Save(filename, System.Drawing.Imaging.ImageFormat.Png)
        bmp.Dispose()
        Return True
    End Function
    ''' <summary>
    ''' Any failure to open or read the file is swallowed and gives Nothing, as does a frame with no
    ''' metadata. DelayCreation avoids decoding the pixels, since only the metadata is needed.
    ''' </summary>
    <DebuggerNonUserCode>
    Public Shared Function GetCommentFromImageMetadata(ByVal filename As String) As String
        Dim comment As String = Nothing
        Try
            Using imagestream = New FileStream(filename, FileMode.Open, FileAccess.Read)
                Dim metadata As BitmapMetadata = BitmapFrame.Create(imagestream, BitmapCreateOptions.DelayCreation, BitmapCacheOption.None).Metadata
                If metadata IsNot Nothing Then
                    comment = metadata.Comment
                End If
            End Using
        Catch ex As Exception
        End Try
        Return comment
    End Function
    ''' <summary>
    ''' A string that is not valid Base64 throws FormatException from Convert. The True argument has
    ''' GDI+ apply any colour management embedded in the image.
    ''' </summary>
    Public Shared Function ImageFromBase64(ByVal base64String As String) As System.Drawing.Image
        ' Convert Base64 String to byte[]
        Dim imageBytes As Byte() = Convert.FromBase64String(base64String)
        ' GDI+ reads from the stream for the image's whole life, so the stream is left open.
        Dim ms As New MemoryStream(imageBytes, 0, imageBytes.Length)
        ' Convert byte[] to Image
        Return System.Drawing.Image.FromStream(ms, True)
    End Function
    ''' <summary>
    ''' Accepts only an existing, non-empty file named .bmp whose first two bytes match the BMP
    ''' signature. If the file is shorter, the unread bytes stay zero and the test fails.
    ''' </summary>
    Public Shared Function IsBmpImage(ByVal filename As String) As Boolean
        If Not IsFilenameValidImage(filename, "bmp") Then Return False
        Using reader = New FileStream(filename, FileMode.Open, FileAccess.Read)
            Dim headerBytes = New Byte(1) {}
            reader.Read(headerBytes, 0, headerBytes.Length)
            If headerBytes(0) = 66 AndAlso headerBytes(1) = 77 Then Return True
        End Using
        Return False
    End Function
    ''' <summary>
    ''' Same pattern as IsBmpImage, but for the .gif extension and a three-byte signature.
    ''' </summary>
    Public Shared Function IsGifImage(ByVal filename As String) As Boolean
        If Not IsFilenameValidImage(filename, "gif") Then Return False
        Using reader = New FileStream(filename, FileMode.Open, FileAccess.Read)
            Dim headerBytes = New Byte(2) {}
            reader.Read(headerBytes, 0, headerBytes.Length)
            If headerBytes(0) = 71 AndAlso headerBytes(1) = 73 AndAlso headerBytes(2) = 70 Then Return True
        End Using
        Return False
    End Function
    ''' <summary>
    ''' Each test also checks the extension, so content and name must agree. A PNG file named
    ''' photo.jpg fails IsJpegImage on its bytes and IsPngImage on its extension, so the result is
    ''' False.
    ''' </summary>
    Public Shared Function IsImage(ByVal filename As String) As Boolean
        If IsJpegImage(filename) Then Return True
        If IsPngImage(filename) Then Return True
        If IsBmpImage(filename) Then Return True
        If IsGifImage(filename) Then Return True
        Return False
    End Function
    ''' <summary>
    ''' Reads 11 bytes and accepts two layouts: a JFIF header, tested at the first four bytes and at
    ''' bytes 6 to 10, and an Exif header, tested only at bytes 6 to 9.
    ''' </summary>
    Public Shared Function IsJpegImage(ByVal filename As String) As Boolean
        If Not IsFilenameValidImage(filename, "jpg", "jpeg") Then Return False
        Using reader = New FileStream(filename, FileMode.Open, FileAccess.Read)
            Dim headerBytes = New Byte(10) {}
            reader.Read(headerBytes, 0, headerBytes.Length)
            ' ÿØÿà..JFIF.
            If headerBytes(0) = 255 AndAlso headerBytes(1) = 216 AndAlso headerBytes(2) = 255 AndAlso headerBytes(3) = 224 AndAlso headerBytes(6) = 74 AndAlso headerBytes(7) = 70 AndAlso headerBytes(8) = 73 AndAlso headerBytes(9) = 70 AndAlso headerBytes(10) = 0 Then
                Return True
            End If

            ' ......Exif
            If headerBytes(6) = 69 AndAlso headerBytes(7) = 120 AndAlso headerBytes(8) = 105 AndAlso headerBytes(9) = 102 Then
                Return True
            End If
        End Using
        Return False
    End Function
    ''' <summary>
    ''' All eight leading bytes must match for the file to count as PNG.
    ''' </summary>
    Public Shared Function IsPngImage(ByVal filename As String) As Boolean
        If Not IsFilenameValidImage(filename, "png") Then Return False
        Using reader = New FileStream(filename, FileMode.Open, FileAccess.Read)
            Dim headerBytes = New Byte(7) {}
            reader.Read(headerBytes, 0, headerBytes.Length)

            ' .PNG....
            If headerBytes(0) = 137 AndAlso headerBytes(1) = 80 AndAlso headerBytes(2) = 78 AndAlso headerBytes(3) = 71 AndAlso headerBytes(4) = 13 AndAlso headerBytes(5) = 10 AndAlso headerBytes(6) = 26 AndAlso headerBytes(7) = 10 Then
                Return True
            End If
        End Using
        Return False
    End Function
    ''' <summary>
    ''' Returns Nothing if either input is Nothing. Otherwise it draws the base image and then the
    ''' overlay, each at its own size, into a 96 DPI Pbgra32 render target, with the overlay placed
    ''' in the corner chosen by placement. CInt rounds each Width and Height to a whole number.
    ''' </summary>
    Public Shared Function OverlayImageSource(ByVal image As System.Windows.Media.ImageSource, ByVal imageToOverlay As System.Windows.Media.ImageSource, ByVal placement As ImageOverlayPlacement) As System.Windows.Media.ImageSource
        If image Is Nothing Or imageToOverlay Is Nothing Then Return Nothing

        Dim imagewidth = CInt(image.Width)
        Dim imageheight = CInt(image.Height)

        Dim renderbmp = New RenderTargetBitmap(imagewidth, imageheight, 96, 96, System.Windows.Media.PixelFormats.Pbgra32)
        Dim imgVisual = New System.Windows.Media.DrawingVisual
        Dim DC As System.Windows.Media.DrawingContext = imgVisual.RenderOpen
        Dim imagetooverlaywidth = CInt(imageToOverlay.Width)
        Dim imagetooverlayheight = CInt(imageToOverlay.Height)
        Dim x As Integer = 0
        Dim y As Integer = 0
        Select Case placement
            Case ImageOverlayPlacement.BottomLeft
                y = imageheight - imagetooverlayheight
            ' For a 200x100 base and a 32x32 overlay, BottomRight gives x = 168 and y = 68. An
            ' overlay larger than the base gets a negative offset and is cut off at the left or
            ' top edge.
            Case ImageOverlayPlacement.BottomRight
                y = imageheight - imagetooverlayheight
                x = imagewidth - imagetooverlaywidth
            Case ImageOverlayPlacement.TopRight
                x = imagewidth - imagetooverlaywidth
            ' TopLeft and any other value leave the overlay at 0,0.
            Case ImageOverlayPlacement.TopLeft
                'Do Nothing
        End Select
        ' Disposing the context closes it, which commits the drawing to the visual; this must
        ' happen before Render.
        Using DC
            DC.DrawImage(image, New System.Windows.Rect(0, 0, imagewidth, imageheight))
            DC.DrawImage(imageToOverlay, New System.Windows.Rect(x, y, imagetooverlaywidth, imagetooverlayheight))
        End Using
        renderbmp.Render(imgVisual)
        ' Freezing makes the result read-only and usable from other threads.
        If renderbmp.CanFreeze Then renderbmp.Freeze()
        Return renderbmp
    End Function
    ''' <summary>
    ''' Rotates about the image centre. With upsizeOk the canvas grows to hold the whole rotated
    ''' image. With both flags False the original size is kept and the content is shrunk to fit.
    ''' With upsizeOk False and clipOk True the size is kept and the corners are cut off.
    ''' </summary>
    Public Shared Function RotateImage(ByVal inputImage As System.Drawing.Image, ByVal angleDegrees As Single, ByVal upsizeOk As Boolean, ByVal clipOk As Boolean, ByVal backgroundColor As Color) As Bitmap
        If angleDegrees = 0.0 Then Return inputImage.Clone()
        ' Test for zero rotation and return a clone of the input image
        ' if no rotation is specified, since this is what Matrix.Rotate
        ' does anyway, and this saves us from having to special case
        ' rotations using angle == 0.0f below.
        ' Set up old and new image dimensions, assuming upsizeOk == true
        Dim oldWidth As Integer = inputImage.Width
        Dim oldHeight As Integer = inputImage.Height
        Dim newWidth As Integer = oldWidth
        Dim newHeight As Integer = oldHeight
        Dim scaleFactor As Single = 1.0F
        ' If upsizing not wanted and angle is not a multiple of 90 degrees,
        ' reduce the image size to just fit the rotated original.
        If (upsizeOk OrElse Not clipOk) Then
            Dim radians = angleDegrees * Math.PI / 180.0
            Dim cos = Math.Abs(Math.Cos(radians))
            Dim sin = Math.Abs(Math.Sin(radians))
            ' Absolute values keep the bounding box positive in every quadrant. For 100x50 at 30
            ' degrees, cos 0.866 and sin 0.5 give 111.6 and 93.3, which the implicit conversion to
            ' Integer rounds to 112 and 93.
            newWidth = oldWidth * cos + oldHeight * sin
            newHeight = oldWidth * sin + oldHeight * cos
        End If
        If (Not upsizeOk AndAlso Not clipOk) Then
            ' Continuing the example, min(100/112, 50/93) is about 0.54, so the rotated content is
            ' shrunk to fit the original 100x50 canvas.
            scaleFactor = Math.Min(CSng(oldWidth) / newWidth, CSng(oldHeight) / newHeight)
            newWidth = oldWidth
            newHeight = oldHeight
        End If
        Dim PF As System.Drawing.Imaging.PixelFormat = If(backgroundColor = Color.Transparent, System.Drawing.Imaging.PixelFormat.Format32bppArgb, System.Drawing.Imaging.PixelFormat.Format24bppRgb)
        ' Create the new bitmap object. If background color is transparent
        ' it must be 32-bit, otherwise 24-bit is enough.
        Dim newBitmap As Bitmap = New Bitmap(newWidth, newHeight, PF)
        ' DrawImage at a point draws at the image's physical size, so matching the DPI keeps
        ' source pixels at the same size on the new bitmap.
        newBitmap.SetResolution(inputImage.HorizontalResolution, inputImage.VerticalResolution)
        ' Create the Graphics object that does the work
        Using grafix As Graphics = Graphics.FromImage(newBitmap)
            grafix.InterpolationMode = System.Drawing.Drawing2D.InterpolationMode.HighQualityBicubic
            grafix.PixelOffsetMode = System.Drawing.Drawing2D.PixelOffsetMode.HighQuality
            grafix.SmoothingMode = System.Drawing.Drawing2D.SmoothingMode.HighQuality
            ' Set background color if not transparent
            If backgroundColor <> Color.Transparent Then grafix.Clear(backgroundColor)
            ' Set up the built-in transformation matrix to do the rotation and maybe scaling
            grafix.TranslateTransform(newWidth / 2, newHeight / 2)
            If scaleFactor <> 1.0F Then grafix.ScaleTransform(scaleFactor, scaleFactor)
            grafix.RotateTransform(angleDegrees)
            grafix.TranslateTransform(-oldWidth / 2, -oldHeight / 2)
            ' Draw the result onto the output bitmap
            grafix.DrawImage(inputImage, 0, 0)
        End Using
        Return newBitmap
    End Function
    ''' <summary>
    ''' JPEG encoding is lossy and has no alpha channel, so transparency is lost in the result. A
    ''' Nothing input returns Nothing.
    ''' </summary>
    Public Shared Function ToWindowsFormImage(ByVal bitmapSource As BitmapSource) As System.Drawing.Image
        If bitmapSource Is Nothing Then Return Nothing
        Dim result As System.Drawing.Image
        ' GDI+ reads from the stream for the image's whole life, so the stream is left open.
        Dim outStream = New MemoryStream()
        Dim enc = New JpegBitmapEncoder()
        enc.Frames.Add(BitmapFrame.Create(bitmapSource))
        enc.Save(outStream)
        outStream.Position = 0
        result = System.Drawing.Image.FromStream(outStream)
        Return result
    End Function
    ''' <summary>
    ''' The bitmap is round-tripped through BMP. Disposing the stream after EndInit is allowed
    ''' because OnLoad has already read all of it.
    ''' </summary>
    Public Shared Function ToWpfBitmap(ByVal bitmap As System.Drawing.Bitmap) As BitmapSource
        Dim result As BitmapSource
        Using outStream = New MemoryStream()
            bitmap.Save(outStream, System.Drawing.Imaging.ImageFormat.Bmp)

            outStream.Position = 0
            Dim wpfImage = New BitmapImage
            wpfImage.BeginInit()
            wpfImage.CacheOption = BitmapCacheOption.OnLoad
            wpfImage.StreamSource = outStream
            wpfImage.EndInit()
            If wpfImage.CanFreeze Then wpfImage.Freeze()
            result = wpfImage
        End Using
        Return result
    End Function
    ''' <summary>
    ''' Rejects empty names, missing or empty files and an empty extension list. Each entry gains a
    ''' leading dot and is compared without regard to case, so "jpg" matches Photo.JPG; empty
    ''' entries are skipped.
    ''' </summary>
    Private Shared Function IsFilenameValidImage(ByVal filename As String, ByVal ParamArray extensions() As String) As Boolean
        If String.IsNullOrEmpty(filename) Then Return False
        If extensions Is Nothing Then Return False
        If extensions.Length < 1 Then Return False
        Dim info = New FileInfo(filename)
        If Not info.Exists Then Return False
        If info.Length < 1 Then Return False
        For Each ext In extensions
            If String.IsNullOrEmpty(ext) Then Continue For
            If Not ext.StartsWith(".") Then ext = "." & ext
            If info.Extension Is Nothing Then Continue For
            If info.Extension.ToLower = ext.ToLower Then Return True
        Next
        Return False
    End Function
    ''' <summary>
    ''' Loads the file through Compression.LoadXmlFile and passes the document to the XmlDocument
    ''' overload; any exception gives Nothing.
    ''' </summary>
    Public Shared Function GetImageFromXML(ByVal filename As String, ByVal xpath As String) As BitmapImage
        Try
            Dim xdoc = GARTERO.IO.Compression.LoadXmlFile(filename)
            Return GetImageFromXML(xdoc, xpath)
        Catch
        End Try
        Return Nothing
    End Function
    ''' <summary>
    ''' Re-encodes the decoded image as a GIF in a new temporary file and returns its path. Any
    ''' exception, including the one from BitmapFrame.Create when no image was found, gives Nothing.
    ''' </summary>
    Public Shared Function SaveImageFromXMLToTempFile(ByVal filename As String, ByVal xpath As String) As String
        Try
            Dim xdoc = GARTERO.IO.Compression.LoadXmlFile(filename)
            Dim bi = GetImageFromXML(xdoc, xpath)
            Dim encoder = New GifBitmapEncoder()
            encoder.Frames.Add(BitmapFrame.Create(bi))
            Dim temp = DirectoryHelper.GetRandomTempFile("gif")
            Using sw = New FileStream(temp, FileMode.Create)
                encoder.Save(sw)
            End Using
            Return temp
        Catch
        End Try
        Return Nothing
    End Function
    ''' <summary>
    ''' Overwrites the file if it exists. Returns True also when bi is Nothing, in which case
    ''' nothing is written. On an exception the message goes to errorMessage and the returned
    ''' Nothing converts to False.
    ''' </summary>
    Public Shared Function SaveImageToPng(ByVal bi As BitmapImage, ByVal filename As String, ByRef errorMessage As String) As Boolean
        Try
            If bi IsNot Nothing Then
                Using sw = New FileStream(filename, FileMode.Create)
                    Dim encoder = New PngBitmapEncoder()
                    encoder.Frames.Add(BitmapFrame.Create(bi))
                    encoder.Save(sw)
                End Using
            End If
            Return True
        Catch ex As Exception
            errorMessage = ex.Message
        End Try
        Return Nothing
    End Function
    ''' <summary>
    ''' The node's Value must hold the Base64 text, so the XPath should select an attribute or text
    ''' node, because an element's Value is Nothing. A malformed XPath or a failed decode gives
    ''' Nothing.
    ''' </summary>
    Public Shared Function GetImageFromXML(ByVal xmlDocument As XmlDocument, ByVal xpath As String) As BitmapImage
        If xmlDocument Is Nothing Then Return Nothing
        If String.IsNullOrWhiteSpace(xpath) Then Return Nothing
        Try
            Dim xNode = xmlDocument.SelectSingleNode(xpath)
            If xNode IsNot Nothing Then
                Dim value = xNode.Value
                If Not String.IsNullOrWhiteSpace(value) Then Return WPFExtensions.ConvertFromBase64(value)
            End If
        Catch
        End Try
        Return Nothing
    End Function
End Class
End Namespace
