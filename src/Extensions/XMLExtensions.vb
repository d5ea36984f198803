' Helpers over System.Xml for building nodes and for reading attributes or XPath results as typed
' values. The readers throw a general Exception that names the attribute or query when a value is
' missing, ambiguous or unparsable. They do not return defaults. GetDoubleFromXPath relies on
' GetNodeFromXPath for its rule that exactly one node must match.
Imports System.Xml

Namespace Extensions
	Public Module XMLExtensions

		<System.Runtime.CompilerServices.Extension()>
		Public Function AppendChildNode(node As XmlNode, childNodeName As String) As XmlNode
			' The element is created through the node's OwnerDocument, so node must be a node
			' inside a document, not the XmlDocument itself, whose OwnerDocument is Nothing.
			Dim childNode As XmlNode = node.OwnerDocument.CreateElement(childNodeName)
			node.AppendChild(childNode)
			Return childNode
		End Function

		<System.Runtime.CompilerServices.Extension()>
		Public Sub SetAttribute(node As XmlNode, attributeName As String, attributeValue As String)
			' Updates an existing attribute in place or creates it, so the node never ends up with
			' two attributes of the same name.
			Dim attr As XmlAttribute = node.Attributes(attributeName)
			If attr Is Nothing Then
				attr = node.OwnerDocument.CreateAttribute(attributeName)
				node.Attributes.SetNamedItem(attr)
			End If
			attr.Value = attributeValue

		End Sub

		<System.Runtime.CompilerServices.Extension()>
		Public Function GetDoubleFromAttribute(node As XmlNode, attributeName As String) As Double
			Dim attr As XmlAttribute = node.Attributes(attributeName)
			If attr Is Nothing Then
				Throw New Exception("Attribute: " & attributeName & " was not found")
			End If
			Dim value As Double
			' XML numbers use a dot decimal separator whatever the current culture.
			If Double.TryParse(attr.InnerText, Globalization.NumberStyles.Float Or Globalization.NumberStyles.AllowThousands, Globalization.CultureInfo.InvariantCulture, value) = False Then
				Throw New Exception("The inner text for attribute: " & attributeName & " did not return a double")
			End If
			Return value
		End Function

		<System.Runtime.CompilerServices.Extension()>
		Public Function GetIntegerFromAttribute(node As XmlNode, attributeName As String) As Integer
			Dim attr As XmlAttribute = node.Attributes(attributeName)
			If attr Is Nothing Then
				Throw New Exception("Attribute: " & attributeName & " was not found")
			End If
			Dim value As Integer
			' Unlike the double readers, this uses the current culture and default integer style,
			' so "1,234" fails.
			If Integer.TryParse(attr.InnerText, value) = False Then
				Throw New Exception("The inner text for attribute: " & attributeName & " did not return a integer")
			End If
			Return value
		End Function

		<System.Runtime.CompilerServices.Extension()>
		Public Function GetStringFromAttribute(node As XmlNode, attributeName As String) As String
			Dim attr As XmlAttribute = node.Attributes(attributeName)
			If attr Is Nothing Then
				Throw New Exception("Attribute: " & attributeName & " was not found")
			End If
			Return attr.InnerText
		End Function


		<System.Runtime.CompilerServices.Extension()>
		Public Function GetNodeFromXPath(doc As XmlDocument, xPathQuery As String) As XmlNode
			' Exactly one match is required: zero and several matches throw different messages.
			Dim list As XmlNodeList = doc.SelectNodes(xPathQuery)
			If list.Count = 0 Then
				Throw New Exception("Cannot find node for xpath: " & xPathQuery)
			ElseIf list.Count > 1 Then
				Throw New Exception("Multiple results were returned from xpath: " & xPathQuery)
			Else
				Return list(0)
			End If

		End Function

		<System.Runtime.CompilerServices.Extension()>
		Public Function GetNodesFromXPath(doc As XmlDocument, xPathQuery As String) As XmlNodeList
			Return doc.SelectNodes(xPathQuery)
		End Function

		<System.Runtime.CompilerServices.Extension()>
		Public Function GetDoubleFromXPath(doc As XmlDocument, xPathQuery As String) As Double
			Dim node As XmlNode = GetNodeFromXPath(doc, xPathQuery)
			' Empty or whitespace-only text is rejected with its own message before parsing is
			' attempted.
			If String.IsNullOrWhiteSpace(node.InnerText) Then
				Throw New Exception("No inner text was found for xpath: " & xPathQuery)
			End If
			Dim value As Double
			If Double.TryParse(node.InnerText, Globalization.NumberStyles.Float Or Globalization.NumberStyles.AllowThousands, Globalization.CultureInfo.InvariantCulture, value) = False Then
				Throw New Exception("The inner text for: " & xPathQuery & " did not return a double")
			End If
			Return value
		End Function

	End Module

End Namespace
