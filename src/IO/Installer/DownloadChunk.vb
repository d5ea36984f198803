' One byte range of a download, addressed by Position and Length, with progress flags. Chunks are
' stored as files named from the version hash and the chunk index. IsDownloading is excluded from
' XML serialization, so it is False again after a reload, while IsComplete is kept.
Imports System.Xml.Serialization

Namespace IO.Installer
	<Serializable>
	Public Class DownloadChunk
		Public Property Index As Integer
		Public Property Position As Long
		Public Property Length As Long
		Public Property IsComplete As Boolean
		<XmlIgnore>
		Public Property IsDownloading As Boolean
		Public Function GetChunkFilename(version As Version) As String
			' Index 3 gives "<hash>(3).dat", so chunks of the same version never share a name.
			Return $"{version.Hash}({Me.Index}).dat"
		End Function
		Public Function GetChunkFilenameWithPath(version As Version, installerPath As String) As String
			If String.IsNullOrWhiteSpace(installerPath) Then
				Return GetChunkFilename(version)
			Else
				Return $"{installerPath}/{GetChunkFilename(version)}"
			End If
		End Function
		Public Overrides Function ToString() As String
			' The end shown is Position + Length: position 1000 and length 500 print as "1000 to
			' 1500".
			Return $"DownloadChunk: {Me.Index}, {Me.Position} to {Me.Position + Me.Length}"
		End Function

	End Class

End Namespace
