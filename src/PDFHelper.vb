Public Class PDFHelper
    Public Shared Function RunPDFPageImporter(ByVal filename As String, ByVal tempFile As String, ByVal page As Integer, ByVal res As Integer, ByVal errorLog As String, ByRef errorMessage As String) As Boolean
        Dim isOK = True
        ' File.Delete does not throw for a missing file. Clearing both paths means stale output
        ' cannot pass as this run's result.
        System.IO.File.Delete(tempFile) ' Delete Anyway - So PDFPageImporter doesn't return the last execution's result
        System.IO.File.Delete(errorLog) ' Delete Anyway this file is read if it's there, to be sure we're not reading the last execution's result
        Dim args = String.Format("""{0}"" ""{1}"" {2} {3} ""{4}""", filename, tempFile, page, res, errorLog)
        Dim start = New ProcessStartInfo("PDFPageImporter.exe", args)
        With start
            .RedirectStandardOutput = True
            .UseShellExecute = False
            .CreateNoWindow = True
        End With
        Dim importer = New Process()
        importer.StartInfo = start
        Using proc = importer
            proc.Start()
            ' The output is read to its end, so the importer never blocks on a full pipe.
            proc.StandardOutput.ReadToEnd()
            proc.WaitForExit()
        End Using
        ' Success depends only on the error log. A missing or blank log means OK, and the log is
        ' removed once read.
        If System.IO.File.Exists(errorLog) Then
            errorMessage = System.IO.File.ReadAllText(errorLog)
            isOK = String.IsNullOrWhiteSpace(errorMessage)
            System.IO.File.Delete(errorLog)
        End If
        Return isOK
    End Function
End Class
