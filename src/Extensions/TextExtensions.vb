' Extension methods for strings and string arrays: length limiting, turning text into a stream,
' and turning names into readable or file-safe text. Encrypt and Decrypt form a pair. Decrypt only
' recovers text that Encrypt produced for the same Windows user and with the same entropy string,
' and it returns Nothing instead of throwing when that fails. The other methods stand alone and
' all return new strings.
Imports System.IO
Imports System.Text.RegularExpressions
Imports System.Security.Cryptography
Imports System.Text
Imports System.Runtime.CompilerServices

Namespace Extensions
	Public Module TextExtensions
		<Extension()>
		Public Function ShortenString(stringToShorten As String, newLength As Integer, isAbsoluteLength As Boolean, stringToAppend As String) As String

			Dim stringShortenedTo As Integer
			'Determine if we do not need shortened this as the string is already less than the max length
			If isAbsoluteLength = False AndAlso (newLength + stringToAppend.Length) > stringToShorten.Length Then
				Return stringToShorten
			ElseIf isAbsoluteLength AndAlso newLength >= stringToShorten.Length Then
				Return stringToShorten
			Else
				'Determine the length of the output string
				If isAbsoluteLength = False Then
					' If no space follows newLength, IndexOf returns -1, so the line below keeps
					' the whole string, and stringToAppend is still added.
					stringShortenedTo = stringToShorten.IndexOf(" ", newLength)
				Else
					' The suffix's length is taken from the budget so the total equals newLength;
					' 10 - 3 = 7 characters kept for "...".
					stringShortenedTo = newLength - stringToAppend.Length
				End If
				If stringShortenedTo <= 0 Then stringShortenedTo = stringToShorten.Length
				'Return the shortened string
				Return stringToShorten.Substring(0, stringShortenedTo) & stringToAppend
			End If


		End Function

		<Extension()>
		Public Function ToStream(str As String) As Stream
			Dim memory As New MemoryStream()
			Dim writer As New StreamWriter(memory, Encoding.UTF8)
			writer.Write(str)
			writer.Flush()
			memory.Position = 0
			Return memory

		End Function


		<Extension()>
		Public Function Encrypt(plainText As String, entropy As String) As String
			' Encrypts a string using a user-specific key
			' plainText = the text to encrypt
			' entropy = additional bytes used for encryption (optional)
			' returns = encrypted string

			If plainText Is Nothing Then
				Return Nothing
			End If

			' Decrypt must use the same encoding.
			Dim data As Byte() = Encoding.UTF8.GetBytes(plainText)
			Dim entropyBytes As Byte() = Nothing
			If Not String.IsNullOrEmpty(entropy) Then
				' Entropy is ASCII-encoded; Decrypt encodes it the same way, and any difference
				' makes decryption fail.
				entropyBytes = ASCIIEncoding.ASCII.GetBytes(entropy)
			End If

			Dim encryptedData As Byte() = ProtectedData.Protect(data, entropyBytes, DataProtectionScope.CurrentUser)
			Return Convert.ToBase64String(encryptedData)
		End Function

		<Extension()>
		Public Function Decrypt(encryptedText As String, entropy As String) As String
			' Decrypts a string using a user-specific key
			' encryptedText = text to decrypt
			' entropy = additional bytes used for decryption (optional)
			' returns = plain text sting or null

			If String.IsNullOrEmpty(encryptedText) Then
				Return Nothing
			End If

			Dim entropyBytes As Byte() = Nothing
			If Not String.IsNullOrEmpty(entropy) Then
				entropyBytes = ASCIIEncoding.ASCII.GetBytes(entropy)
			End If

			' Invalid Base64, a different user, or mismatched entropy all end in the catch, which
			' yields Nothing rather than an exception.
			Try
				Dim encryptedDataFromText As Byte() = Convert.FromBase64String(encryptedText)
				Dim decryptedData As Byte() = ProtectedData.Unprotect(encryptedDataFromText, entropyBytes, DataProtectionScope.CurrentUser)

				Return Encoding.UTF8.GetString(decryptedData)
			Catch ex As Exception
				Return Nothing
			End Try
		End Function

		<Extension()>
		Public Function ToCommaSeperatedString(text As String()) As String
			If text Is Nothing Then Return Nothing
			Dim sb As New StringBuilder()
			For i As Integer = 0 To (text.Count() - 1)
				If i = text.Count() - 1 Then
					sb.Append(text(i))
				Else
					sb.Append(text(i) & ", ")
				End If
			Next
			Return sb.ToString()
		End Function

		<Extension()>
		Public Function ToCommaSeparatedString(text As IEnumerable(Of String)) As String
			If text Is Nothing Then Return Nothing
			Dim sb As New StringBuilder()
			For i As Integer = 0 To (text.Count() - 1)
				If i = text.Count() - 1 Then
					' Indexing an IEnumerable in VB goes through element-at-position lookup, so
					' each item is reached by position.
					sb.Append(text(i))
				Else
					sb.Append(text(i) & ", ")
				End If
			Next
			Return sb.ToString()
		End Function

		<Extension()>
		Public Function RemoveLeadingCharacter(text As String, character As String) As String
			If String.IsNullOrEmpty(text) Then Return text
			If text.StartsWith(character) Then
				Return text.Remove(0, 1)
			Else
				Return text
			End If
		End Function

		<Extension()>
		Public Function RemoveTrailingCharacter(text As String, character As String) As String
			If String.IsNullOrEmpty(text) Then Return text
			If text.EndsWith(character) Then
				Return text.Remove(text.Length - 1, 1)
			Else
				Return text
			End If
		End Function

		<Extension()>
		Public Function ToTitleCase(text As String) As String
			'This function capatilizes the first letter of every word in the text string

			If text Is Nothing Then Return Nothing

			Dim sb As New StringBuilder()
			For Each word As String In text.Split(New Char() {" "c})
				If sb.Length > 0 Then sb.Append(" ")
				If word.Length > 0 Then sb.Append(word.First.ToString().ToUpperInvariant())

				If word.Length > 1 Then
					sb.Append(word.Substring(1))
				End If
			Next

			Return sb.ToString()
		End Function

		<Extension()>
		Public Function SeparateCamelCase(text As String) As String

			If text Is Nothing Then
				Return Nothing
			End If

			Dim result As String
			' Separate camel case.
			result = Regex.Replace(text, "((?<=[a-z])[A-Z]|[A-Z](?=[a-z]))", " $1").Trim()

			' Separate letters from numbers.
			result = Regex.Replace(result, "((?<=[a-z])[0-9]|[0-9](?=[a-z]))", " $1").Trim()

			Return result

		End Function

		<Extension()>
		Public Function FileEllipsis(text As String) As String
			Return text
		End Function

		<Extension()>
		Public Function RemoveIllegalFilenameCharacters(text As String) As String
			Return RemoveIllegalFilenameCharacters(text, String.Empty)
		End Function

		<Extension()>
		Public Function RemoveIllegalFilenameCharacters(text As String, replaceWith As String) As String
			If String.IsNullOrEmpty(text) Then Return text
			Dim invalidFileChars As Char() = Path.GetInvalidFileNameChars()
			For Each character In invalidFileChars
				text = text.Replace(character, replaceWith)
			Next
			Return text
		End Function

	End Module
End Namespace
