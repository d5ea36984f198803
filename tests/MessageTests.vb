Imports GARTERO.Messaging

Public Class MessageTests

    ''' <summary>
    ''' An empty subclass is enough here because OrderSaved declares nothing, so every member under
    ''' test comes from MessageExt.
    ''' </summary>
    Private Class OrderSaved
        Inherits MessageExt
    End Class

    <Fact>
    Public Sub SetError_ThenClearError_RecordsAndClearsTheError()
        Dim message As New OrderSaved()
        Dim ex As New InvalidOperationException()
        message.SetError("Saving failed", ex)
        Assert.True(message.HasError)
        Assert.Equal("Saving failed", message.ErrorMessage)
        Assert.Same(ex, message.Exception)
        ' After ClearError the flag is expected to be False and the message to be Nothing.
        message.ClearError()
        Assert.False(message.HasError)
        Assert.Null(message.ErrorMessage)
    End Sub

    <Theory>
    <InlineData(" ", False, False)>
    <InlineData(Nothing, True, True)>
    <InlineData("Text only", False, True)>
    Public Sub SetError_IgnoresACallWithNeitherTextNorException(text As String, withException As Boolean, expected As Boolean)
        Dim message As New OrderSaved()
        ' Blank text with no exception leaves no error, an exception with Nothing text sets one,
        ' and text alone sets one, so either part is enough.
        message.SetError(text, If(withException, New Exception(), Nothing))
        Assert.Equal(expected, message.HasError)
    End Sub

End Class
