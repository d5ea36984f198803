Imports System.Globalization
Imports System.Threading
Imports System.Xml
Imports GARTERO.Extensions

Public Class XmlExtensionsTests

    Private Shared Function Load() As XmlDocument
        Dim doc As New XmlDocument()
        ' Item's attributes cover a decimal, an integer, an empty value and text that is not a
        ' number. Its inner text is 1.25. Of the two other elements, one holds only a space and
        ' one holds "y", so /root/other matches two nodes.
        doc.LoadXml("<root><item w=""2.5"" n=""3"" s="""" bad=""x"">1.25</item><other> </other><other>y</other></root>")
        Return doc
    End Function

    ''' <summary>
    ''' Runs the test under de-DE, whose decimal separator is a comma, so reading "2.5" as 2.5 shows
    ''' parsing does not follow the current culture. The Finally block restores the saved culture
    ''' even when an assertion fails, so later code on the thread is unaffected.
    ''' </summary>
    Private Shared Sub CommaDecimal(test As Action)
        Dim saved As CultureInfo = Thread.CurrentThread.CurrentCulture
        Try
            Thread.CurrentThread.CurrentCulture = New CultureInfo("de-DE")
            test()
        Finally
            Thread.CurrentThread.CurrentCulture = saved
        End Try
    End Sub

    <Fact>
    Public Sub GetDoubleFromAttribute_ReadsANodeFoundByXPath()
        CommaDecimal(Sub() Assert.Equal(2.5, Load().GetNodeFromXPath("/root/item").GetDoubleFromAttribute("w")))
    End Sub

    <Fact>
    Public Sub AttributeGetters_ParseOrThrow()
        Dim item As XmlNode = Load().GetNodeFromXPath("/root/item")
        ' "2.5" fails as an integer and "x" fails as a double. An empty attribute reads as "". A
        ' missing attribute gives "was not found" from all three getters.
        Assert.Equal(3, item.GetIntegerFromAttribute("n"))
        Assert.Equal("", item.GetStringFromAttribute("s"))
        Assert.Contains("did not return a integer", Assert.Throws(Of Exception)(Sub() item.GetIntegerFromAttribute("w")).Message)
        Assert.Contains("did not return a double", Assert.Throws(Of Exception)(Sub() item.GetDoubleFromAttribute("bad")).Message)
        Assert.Contains("was not found", Assert.Throws(Of Exception)(Sub() item.GetDoubleFromAttribute("none")).Message)
        Assert.Contains("was not found", Assert.Throws(Of Exception)(Sub() item.GetIntegerFromAttribute("none")).Message)
        Assert.Contains("was not found", Assert.Throws(Of Exception)(Sub() item.GetStringFromAttribute("none")).Message)
    End Sub

    <Fact>
    Public Sub AppendChildNodeAndSetAttribute_AddOrOverwrite()
        Dim doc As New XmlDocument()
        doc.LoadXml("<root/>")
        ' Setting "a" a second time overwrites its value rather than adding a second attribute,
        ' and the attributes serialise in the order they were added.
        Dim child As XmlNode = doc.DocumentElement.AppendChildNode("child")
        child.SetAttribute("a", "1")
        child.SetAttribute("a", "2")
        child.SetAttribute("b", "3")
        Assert.Equal("<root><child a=""2"" b=""3"" /></root>", doc.OuterXml)
    End Sub

    <Fact>
    Public Sub GetNodeFromXPath_NeedsExactlyOneMatch()
        Dim doc As XmlDocument = Load()
        ' The single-node getter throws when there is no match or more than one. The list getter
        ' returns 0 or 2 instead of throwing.
        Assert.Contains("Cannot find node", Assert.Throws(Of Exception)(Sub() doc.GetNodeFromXPath("/root/none")).Message)
        Assert.Contains("Multiple results", Assert.Throws(Of Exception)(Sub() doc.GetNodeFromXPath("/root/other")).Message)
        Assert.Equal(0, doc.GetNodesFromXPath("/root/none").Count)
        Assert.Equal(2, doc.GetNodesFromXPath("/root/other").Count)
    End Sub

    <Fact>
    Public Sub GetDoubleFromXPath_ParsesTheInnerTextOrThrows()
        Dim doc As XmlDocument = Load()
        ' Parsing 1.25 also succeeds under de-DE. Inner text of a single space counts as no inner
        ' text, and "y" fails as a double.
        CommaDecimal(Sub() Assert.Equal(1.25, doc.GetDoubleFromXPath("/root/item")))
        Assert.Contains("No inner text", Assert.Throws(Of Exception)(Sub() doc.GetDoubleFromXPath("/root/other[1]")).Message)
        Assert.Contains("did not return a double", Assert.Throws(Of Exception)(Sub() doc.GetDoubleFromXPath("/root/other[2]")).Message)
    End Sub

End Class
