Imports System.Drawing
Imports GARTERO.Imaging

Public Class ImageHelperTests
    Implements IDisposable

    ''' <summary>
    ''' A random path with no extension; each test adds an extension, and Dispose removes every temp
    ''' file named with this prefix and a dot.
    ''' </summary>
    Private ReadOnly _base As String = System.IO.Path.Combine(System.IO.Path.GetTempPath(), Guid.NewGuid().ToString("N"))

    Public Sub Dispose() Implements IDisposable.Dispose
        For Each name In Directory.GetFiles(System.IO.Path.GetTempPath(), System.IO.Path.GetFileName(_base) & ".*")
            File.Delete(name)
        Next
    End Sub

    <Fact>
    Public Sub CreateImage_WritesAPngOfTheColourThatIsImageRecognises()
        Dim name = _base & ".png"

        Assert.True(ImageHelper.CreateImage(10, 5, Color.Red, name))

        Assert.True(ImageHelper.IsImage(name))
        Using bmp As New Bitmap(name)
            Assert.Equal(New Size(10, 5), bmp.Size)
            ' The bottom-right pixel shows the fill reaches the last row and column.
            Assert.Equal(Color.Red.ToArgb(), bmp.GetPixel(9, 4).ToArgb())
        End Using
    End Sub

    <Fact>
    Public Sub CreateImage_RefusesAnEmptySizeAndKeepsAnExistingFile()
        Dim name = _base & ".png"

        ' A zero width or height returns False and writes nothing.
        Assert.False(ImageHelper.CreateImage(0, 5, Color.Red, name))
        Assert.False(ImageHelper.CreateImage(5, 0, Color.Red, name))
        Assert.False(File.Exists(name))
        File.WriteAllText(name, "x")
        ' With the file already present the call still returns True, but the existing content "x"
        ' is left untouched.
        Assert.True(ImageHelper.CreateImage(5, 5, Color.Red, name))
        Assert.Equal("x", File.ReadAllText(name))
    End Sub

    <Theory>
    <InlineData("jpg", "FFD8FFE000104A46494600", True)>
    <InlineData("JPEG", "FFD8FFE100004578696600", True)>
    <InlineData("png", "89504E470D0A1A0A", True)>
    <InlineData("bmp", "424D", True)>
    <InlineData("gif", "474946", True)>
    <InlineData("jpg", "89504E470D0A1A0A000000", False)>
    <InlineData("png", "89504E470D0A1A0B", False)>
    <InlineData("bmp", "474946", False)>
    <InlineData("gif", "424D00", False)>
    <InlineData("txt", "424D", False)>
    <InlineData("png", "", False)>
    Public Sub IsImage_NeedsTheExtensionAndTheMatchingSignature(extension As String, hex As String, expected As Boolean)
        ' The extension varies per row, so a case such as "JPEG" checks that the extension test
        ' ignores case.
        Dim name = _base & "." & extension
        ' Two hex digits make one byte, so "424D" becomes {&H42, &H4D}, and "" writes an empty
        ' file.
        File.WriteAllBytes(name, Enumerable.Range(0, hex.Length \ 2).Select(Function(i) Convert.ToByte(hex.Substring(i * 2, 2), 16)).ToArray())

        ' The extension must be an image type and the bytes must match that type's signature. A
        ' PNG signature under .jpg fails, a changed last byte fails, .txt fails even with a BMP
        ' signature, and an empty file fails.
        Assert.Equal(expected, ImageHelper.IsImage(name))
    End Sub

    <Fact>
    Public Sub ImageFromBase64_DecodesAnEncodedPng()
        Dim base64 As String
        Using bmp As New Bitmap(3, 2), ms As New MemoryStream()
            bmp.SetPixel(2, 1, Color.Blue)
            ' The PNG is built in memory so the decoded image can be compared pixel by pixel with
            ' a known source.
            bmp.Save(ms, Imaging.ImageFormat.Png)
            base64 = Convert.ToBase64String(ms.ToArray())
        End Using

        Using img = CType(ImageHelper.ImageFromBase64(base64), Bitmap)
            Assert.Equal(New Size(3, 2), img.Size)
            Assert.Equal(Color.Blue.ToArgb(), img.GetPixel(2, 1).ToArgb())
        End Using
    End Sub

    ' The source is 100x50, red on the left half and blue on the right; 90 degrees turns it clockwise.
    <Theory>
    <InlineData(0, False, False, 100, 50, 10, 25, "Red")>
    <InlineData(90, True, False, 50, 100, 25, 95, "Blue")>
    <InlineData(90, False, True, 100, 50, 50, 45, "Blue")>
    <InlineData(90, False, False, 100, 50, 30, 25, "Lime")>
    Public Sub RotateImage_GrowsClipsOrShrinksAsAsked(angle As Single, upsizeOk As Boolean, clipOk As Boolean, width As Integer, height As Integer, x As Integer, y As Integer, colour As String)
        Using source As New Bitmap(100, 50)
            source.SetResolution(96, 96) ' libgdiplus leaves a new bitmap at 0 DPI, which SetResolution refuses
            Using g = Graphics.FromImage(source)
                g.Clear(Color.Blue)
                g.FillRectangle(Brushes.Red, 0, 0, 50, 50)
            End Using

            ' Upsizing gives a 50x100 canvas with the blue right half at the bottom. Clipping
            ' keeps 100x50 and crops, putting blue at (50,45). With neither, the rotated picture
            ' is shrunk to fit, so (30,25) falls outside it and shows the Lime fill.
            Using rotated = ImageHelper.RotateImage(source, angle, upsizeOk, clipOk, Color.Lime)
                Assert.Equal(New Size(width, height), rotated.Size)
                Assert.Equal(Color.FromName(colour).ToArgb(), rotated.GetPixel(x, y).ToArgb())
            End Using
        End Using
    End Sub

End Class
