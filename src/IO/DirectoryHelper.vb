Imports System.IO

Namespace IO
    ''' <summary>
    ''' Computes the total size of a directory.
    ''' <example>
    ''' <code>
    '''  Dim size As Long = DirectoryHelper.CalculateFolderSize("C:\somefolder")
    ''' </code>
    ''' </example>
    ''' </summary>
    Public Class DirectoryHelper

#Region " Constructor "

#End Region

#Region " Methods "

        ''' <summary>
        ''' Attempts to calculate the total size of a directory, including hidden files and all sub folders
        ''' </summary>
        ''' <param name="folderName">Path of the directory</param>
        ''' <returns>The total size of the directory, or 0 if the directory does not exist</returns>
        ''' <remarks></remarks>
        Public Shared Function CalculateFolderSize(folderName As String) As Long
            Return CalculateFolderSize(folderName, True, Nothing)
        End Function

        ''' <summary>
        ''' Attempts to calculate the total size of a directory with the specified search pattern (i.e. only * or *.zip)
        ''' </summary>
        ''' <param name="folderName">Path of the directory</param>
        ''' <param name="searchPattern">The search pattern to use.  Use null or an empty string for all files.</param>
        ''' <returns>The total size of the directory, or 0 if the directory does not exist</returns>
        ''' <remarks></remarks>
        Public Shared Function CalculateFolderSize(folderName As String, searchPattern As String) As Long
            Return CalculateFolderSize(folderName, True, searchPattern)
        End Function

        ''' <summary>
        ''' Attempts to calculate the total size of a directory, including hidden files and any sub folders
        ''' </summary>
        ''' <param name="folderName">Path of the directory</param>
        ''' <param name="includeSubFolders">When set to True calculates the size of the folder and all its subfolders,
        '''                              when set to False only calculates the size of the folder itself.</param>
        ''' <returns>The total size of the directory, or 0 if the directory does not exist</returns>
        ''' <remarks></remarks>
        Public Shared Function CalculateFolderSize(folderName As String, includeSubFolders As Boolean) As Long
            Return CalculateFolderSize(folderName, includeSubFolders, Nothing)
        End Function

        ''' <summary>
        ''' Attempts to calculate the total size of a directory.
        ''' </summary>
        ''' <param name="folderName">Path of the directory</param>
        ''' <param name="includeSubFolders">When set to True calculates the size of the folder and all its subfolders,
        '''                              when set to False only calculates the size of the folder itself.</param>
        ''' <param name="searchPattern">The search pattern to use.  Use null or an empty string for all files.</param>
        ''' <returns>The total size of the directory, or 0 if the directory does not exist</returns>
        ''' <remarks></remarks>
        Public Shared Function CalculateFolderSize(folderName As String, includeSubFolders As Boolean, searchPattern As String) As Long
            ' A missing folder yields 0, the same result as an empty folder, so callers cannot
            ' tell the two apart from the return value.
            If Not Directory.Exists(folderName) Then Return 0

            Dim size As Long = 0

            If includeSubFolders Then
                '' Enumerate all subdirectories and Add their size
                For Each subDir As String In Directory.EnumerateDirectories(folderName)
                    ' Each nested level adds one recursive call. The same search pattern is
                    ' applied in every subfolder, and subfolder names themselves never have to
                    ' match it.
                    size += CalculateFolderSize(subDir, includeSubFolders, searchPattern)
                Next
            End If

            '' Enumerate all files and Add their size
            For Each filename As String In Directory.EnumerateFiles(folderName, If(String.IsNullOrEmpty(searchPattern), "*", searchPattern))
                ' Hidden files are counted too, because the file enumeration does not filter on
                ' attributes. A file removed after it was enumerated makes Length throw here.
                size += (New FileInfo(filename)).Length
            Next

            Return size
        End Function

        ''' <summary>
        ''' Copies one directory to another, including all the contents of the first
        ''' </summary>
        ''' <param name="sourcePath">The source directory to copy.</param>
        ''' <param name="destinationPath">The name of the directory to copy to. Subfolders will automatically be created.</param>
        ''' <remarks></remarks>
        Public Shared Sub CopyDirectory(sourcePath As String, destinationPath As String)
            ' The destination must exist before the parallel copies and the recursive calls write
            ' into it.
            If Not Directory.Exists(destinationPath) Then Directory.CreateDirectory(destinationPath)

            ' This runs concurrently for the files of one folder only. Each call builds its own
            ' target name from destinationPath.
            Dim copyFile As Action(Of String) = Sub(filename As String)
                                                    Dim newName As String = DirectoryHelper.PathCombine(destinationPath, Path.GetFileName(filename))
                                                    If File.Exists(newName) Then
                                                        ' An existing target is overwritten only when the
                                                        ' source is strictly newer. Equal or older targets
                                                        ' are left untouched, so repeated runs copy only
                                                        ' changed files.
                                                        If File.GetLastWriteTime(filename) > File.GetLastWriteTime(newName) Then
                                                            File.Copy(filename, newName, True)
                                                        End If
                                                    Else
                                                        File.Copy(filename, newName)
                                                    End If
                                                End Sub

            ' The file list is read in full first, and the copy order is unspecified. An exception
            ' in any copy surfaces as an AggregateException once the running copies stop.
            Parallel.ForEach(Directory.GetFiles(sourcePath), copyFile)

            ' Subfolders are handled one after another, after all files of this level. Files
            ' already in the destination that have no source are kept, so the result is a merge.
            For Each subDirectory As String In Directory.GetDirectories(sourcePath)
                Dim newName As String = DirectoryHelper.PathCombine(destinationPath, Path.GetFileName(subDirectory))
                CopyDirectory(subDirectory, newName)
            Next

        End Sub

        ''' <summary>
        ''' Creates all the parent directories needed to create the specified folder.
        ''' </summary>
        ''' <param name="path">Path of the new directory and all its parents.</param>
        ''' <remarks></remarks>
        Public Shared Sub CreateDirectory(path As String)
            Dim dirInfo As New DirectoryInfo(path)
            ' Ancestors are created from the drive root downward. The root's Parent is Nothing,
            ' which ends the recursion. Folders that already exist are skipped.
            If dirInfo.Parent IsNot Nothing Then CreateDirectory(dirInfo.Parent)
            If dirInfo.Exists Then Exit Sub
            dirInfo.Create()
        End Sub

        ''' <summary>
        ''' Creates all the parent directories needed to create the specified folder.
        ''' </summary>
        ''' <param name="directoryInfo">DirectoryInfo object to generate</param>
        ''' <remarks></remarks>
        Public Shared Sub CreateDirectory(directoryInfo As DirectoryInfo)
            ' Same walk as the path overload. Parents are handled before the Exists check, so they
            ' are visited even when this folder already exists.
            If directoryInfo.Parent IsNot Nothing Then CreateDirectory(directoryInfo.Parent)
            If directoryInfo.Exists Then Exit Sub
            directoryInfo.Create()
        End Sub

        ''' <summary>
        ''' Counts all the files from the specified directory and all subfolders.
        ''' </summary>
        ''' <param name="folderName">The directory to count recursive files in.</param>
        ''' <returns>File count found, or 0 if the folder does not exist.</returns>
        ''' <remarks></remarks>
        Public Shared Function GetFileCount(folderName As String) As Integer
            Return GetFileCount(folderName, True)
        End Function

        ''' <summary>
        ''' Counts all the files from the specified directory and all subfolders.
        ''' </summary>
        ''' <param name="folderName">The directory to count recursive files in.</param>
        ''' <param name="includeSubFolders">When true, will count files including the subfolders.  When false, will
        ''' only count files in the given directory.</param>
        ''' <returns>File count found, or 0 if the folder does not exist.</returns>
        ''' <remarks></remarks>
        Public Shared Function GetFileCount(folderName As String, includeSubFolders As Boolean) As Integer
            ' A missing folder counts as 0 files.
            If Not Directory.Exists(folderName) Then Return 0

            Dim fileCount As Integer = 0

            If includeSubFolders Then
                '' Enumerate all subdirectories and Add their file count
                For Each subDir As String In Directory.EnumerateDirectories(folderName)
                    ' The count includes files at every depth. Folders themselves are not counted.
                    fileCount += GetFileCount(subDir, includeSubFolders)
                Next
            End If

            '' Enumerate all files and count them
            For Each filename As String In Directory.EnumerateFiles(folderName)
                fileCount += 1
            Next

            Return fileCount
        End Function

        ''' <summary>
        ''' Retrieves relative path info for a file within the specified root
        ''' </summary>
        ''' <param name="file">A FileInfo object for the target file</param>
        ''' <param name="root">A DirectoryInfo object that represents the base directory</param>
        ''' <returns>The target file's relative path to root.  Nothing if the file is not a child of root.</returns>
        ''' <remarks></remarks>
        Public Shared Function GetRelativePath(file As FileInfo, root As DirectoryInfo) As String
            Return GetRelativePath(file.FullName, root.FullName)
        End Function

        ''' <summary>
        ''' Retrieves relative path info for a file within the specified root
        ''' </summary>
        ''' <param name="fullName">The full path of the source file</param>
        ''' <param name="rootName">The full path of the base directory</param>
        ''' <returns>The target file's relative path to root.  Nothing if the file is not a child of root.</returns>
        ''' <remarks></remarks>
        Public Shared Function GetRelativePath(fullName As String, rootName As String) As String
            If String.IsNullOrEmpty(fullName) Then Throw New ArgumentNullException("fullName cannot be nothing")
            If String.IsNullOrEmpty(rootName) Then Throw New ArgumentNullException("rootName cannot be nothing")

            ' Both names are expanded to full paths, so relative input is resolved against the
            ' current directory.
            Dim file As New FileInfo(fullName)
            Dim root As New DirectoryInfo(rootName)

            '' Remove any trailing slash from the directory's FullName
            Dim dirName As String
            ' The trailing separator is dropped so that skipping Length + 1 characters lands just
            ' past the separator. For example, root "C:\data\" becomes "C:\DATA".
            If root.FullName.EndsWith("\") Then
                dirName = root.FullName.Substring(0, root.FullName.Length - 1).ToUpper()
            Else
                dirName = root.FullName.ToUpper()
            End If

            '' Enumerate the parent directories, looking for a match
            Dim dir As DirectoryInfo = file.Directory
            Do While dir IsNot Nothing
                ' Both sides are upper-cased, so the match ignores case as Windows paths do.
                If dir.FullName.TrimEnd("\"c).ToUpper() = dirName Then
                    ' The expanded file name begins with the root's full path. For example,
                    ' "C:\data\sub\a.txt" with root "C:\data" skips 8 characters and returns
                    ' "sub\a.txt".
                    Return file.FullName.Substring(dirName.Length + 1)
                End If
                ' The file's own folder is checked first, so a file directly in root returns just
                ' its name. The walk stops after the drive root.
                dir = dir.Parent
            Loop

            '' Root directory not found
            Return Nothing
        End Function

        ''' <summary>
        ''' Combines the two paths.
        ''' </summary>
        ''' <param name="path1">The primary path.  Should not have a trailing directory separator.</param>
        ''' <param name="path2">The path to add to the primary path.  Should not have a leading directory separator.  Both relative and absolute paths accepted.</param>
        ''' <returns>The two paths effectively combined.  Nothing if the source paths were not good.</returns>
        ''' <remarks></remarks>
        Public Shared Function PathCombine(path1 As String, path2 As String) As String
            ' An empty first path yields Nothing. An empty second path returns the first
            ' unchanged.
            If String.IsNullOrEmpty(path1) Then Return Nothing
            If String.IsNullOrEmpty(path2) Then Return path1

            ' Path.Combine returns path2 alone when it is rooted, so one leading separator is
            ' removed. "C:\a" plus "\b" gives "C:\a\b". Only one separator is stripped, and a
            ' drive path such as "D:\x" still replaces path1.
            Select Case path2(0)
                Case Path.DirectorySeparatorChar, Path.AltDirectorySeparatorChar
                    path2 = path2.Substring(1)
            End Select

            Return Path.Combine(path1, path2)
        End Function

        ''' <summary>
        ''' Generates a temporary filename for a type of file to temp directory
        ''' </summary>
        ''' <param name="extension">Include the file extension or an additional specifier to the file name</param>
        ''' <returns>Returns a UNC name for a temporary file.</returns>
        ''' <remarks></remarks>
        Public Shared Function GetRandomTempFile(Optional ByVal extension As String = Nothing) As String
            ' This only produces a random 8.3 name. Nothing is created on disk.
            Dim file As String = Path.GetRandomFileName()

            If Not String.IsNullOrWhiteSpace(extension) Then
                ' A supplied extension replaces the random one. Collapsing ".." lets callers pass
                ' "txt" or ".txt", and both give a name like "abcdefgh.txt".
                file = Path.GetFileNameWithoutExtension(file)
                file &= String.Concat(If(extension Is Nothing, "", "." & extension))
                file = file.Replace("..", ".")
            End If

            ' GetTempPath ends with a separator, so plain concatenation forms a valid path.
            Return String.Format("{0}{1}", Path.GetTempPath(), file)
        End Function

#End Region

    End Class
End Namespace
