Imports System.Windows

Namespace Extensions
Public Module MessageBoxExtensions
    ''' <summary>
    ''' Picks the nearest WPF button set for a WinForms one. WPF offers only OK, OK/Cancel, Yes/No
    ''' and Yes/No/Cancel, so sets without a counterpart collapse onto one of these.
    ''' </summary>
    <Runtime.CompilerServices.Extension>
    Public Function ConvertToWPF(ByRef dataContext As Forms.MessageBoxButtons) As System.Windows.MessageBoxButton
        Select Case dataContext
            ' Abort/Retry/Ignore becomes a single OK button, so the three choices can no longer be
            ' told apart in the result.
            Case Forms.MessageBoxButtons.AbortRetryIgnore
                Return MessageBoxButton.OK
            Case Forms.MessageBoxButtons.OK
                Return MessageBoxButton.OK
            Case Forms.MessageBoxButtons.OKCancel
                Return MessageBoxButton.OKCancel
            ' Retry/Cancel maps to OK/Cancel, so a Retry click comes back as OK.
            Case Forms.MessageBoxButtons.RetryCancel
                Return MessageBoxButton.OKCancel
            Case Forms.MessageBoxButtons.YesNo
                Return MessageBoxButton.YesNo
            Case Forms.MessageBoxButtons.YesNoCancel
                Return MessageBoxButton.YesNoCancel
            ' Any other value falls back to a lone OK button.
            Case Else
                Return MessageBoxButton.OK
        End Select
    End Function

    ''' <summary>
    ''' WinForms Error and Stop share Hand's value, Warning shares Exclamation's and Asterisk shares
    ''' Information's, so these cases match those members too.
    ''' </summary>
    <Runtime.CompilerServices.Extension>
    Public Function ConvertToWPF(ByRef dataContext As Forms.MessageBoxIcon) As System.Windows.MessageBoxImage
        Select Case dataContext
            Case Forms.MessageBoxIcon.Information
                Return MessageBoxImage.Information
            Case Forms.MessageBoxIcon.Hand
                Return MessageBoxImage.Hand
            Case Forms.MessageBoxIcon.Exclamation
                Return MessageBoxImage.Exclamation
            Case Forms.MessageBoxIcon.None
                Return MessageBoxImage.None
            Case Forms.MessageBoxIcon.Question
                Return MessageBoxImage.Question
            ' Only numeric values outside the named members reach here, and they show no icon.
            Case Else
                Return MessageBoxImage.None
        End Select
    End Function

    ''' <summary>
    ''' Turns a WPF result into the WinForms DialogResult with the same meaning; each named result
    ''' has a direct counterpart.
    ''' </summary>
    <Runtime.CompilerServices.Extension>
    Public Function ConvertToForms(ByRef dataContext As System.Windows.MessageBoxResult) As Forms.DialogResult
        Select Case dataContext
            Case MessageBoxResult.Cancel
                Return Forms.DialogResult.Cancel
            Case MessageBoxResult.No
                Return Forms.DialogResult.No
            Case MessageBoxResult.None
                Return Forms.DialogResult.None
            Case MessageBoxResult.OK
                Return Forms.DialogResult.OK
            Case MessageBoxResult.Yes
                Return Forms.DialogResult.Yes
            ' Undefined numeric results are reported as None.
            Case Else
                Return Forms.DialogResult.None
        End Select
    End Function

End Module

End Namespace
