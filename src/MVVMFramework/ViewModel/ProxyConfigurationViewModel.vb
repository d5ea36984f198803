' Backs a network-settings dialog that edits, tests and returns a proxy configuration. Initialize
' copies a ProxyConfiguration, or the Windows-proxy default, into bindable properties and turns on
' one of three mutually exclusive mode flags. The flag setters and UseAuthentication keep
' ProxyType in step, and ProxyType's setter raises the change notifications for the flags.
' TestCommand checks the fields needed by the manual modes, then posts through RequestFactory with
' the current settings and reports the result in a message box. OKCommand sets Success and closes
' the window, and ToProxyConfiguration copies the edited values out into a new object.
Imports System.ComponentModel.DataAnnotations
Imports System.Net
Imports System.Windows
Imports GARTERO.WWW
Imports Microsoft.Practices.Prism.Commands

Namespace MVVMFramework.ViewModel
Public Class ProxyConfigurationViewModel
    Inherits BaseViewModel

    Public Sub New()

    End Sub

    ''' <summary>
    ''' Assigns ProxyType first and then derives the flags from it. For
    ''' UseManualProxyWithAuthentication the order matters: setting IsManualProxy while
    ''' UseAuthentication is still False briefly sets ProxyType to UseManualProxy, and setting
    ''' UseAuthentication to True on the next line restores UseManualProxyWithAuthentication.
    ''' </summary>
    Public Overrides Sub Initialize(obj As Object, parameter As Object)
        MyBase.Initialize(obj, parameter)
        Me.DisplayName = "Network Settings"
        If obj Is Nothing Then
            Me.ProxyType = WWW.ProxyType.UseWindowsProxy
        Else
            ' The implicit conversion throws InvalidCastException if obj is anything other than a
            ' ProxyConfiguration.
            Dim pc As ProxyConfiguration = obj
            Me.ProxyType = pc.ProxyType
            Me.ProxyAddress = pc.Address
            Me.ProxyDomain = pc.Domain
            Me.ProxyPassword = pc.Password
            Me.ProxyPort = pc.Port
            Me.ProxyUsername = pc.Username
        End If
        If ProxyType = WWW.ProxyType.UseNoProxy Then
            Me.IsNoProxy = True
        ElseIf ProxyType = WWW.ProxyType.UseWindowsProxy Then
            Me.IsDefaultProxy = True
        ElseIf ProxyType = WWW.ProxyType.UseManualProxy Then
            Me.IsManualProxy = True
            Me.UseAuthentication = False
        ElseIf ProxyType = WWW.ProxyType.UseManualProxyWithAuthentication Then
            Me.IsManualProxy = True
            Me.UseAuthentication = True
        End If
    End Sub

    ''' <summary>
    ''' Copies every field as it stands with no validation, so this can return an empty address or a
    ''' zero port in any mode.
    ''' </summary>
    Public Function ToProxyConfiguration() As ProxyConfiguration
        Dim config As New ProxyConfiguration
        config.Address = Me.ProxyAddress
        config.Domain = Me.ProxyDomain
        config.Password = Me.ProxyPassword
        config.Port = Me.ProxyPort
        config.ProxyType = Me.ProxyType
        config.Username = Me.ProxyUsername
        Return config
    End Function

    ''' <summary>
    ''' Created without a CanExecute handler, so the command is always enabled.
    ''' </summary>
    Public Property TestCommand As New DelegateCommand(AddressOf TestCommand_Executed)

    ''' <summary>
    ''' Field checks run only for the two manual modes. Domain is never checked, and a port of 0,
    ''' the field's default, counts as missing.
    ''' </summary>
    Private Sub TestCommand_Executed()
        If ProxyType = WWW.ProxyType.UseManualProxy Then
            If String.IsNullOrWhiteSpace(Me.ProxyAddress) Then
                MessageBox.Show("Please enter an address.", "Network Settings", MessageBoxButton.OK, MessageBoxImage.Exclamation)
                Exit Sub
            End If
            If Me.ProxyPort < 1 Then
                MessageBox.Show("Please enter a port.", "Network Settings", MessageBoxButton.OK, MessageBoxImage.Exclamation)
                Exit Sub
            End If
        ElseIf ProxyType = WWW.ProxyType.UseManualProxyWithAuthentication Then
            If String.IsNullOrWhiteSpace(Me.ProxyAddress) Then
                MessageBox.Show("Please enter an address.", "Network Settings", MessageBoxButton.OK, MessageBoxImage.Exclamation)
                Exit Sub
            End If
            If Me.ProxyPort < 1 Then
                MessageBox.Show("Please enter a port.", "Network Settings", MessageBoxButton.OK, MessageBoxImage.Exclamation)
                Exit Sub
            End If
            If String.IsNullOrWhiteSpace(Me.ProxyUsername) Then
                MessageBox.Show("Please enter a username.", "Network Settings", MessageBoxButton.OK, MessageBoxImage.Exclamation)
                Exit Sub
            End If
            If String.IsNullOrWhiteSpace(Me.ProxyPassword) Then
                MessageBox.Show("Please enter a password.", "Network Settings", MessageBoxButton.OK, MessageBoxImage.Exclamation)
                Exit Sub
            End If
        End If
        UIServices.SetBusyState()
        ' The request is built from ToProxyConfiguration, so the settings being tested are the
        ' unsaved values currently in the form.
        Dim request As HttpWebRequest = RequestFactory.BuildRequest(Me.ToProxyConfiguration(), CoreApplicationServices.GetUrl("api/testwebconnection"), "POST")
        request.AllowAutoRedirect = True
        request.KeepAlive = False
        ' The POST has no body, so the content length is set to 0 explicitly.
        request.ContentLength = 0
        Try
            Dim response As HttpWebResponse = request.GetResponse()
            ' HttpWebRequest throws WebException for error statuses such as 404 or 500, so this
            ' Else only sees non-exception statuses other than 200.
            If response.StatusCode = HttpStatusCode.OK Then
                CoreApplicationServices.MessageBoxDelegate.Invoke("Network settings are working.", Me.DisplayName, IntPtr.Zero, Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Asterisk)
            Else
                CoreApplicationServices.MessageBoxDelegate.Invoke(String.Format("Network settings do not appear to be working. ServerStatusCode={0}:{1}", response.StatusCode, response.StatusDescription), Me.DisplayName, IntPtr.Zero, Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Error)
            End If
            response.Close()
        Catch ex As WebException
            ' A WebException carries a Response when the server replied with an error status. Its
            ' body, its numeric status code and the full exception text are all put into the
            ' message.
            If ex.Response IsNot Nothing Then
                Using responseStream As System.IO.Stream = ex.Response.GetResponseStream()
                    Using responseStreamReader As New System.IO.StreamReader(responseStream)
                        Dim sCode = "HttpStatusCode: " & CInt(CType(ex.Response, HttpWebResponse).StatusCode)
                        Dim responseBody As String = responseStreamReader.ReadToEnd()
                        Dim httpStatusCode As System.Net.HttpStatusCode = CType(ex.Response, HttpWebResponse).StatusCode
                        CoreApplicationServices.MessageBoxDelegate.Invoke(String.Format("Network settings do not appear to be working. {0} ErrorMessage: {1} httpStatusCode: {2}{3}{4}", sCode, responseBody, httpStatusCode, Environment.NewLine, ex), Me.DisplayName, IntPtr.Zero, Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Error)
                    End Using
                End Using
            Else
                ' Reached when no HTTP response arrived at all, such as when the connection could
                ' not be made.
                CoreApplicationServices.MessageBoxDelegate.Invoke(String.Format("Network settings do not appear to be working.{0}{1}", Environment.NewLine, ex), Me.DisplayName, IntPtr.Zero, Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Error)
            End If
        Catch ex As Exception
            CoreApplicationServices.MessageBoxDelegate.Invoke(String.Format("Network settings do not appear to be working.{0}{1}", Environment.NewLine, ex), Me.DisplayName, IntPtr.Zero, Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Error)
        End Try

    End Sub

    ''' <summary>
    ''' Has no backing field. It changes only through the notification list raised by the ProxyType
    ''' setter.
    ''' </summary>
    Public ReadOnly Property EnableProxyAuthentication() As Boolean
        Get
            Return IsManualProxy
        End Get
    End Property

    Private _isDefaultProxy As Boolean

    ''' <summary>
    ''' Writes the other flags' backing fields directly, so their setters and ProxyType logic do not
    ''' run. Setting this flag to True clears the other two and sets ProxyType to UseWindowsProxy.
    ''' Setting it to False sets both other fields to True and leaves ProxyType unchanged. An
    ''' unchanged value does nothing.
    ''' </summary>
    Public Property IsDefaultProxy As Boolean
        Get
            Return _isDefaultProxy
        End Get
        Set(value As Boolean)
            If _isDefaultProxy <> value Then
                _isManualProxy = Not value
                _isNoProxy = Not value
                _isDefaultProxy = value
                If value = True Then Me.ProxyType = WWW.ProxyType.UseWindowsProxy
            End If
        End Set
    End Property

    Private _isManualProxy As Boolean
    ''' <summary>
    ''' Uses the same direct-field pattern as IsDefaultProxy. When the flag turns True, the manual
    ''' ProxyType is chosen from the current UseAuthentication value.
    ''' </summary>
    Public Property IsManualProxy As Boolean
        Get
            Return _isManualProxy
        End Get
        Set(value As Boolean)
            If _isManualProxy <> value Then
                _isDefaultProxy = Not value
                _isNoProxy = Not value
                _isManualProxy = value
                If value = True Then
                    If UseAuthentication = True Then
                        Me.ProxyType = WWW.ProxyType.UseManualProxyWithAuthentication
                    Else
                        Me.ProxyType = WWW.ProxyType.UseManualProxy
                    End If
                End If
            End If
        End Set
    End Property

    Private _isNoProxy As Boolean
    ''' <summary>
    ''' Uses the same direct-field pattern. Turning this flag on selects UseNoProxy, and that
    ''' ProxyType assignment is what notifies the bound flags.
    ''' </summary>
    Public Property IsNoProxy As Boolean
        Get
            Return _isNoProxy
        End Get
        Set(value As Boolean)
            If _isNoProxy <> value Then
                _isManualProxy = Not value
                _isDefaultProxy = Not value
                _isNoProxy = value
                If value = True Then Me.ProxyType = WWW.ProxyType.UseNoProxy
            End If
        End Set
    End Property

    Private _proxyAddress As String
    Public Property ProxyAddress As String
        Get
            Return _proxyAddress
        End Get
        Set(value As String)
            _proxyAddress = value
            ' OKCommand_CanExecute always returns True, so this re-query leaves the command
            ' enabled.
            Me.OKCommand.RaiseCanExecuteChanged()
            RaisePropertyChanged("ProxyAddress")
        End Set
    End Property

    Private _proxyDomain As String
    Public Property ProxyDomain As String
        Get
            Return _proxyDomain
        End Get
        Set(value As String)
            _proxyDomain = value
            Me.OKCommand.RaiseCanExecuteChanged()
            RaisePropertyChanged("ProxyDomain")
        End Set
    End Property

    Private _proxyPassword As String
    Public Property ProxyPassword As String
        Get
            Return _proxyPassword
        End Get
        Set(value As String)
            _proxyPassword = value
            Me.OKCommand.RaiseCanExecuteChanged()
            RaisePropertyChanged("ProxyPassword")
        End Set
    End Property

    Private _proxyPort As Integer
    Public Property ProxyPort As Integer
        Get
            Return _proxyPort
        End Get
        Set(value As Integer)
            ' Unlike the string properties, this setter does not re-query OKCommand.
            _proxyPort = value
            RaisePropertyChanged("ProxyPort")
        End Set
    End Property

    Private _proxyType As ProxyType
    Public Property ProxyType As ProxyType
        Get
            Return _proxyType
        End Get
        Set(value As ProxyType)
            _proxyType = value
            ' The flag setters raise no notifications of their own, so every mode-dependent
            ' property is announced here. Any change of mode must pass through this setter for the
            ' view to update.
            Me.RaisePropertyChanged({"ProxyType", "IsDefaultProxy", "IsManualProxy", "IsNoProxy", "EnableProxyAuthentication", "UseAuthentication"})
        End Set
    End Property

    Private _proxyUsername As String
    Public Property ProxyUsername As String
        Get
            Return _proxyUsername
        End Get
        Set(value As String)
            _proxyUsername = value
            Me.OKCommand.RaiseCanExecuteChanged()
            RaisePropertyChanged("ProxyUsername")
        End Set
    End Property

    Private _showProxySettings As Boolean
    Public Property ShowProxySettings As Boolean
        Get
            Return _showProxySettings
        End Get
        Set(value As Boolean)
            ' The value is stored and announced but is not read anywhere in this class.
            _showProxySettings = value
            RaisePropertyChanged("ShowProxySettings")
        End Set
    End Property

    Private _useAuthentication As Boolean
    ''' <summary>
    ''' When no manual mode is active, the value is only stored. It still counts later, because
    ''' IsManualProxy reads it to choose between the two manual types.
    ''' </summary>
    Public Property UseAuthentication As Boolean
        Get
            Return _useAuthentication
        End Get
        Set(value As Boolean)
            ' Setting the same value again returns early, so ProxyType is not reassigned.
            If _useAuthentication <> value Then
                _useAuthentication = value
                If IsManualProxy Then
                    If value = True Then
                        Me.ProxyType = WWW.ProxyType.UseManualProxyWithAuthentication
                    Else
                        Me.ProxyType = WWW.ProxyType.UseManualProxy
                    End If
                End If
                ' Also raised through ProxyType's list when the mode changes, so bindings may see
                ' this name twice.
                RaisePropertyChanged("UseAuthentication")
            End If
        End Set
    End Property

    ''' <summary>
    ''' The command parameter must be the dialog's Window. A Nothing parameter fails when Close is
    ''' called.
    ''' </summary>
    Public Property OKCommand As New DelegateCommand(Of Window)(AddressOf OKCommand_Executed, AddressOf OKCommand_CanExecute)

    Private Function OKCommand_CanExecute(window As Window) As Boolean
        Return True
    End Function

    ''' <summary>
    ''' Defaults to False and is set to True only by OKCommand, so a window closed any other way
    ''' leaves it False.
    ''' </summary>
    Public Property Success As Boolean

    Private Sub OKCommand_Executed(window As Window)
        Me.Success = True
        window.Close()
    End Sub
End Class
End Namespace
