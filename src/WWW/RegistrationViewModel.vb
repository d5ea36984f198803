Imports System.ComponentModel.DataAnnotations
Imports Microsoft.Practices.Prism.Commands
Imports Microsoft.Practices.Prism.ViewModel
Imports System.Text
Imports System.Windows.Forms
Imports System.Windows.Input
Imports System.Xml

Namespace WWW

Public Class RegistrationViewModel
    Inherits NotificationObject

    ''' <summary>
    ''' Sent as the "source" value for full registrations and appended to the demo source text in
    ''' WebRegister.
    ''' </summary>
    Private ReadOnly _cdSource As String = "GARTERO General"
    ''' <summary>
    ''' Also feeds the demo source label posted by WebRegister, so changing it changes both the
    ''' saved demo expiry and the label the server receives.
    ''' </summary>
    Private ReadOnly _demoDays As Integer = 14 '// Number of days per demo registration.
    ''' <summary>
    ''' Assigned only in Initialize. Every path that reads user info, server time or the web
    ''' connection goes through it, so Initialize must run before any command executes.
    ''' </summary>
    Private _accessController As AccessController
    Private _address1 As String
    Private _address2 As String
    Private _address3 As String
    Private _agreeToEULA As Boolean
    Private _cancelled As Boolean
    Private _company As String
    Private _confirmPassword As String
    ''' <summary>
    ''' Backing value for the wizard page. Only the CurrentStep setter should change it, because
    ''' that setter raises the page-visibility and command-state notifications.
    ''' </summary>
    Private _currentStep As WizardStep
    Private _email As String
    Private _eula As String
    Private _introText As String
    Private _isExpiredFullVersion As Boolean
    Private _isLastStep As Boolean
    Private _isRegisteringFullVersion As Boolean
    Private _licenceCode As String
    Private _mobile As String
    Private _name As String
    Private _password As String
    Private _postcode As String
    Private _registrationStatus As RegistrationStatus
    Private _regOptions As List(Of RegistrationScreenOption)
    Private _selectedRegOption As RegistrationScreenOption
    Private _showNavigationButtons As Boolean
    Private _tel As String
    Private _userID As Integer
    Private _vatNumber As String
    ''' <summary>
    ''' The dialog being driven. Each path that ends the dialog sets Cancelled first and then calls
    ''' CloseMe, so Cancelled already holds the outcome when the view closes.
    ''' </summary>
    Private _view As IView
    ''' <summary>
    ''' Owner window handle passed to every message box and to the web connection test.
    ''' </summary>
    Private _viewHwnd As IntPtr
    Public Property EnterLicenceCodeCommand As DelegateCommand(Of Boolean?)
    Public Property EULAText As String
    Public Property NextStepCommand As DelegateCommand
    Public Property PreviousStepCommand As DelegateCommand
    Public Property ProgramTitle As String
    Public Property SecretsText As String
    Public Property ShowProxyConfigurationCommand As DelegateCommand
    Public Property StartCommand As DelegateCommand(Of RegistrationScreenOption)
    Public Property UserDetailsText As String
    Public Property Version As String

    Public Property Address1 As String
        Get
            Return _address1
        End Get
        Set(ByVal value As String)
            _address1 = value
            Me.RaisePropertyChanged("Address1")
        End Set
    End Property

    Public Property Address2 As String
        Get
            Return _address2
        End Get
        Set(ByVal value As String)
            _address2 = value
            Me.RaisePropertyChanged("Address2")
        End Set
    End Property

    Public Property Address3 As String
        Get
            Return _address3
        End Get
        Set(ByVal value As String)
            _address3 = value
            Me.RaisePropertyChanged("Address3")
        End Set
    End Property

    Public Property AgreeToEULA As Boolean
        Get
            Return _agreeToEULA
        End Get
        Set(ByVal value As Boolean)
            _agreeToEULA = value
            Me.RaisePropertyChanged("AgreeToEULA")
            ' Next is enabled only while this flag is True, so the command must re-query its state
            ' whenever the flag flips. This relies on NextStepCommand, which the constructor
            ' creates before any setter runs.
            Me.NextStepCommand.RaiseCanExecuteChanged()
        End Set
    End Property

    Public Property Cancelled As Boolean
        Get
            Return _cancelled
        End Get
        Set(ByVal value As Boolean)
            _cancelled = value
            Me.RaisePropertyChanged("Cancelled")
        End Set
    End Property

    ''' <summary>
    ''' Strips the dashes so the code is saved and posted in one form; for example "ABCDE-FGHIJ"
    ''' becomes "ABCDEFGHIJ". A Nothing code stays Nothing through the null-conditional call.
    ''' </summary>
    Public ReadOnly Property CleanedLicenceCode As String
        Get
            Return LicenceCode?.Replace("-", "")
        End Get
    End Property

    Public Property Company As String
        Get
            Return _company
        End Get
        Set(ByVal value As String)
            _company = value
            Me.RaisePropertyChanged("Company")
        End Set
    End Property

    Public Property ConfirmPassword As String
        Get
            Return _confirmPassword
        End Get
        Set(ByVal value As String)
            _confirmPassword = value
            Me.RaisePropertyChanged("ConfirmPassword")
        End Set
    End Property

    ''' <summary>
    ''' Setting the step drives the page switch. The Show*Step flags are computed from it, so their
    ''' names are raised here, and both step commands re-evaluate because
    ''' PreviousStepCommand_CanExecute reads this value.
    ''' </summary>
    Public Property CurrentStep As WizardStep
        Get
            Return _currentStep
        End Get
        Set(ByVal value As WizardStep)
            _currentStep = value
            Me.RaisePropertyChanged("CurrentStep")
            Me.RaisePropertyChanged({"ShowWelcomeStep", "ShowUserDetailsStep", "ShowEULAStep", "ShowSecretsStep", "ShowNavigationButtons"})
            ' An empty property name tells WPF bindings that every property changed. This also
            ' refreshes properties that raise no notification of their own, such as EULA,
            ' ProgramTitleAndVersion and the screen texts.
            Me.RaisePropertyChanged(String.Empty)
            '// For the benefit of the XAML...
            Me.NextStepCommand.RaiseCanExecuteChanged()
            Me.PreviousStepCommand.RaiseCanExecuteChanged()
        End Set
    End Property

    ''' <summary>
    ''' The attribute only annotates the property. The format check the wizard actually applies is
    ''' ValidateEmailAddress, run from ValidateStep.
    ''' </summary>
    <DataType(DataType.EmailAddress)>
    Public Property Email As String
        Get
            Return _email
        End Get
        Set(ByVal value As String)
            _email = value
            Me.RaisePropertyChanged("Email")
        End Set
    End Property

    ''' <summary>
    ''' The setter raises no change event, so a bound view sees a new EULA only after an
    ''' all-properties notification, such as the one raised when CurrentStep changes.
    ''' </summary>
    Public Property EULA As String
        Get
            Return _eula
        End Get
        Set(ByVal value As String)
            _eula = value
        End Set
    End Property

    Public Property IntroText As String
        Get
            Return _introText
        End Get
        Set(ByVal value As String)
            _introText = value
            Me.RaisePropertyChanged("IntroText")
        End Set
    End Property

    Public Property IsExpiredFullVersion As Boolean
        Get
            Return _isExpiredFullVersion
        End Get
        Set(ByVal value As Boolean)
            _isExpiredFullVersion = value
            Me.RaisePropertyChanged("IsExpiredFullVersion")
        End Set
    End Property

    ''' <summary>
    ''' Set True by NextStepCommand_Executed on entering or acting on the EULA page. Every other
    ''' Next or Previous resets it to False.
    ''' </summary>
    Public Property IsLastStep As Boolean
        Get
            Return _isLastStep
        End Get
        Set(ByVal value As Boolean)
            _isLastStep = value
            Me.RaisePropertyChanged("IsLastStep")
        End Set
    End Property

    ''' <summary>
    ''' Chosen by StartCommand_Executed from the selected option. It decides whether the wizard
    ''' visits the licence-code page, what ValidateStep demands, and which licence code, password,
    ''' source and expiry are posted and saved.
    ''' </summary>
    Public Property IsRegisteringFullVersion As Boolean
        Get
            Return _isRegisteringFullVersion
        End Get
        Set(ByVal value As Boolean)
            _isRegisteringFullVersion = value
            Me.RaisePropertyChanged("IsRegisteringFullVersion")
        End Set
    End Property

    Public Property LicenceCode As String
        Get
            Return _licenceCode
        End Get
        Set(ByVal value As String)
            _licenceCode = value
            Me.RaisePropertyChanged("LicenceCode")
        End Set
    End Property

    Public Property Mobile As String
        Get
            Return _mobile
        End Get
        Set(ByVal value As String)
            _mobile = value
            Me.RaisePropertyChanged("Mobile")
        End Set
    End Property

    Public Property Name As String
        Get
            Return _name
        End Get
        Set(ByVal value As String)
            _name = value
            Me.RaisePropertyChanged("Name")
        End Set
    End Property

    Public Property Password As String
        Get
            Return _password
        End Get
        Set(ByVal value As String)
            _password = value
            Me.RaisePropertyChanged("Password")
        End Set
    End Property

    Public Property Postcode As String
        Get
            Return _postcode
        End Get
        Set(ByVal value As String)
            _postcode = value
            Me.RaisePropertyChanged("Postcode")
        End Set
    End Property

    ''' <summary>
    ''' ProgramTitle and Version raise no change events, so this value refreshes in a binding only
    ''' through the all-properties notification from the CurrentStep setter.
    ''' </summary>
    Public ReadOnly Property ProgramTitleAndVersion As String
        Get
            Return $"{Me.ProgramTitle}  Version: {Me.Version}"
        End Get
    End Property

    Public Property RegistrationStatus As RegistrationStatus
        Get
            Return _registrationStatus
        End Get
        Set(ByVal value As RegistrationStatus)
            _registrationStatus = value
            Me.RaisePropertyChanged("RegistrationStatus")
        End Set
    End Property

    Public ReadOnly Property RegOptions As List(Of RegistrationScreenOption)
        Get
            Return _regOptions
        End Get
    End Property

    Public Property SelectedRegOption As RegistrationScreenOption
        Get
            Return _selectedRegOption
        End Get
        Set(ByVal value As RegistrationScreenOption)
            _selectedRegOption = value
            Me.RaisePropertyChanged("SelectedRegOption")
        End Set
    End Property

    ''' <summary>
    ''' Each Show*Step flag is just a comparison with CurrentStep. The CurrentStep setter raises
    ''' their names, so they need no backing fields.
    ''' </summary>
    Public ReadOnly Property ShowEULAStep As Boolean
        Get
            Return Me.CurrentStep = WizardStep.EULAStep
        End Get
    End Property

    Public Property ShowNavigationButtons As Boolean
        Get
            Return _showNavigationButtons
        End Get
        Set(ByVal value As Boolean)
            _showNavigationButtons = value
            Me.RaisePropertyChanged("ShowNavigationButtons")
        End Set
    End Property

    Public ReadOnly Property ShowSecretsStep As Boolean
        Get
            Return Me.CurrentStep = WizardStep.SecretsStep
        End Get
    End Property

    Public ReadOnly Property ShowUserDetailsStep As Boolean
        Get
            Return Me.CurrentStep = WizardStep.UserDetailsStep
        End Get
    End Property

    Public ReadOnly Property ShowWelcomeStep As Boolean
        Get
            Return Me.CurrentStep = WizardStep.WelcomeStep
        End Get
    End Property

    Public Property Tel As String
        Get
            Return _tel
        End Get
        Set(ByVal value As String)
            _tel = value
            Me.RaisePropertyChanged("Tel")
        End Set
    End Property

    Public Property UserID As Integer
        Get
            Return _userID
        End Get
        Set(ByVal value As Integer)
            _userID = value
            Me.RaisePropertyChanged("UserID")
        End Set
    End Property

    Public Property VatNumber As String
        Get
            Return _vatNumber
        End Get
        Set(ByVal value As String)
            _vatNumber = value
            Me.RaisePropertyChanged("VatNumber")
        End Set
    End Property

    Public Property ViewHwnd As IntPtr
        Get
            Return _viewHwnd
        End Get
        Set(ByVal value As IntPtr)
            _viewHwnd = value
        End Set
    End Property

    ''' <summary>
    ''' Commands are created first because the AgreeToEULA and CurrentStep setters call
    ''' RaiseCanExecuteChanged on them. Initialize then loads the data.
    ''' </summary>
    Public Sub New()
        '// Set up commands.
        Me.EnterLicenceCodeCommand = New DelegateCommand(Of Boolean?)(AddressOf Me.EnterLicenceCodeCommand_Executed)
        Me.NextStepCommand = New DelegateCommand(AddressOf Me.NextStepCommand_Executed, AddressOf Me.NextStepCommand_CanExecute)
        Me.PreviousStepCommand = New DelegateCommand(AddressOf Me.PreviousStepCommand_Executed, AddressOf Me.PreviousStepCommand_CanExecute)
        ' Proxy setup uses no view-model state, so the lambda calls the application service
        ' directly.
        Me.ShowProxyConfigurationCommand = New DelegateCommand(Sub() CoreApplicationServices.ShowProxyConfiguration())
        Me.StartCommand = New DelegateCommand(Of RegistrationScreenOption)(AddressOf Me.StartCommand_Executed)
    End Sub

    ''' <summary>
    ''' Resets every field from the access controller, so one instance can be initialised again. It
    ''' starts on the welcome page with navigation hidden, Next enabled and Cancelled True, so the
    ''' dialog reports a cancel unless a success path clears that flag.
    ''' </summary>
    Public Sub Initialize(ByVal accessController As AccessController, ByVal regState As RegistrationStatus, ByVal daysLeft As Integer, ByVal programTitle As String, ByVal view As IView, ByVal regOptions As List(Of RegistrationScreenOption))
        _accessController = accessController
        _view = view
        '// Set user details.
        Me.Name = _accessController.UserInfo.UserName
        Me.Address1 = _accessController.UserInfo.Address1
        Me.Address2 = _accessController.UserInfo.Address2
        Me.Address3 = _accessController.UserInfo.Address3
        ' Next stays enabled on the non-EULA pages because NextStepCommand_CanExecute returns this
        ' flag; only entering the EULA page clears it.
        Me.AgreeToEULA = True
        Me.LicenceCode = Nothing
        Me.Company = _accessController.UserInfo.Company
        Me.Email = _accessController.UserInfo.Email
        Me.Mobile = _accessController.UserInfo.Mobile
        ' Secrets are never prefilled, so the licence-code page always starts with empty password
        ' fields.
        Me.Password = Nothing
        Me.ConfirmPassword = Nothing
        Me.Postcode = _accessController.UserInfo.Postcode
        Me.Tel = _accessController.UserInfo.Tel
        Me.UserID = _accessController.UserInfo.UserID
        Me.VatNumber = _accessController.UserInfo.VatNumber
        Me.CurrentStep = WizardStep.WelcomeStep
        Me.RegistrationStatus = regState
        ' Derived once here from the status; nothing else in this class changes it.
        Me.IsExpiredFullVersion = regState = RegistrationStatus.FullVersionExpired
        Me.ProgramTitle = programTitle
        Me.ShowNavigationButtons = False
        Me.Cancelled = True
        _regOptions = accessController.RegOptions
        Me.EULA = CoreApplicationServices.GetEulaDelegate.Invoke()
        Me.Version = CoreApplicationServices.VersionString
        '// Set screen text.
        Dim s As StringBuilder = New StringBuilder
        ' Statuses with no Case below add no first line, which leaves IntroText with just the
        ' blank line and the contact sentence.
        Select Case Me.RegistrationStatus
            Case RegistrationStatus.DemoExpired
                s.AppendLine("Your evaluation licence of " & programTitle & " for UserID: " & _accessController.UserInfo.UserID.ToString & " has expired.")
            Case RegistrationStatus.DemoInstalled
                ' Worked example: daysLeft 5 falls to the Else branch and reads "will expire in 5
                ' days."; 0 and 1 get the "today" and "tomorrow" wording instead.
                If daysLeft = 0 Then
                    s.AppendLine("Your evaluation licence of " & programTitle & " for UserID: " & _accessController.UserInfo.UserID.ToString & " will expire today.")
                ElseIf daysLeft = 1 Then
                    s.AppendLine("Your evaluation licence of " & programTitle & " for UserID: " & _accessController.UserInfo.UserID.ToString & " will expire tomorrow.")
                Else
                    s.AppendLine("Your evaluation licence of " & programTitle & " for UserID: " & _accessController.UserInfo.UserID.ToString & " will expire in " & daysLeft & " days.")
                End If
            Case RegistrationStatus.FirstTime
                s.AppendLine("Thank you for installing " & programTitle & ".")
            Case RegistrationStatus.FullVersionExpired
                s.AppendLine("Your licence for " & programTitle & " for UserID: " & _accessController.UserInfo.UserID.ToString & " has expired.")
            Case RegistrationStatus.HashCodeChanged
                s.AppendLine("Significant changes to your computer have been detected since " & programTitle & " was last run, which requires you to re-register. (UserID: " & _accessController.UserInfo.UserID.ToString & ")")
        End Select
        s.AppendLine()
        s.AppendFormat("For all enquiries please call the GARTERO Sales Team on {0}.", "01632 960000")
        Me.IntroText = s.ToString
        '// Set other screen texts.
        Me.SecretsText = "Please enter your Licence Code. If you purchased a downloadable copy it will have been emailed to you or if you received a CD you will find this printed on your CD packaging. Please also enter a password. You will need this to access the latest software downloads."
        Me.UserDetailsText = "Please enter contact details. All fields marked with a * are required."
        Me.EULAText = "Please read carefully the End User Licence Agreement. This product will not set up on your computer unless or until you accept the terms & conditions of the End User Licence Agreement."
    End Sub

    ''' <summary>
    ''' Runs the checks for the current page in order and stops at the first failure, showing a
    ''' warning owned by the dialog window and returning False. Pages without checks, the EULA page
    ''' included, reach the final Return True. NextStepCommand_Executed calls this before moving on.
    ''' </summary>
    Public Function ValidateStep() As Boolean
        '// Validate all fields on the current page.
        Select Case Me.CurrentStep
            Case WizardStep.WelcomeStep
                Return True
            Case WizardStep.UserDetailsStep
                '// Name defined?
                If String.IsNullOrWhiteSpace(Me.Name) Then
                    CoreApplicationServices.MessageBoxDelegate.Invoke("Please enter your name.", Me.ProgramTitle, _viewHwnd, MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    Return False
                End If
                '// Email address defined?
                If String.IsNullOrWhiteSpace(Me.Email) Then
                    CoreApplicationServices.MessageBoxDelegate.Invoke("Email is required.", Me.ProgramTitle, _viewHwnd, MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    Return False
                End If
                '// Email format valid?
                If Not ValidateEmailAddress(Me.Email) Then
                    CoreApplicationServices.MessageBoxDelegate.Invoke("Please enter a valid email address.", Me.ProgramTitle, _viewHwnd, MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    Return False
                End If
                '// Phone number defined?
                If String.IsNullOrWhiteSpace(Me.Tel) And String.IsNullOrWhiteSpace(Me.Mobile) Then
                    CoreApplicationServices.MessageBoxDelegate.Invoke("Please enter a phone number.", Me.ProgramTitle, _viewHwnd, MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    Return False
                End If
                '// Tel number valid?
                If Not ValidatePhoneNo(Me.Tel) Then
                    CoreApplicationServices.MessageBoxDelegate.Invoke("The landline phone number is invalid.", Me.ProgramTitle, _viewHwnd, MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    Return False
                End If
                '// Mobile number valid?
                If Not ValidatePhoneNo(Me.Mobile) Then
                    CoreApplicationServices.MessageBoxDelegate.Invoke("The mobile phone number is invalid.", Me.ProgramTitle, _viewHwnd, MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    Return False
                End If
                '// Address defined?
                If String.IsNullOrWhiteSpace(Me.Address1) Then
                    CoreApplicationServices.MessageBoxDelegate.Invoke("Please enter your address.", Me.ProgramTitle, _viewHwnd, MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    Return False
                End If
                '// Postcode defined?
                If String.IsNullOrWhiteSpace(Me.Postcode) Then
                    CoreApplicationServices.MessageBoxDelegate.Invoke("Please enter your postcode.", Me.ProgramTitle, _viewHwnd, MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    Return False
                End If
            Case WizardStep.SecretsStep
                '// Licence code defined
                If String.IsNullOrWhiteSpace(Me.LicenceCode) Then
                    CoreApplicationServices.MessageBoxDelegate.Invoke("Please enter a Licence Code.", Me.ProgramTitle, _viewHwnd, MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    Return False
                End If
                '// Licence code length and contains no spaces?
                If Me.LicenceCode.Contains(" ") Or Not (Me.LicenceCode.Replace("-", "").Length = 25) Then
                    CoreApplicationServices.MessageBoxDelegate.Invoke("The Licence Code is invalid. Please check that you have entered it correctly.", Me.ProgramTitle, _viewHwnd, MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    Return False
                End If
                '// Password defined?
                If String.IsNullOrWhiteSpace(Me.Password) Then
                    CoreApplicationServices.MessageBoxDelegate.Invoke("Please enter a password.", Me.ProgramTitle, _viewHwnd, MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    Return False
                End If
                '// Password contains no spaces?
                If Me.Password.Contains(" ") Then
                    CoreApplicationServices.MessageBoxDelegate.Invoke("Your password cannot have spaces in it.", Me.ProgramTitle, _viewHwnd, MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    Return False
                End If
                '// Password length valid?
                If (Me.Password.Length < 5) Or (Me.Password.Length > 50) Then
                    CoreApplicationServices.MessageBoxDelegate.Invoke("Please enter a password between 5 and 50 characters long.", Me.ProgramTitle, _viewHwnd, MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    Return False
                End If
                '// Password equal to the confirmation password?
                If Me.Password <> Me.ConfirmPassword Then
                    CoreApplicationServices.MessageBoxDelegate.Invoke("The second password you entered doesn't match the first one. Please try again.", Me.ProgramTitle, _viewHwnd, MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    Return False
                End If
        End Select
        Return True
    End Function

    ''' <summary>
    ''' Reverses the text and parses it as hexadecimal; for example "46" becomes "64" and yields
    ''' 100. Text that is not hex throws, which EnterLicenceCodeCommand_Executed catches.
    ''' </summary>
    Private Function BackwardHexToNumber(ByVal hexIn As String) As Double
        Return CDbl("&H" & Me.ReverseString(hexIn))
    End Function

    ''' <summary>
    ''' Runs from Next on the EULA page. Contact details are written locally first, so they persist
    ''' even when the connection test or the server registration fails. On either failure the method
    ''' returns early and the dialog stays open with Cancelled unchanged.
    ''' </summary>
    Private Sub DoTheRegThing()
        '// Set the user's mouse pointer to "busy".
        UIServices.SetBusyState()
        '// Save user info locally.
        Dim userInfoSaver As New SaveUserInfo(_accessController)
        With userInfoSaver
            ' Properties that are Nothing are skipped, so an unset field writes no entry.
            If Not Me.Name Is Nothing Then .SetValue("UserName", Me.Name)
            If Not Me.Company Is Nothing Then .SetValue("Company", Me.Company)
            If Not Me.Address1 Is Nothing Then .SetValue("Address1", Me.Address1)
            If Not Me.Address2 Is Nothing Then .SetValue("Address2", Me.Address2)
            If Not Me.Address3 Is Nothing Then .SetValue("Address3", Me.Address3)
            If Not Me.Postcode Is Nothing Then .SetValue("Postcode", Me.Postcode)
            If Not Me.Email Is Nothing Then .SetValue("Email", Me.Email)
            If Not Me.Tel Is Nothing Then .SetValue("Tel", Me.Tel)
            If Not Me.Mobile Is Nothing Then .SetValue("Mobile", Me.Mobile)
        End With
        '// Test web connection, which will allow user to configure proxy servers if necessary.
        If Not _accessController.TestWebConnection(True, Me.ViewHwnd) Then Exit Sub
        '// Notify GARTERO web servers.
        Dim newUserID As Integer = 0
        ' Filled by WebRegister through ByRef. It stays Nothing when no reply document arrives,
        ' and then the message below has an empty line where the server's text would be.
        Dim errorDescription As String = Nothing
        '//  Bail out if account creation unsuccessful.
        If Not WebRegister(newUserID, errorDescription) Then
            '// Create error message.
            Dim s As StringBuilder = New StringBuilder
            s.AppendLine("Unable to register.")
            s.AppendLine()
            s.AppendLine(errorDescription)
            s.AppendLine()
            s.AppendFormat("For assistance call the GARTERO Support Team on {0}.", "01632 960001")
            '// Notify them of the error.
            CoreApplicationServices.MessageBoxDelegate.Invoke(s.ToString, Me.ProgramTitle, _viewHwnd, MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Exit Sub
        End If
        ' The saved values match what WebRegister posted: a demo stores the fixed placeholder code
        ' and password.
        If Me.IsRegisteringFullVersion Then
            userInfoSaver.SetValue("LicenceCode", Me.CleanedLicenceCode)
            userInfoSaver.SetValue("Password", Me.Password)
        Else
            userInfoSaver.SetValue("LicenceCode", "DEMO")
            userInfoSaver.SetValue("Password", "PASSWORD")
        End If
        '// Save user details locally.
        userInfoSaver.SetValue("UserID", newUserID)
        ' The new user ID is recorded before the expiry, both as the UserID value and as the input
        ' to SetHashCode.
        userInfoSaver.SetHashCode(newUserID.ToString)
        '// Set expiry date.
        If Me.IsRegisteringFullVersion = False Then
            ' Expiry counts from _accessController.ServerTime. A demo registered at server time T
            ' expires at T plus 14 days, and a full registration at T plus 30 days.
            userInfoSaver.SetValue("LicenceExpiry", _accessController.ServerTime.AddDays(_demoDays))
            '// Notify user of demo expiry date.
            CoreApplicationServices.MessageBoxDelegate.Invoke("You have successfully registered your evaluation copy of " & Me.ProgramTitle & ".", Me.ProgramTitle, _viewHwnd, MessageBoxButtons.OK, MessageBoxIcon.Information)
        Else
            userInfoSaver.SetValue("LicenceExpiry", _accessController.ServerTime.AddDays(30))
            '// Tell the user the good news.
            CoreApplicationServices.MessageBoxDelegate.Invoke("You have successfully registered your copy of " & Me.ProgramTitle & ". Your UserID is " & newUserID & ".", Me.ProgramTitle, _viewHwnd, MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If
        ' Reached only after the server returned a non-zero user ID, so Cancelled False tells the
        ' caller that registration succeeded.
        Me.Cancelled = False
        _view.CloseMe()
    End Sub

    ''' <summary>
    ''' Handles an expired licence by asking for a renewal code, checking it against the current
    ''' UserID and, if it is valid, saving only the new expiry. A Nothing argument is treated as
    ''' False by the If, which gives the full-licence wording.
    ''' </summary>
    Private Sub EnterLicenceCodeCommand_Executed(ByVal isDemoLicence As Boolean?)
        Dim message As String
        If isDemoLicence Then
            message = "Your evaluation copy of " & Me.ProgramTitle & " for UserID: " & Me.UserID.ToString & " has expired. Enter a new licence code."
        Else
            message = "Your licence for " & Me.ProgramTitle & " for UserID: " & Me.UserID.ToString & " has expired. Enter a new licence code."
        End If
        ' InputBox returns an empty string on Cancel, so dismissing it and entering only blanks
        ' both close the dialog as cancelled.
        Dim userInput As String = InputBox(message, Me.ProgramTitle, "")
        If String.IsNullOrWhiteSpace(userInput) Then
            Me.Cancelled = True
            _view.CloseMe()
            Exit Sub
        End If
        Dim startDate As Integer
        Dim endDate As Integer
        Dim validCode As Boolean
        Dim licenceEnd As DateTime
        ' Any parse or arithmetic failure lands in the empty Catch and leaves validCode False.
        ' Examples are text that is not hex, a day number out of range, or a zero UserID in the
        ' Mod. The check below turns that into the invalid-code message.
        Try
            Dim parts() As String = userInput.Split("-".ToCharArray)
            ' Two-part codes hold two hex numbers: half their difference is the UserID and their
            ' mean is the expiry as an OLE Automation day number. UserID 100 and day 45000 give
            ' "B02C-AF64", since (45100 - 44900) / 2 = 100 and (45100 + 44900) / 2 = 45000.
            If parts.Length = 2 Then
                startDate = CInt("&H" + parts(0))
                endDate = CInt("&H" + parts(1))
                If ((startDate - endDate) / 2) = Me.UserID Then
                    validCode = True
                    licenceEnd = DateTime.FromOADate((startDate + endDate) / 2)
                End If
            ElseIf parts.Length = 3 AndAlso Me.BackwardHexToNumber(parts(0)) = Me.UserID Then
                '// New format.
                licenceEnd = DateTime.FromOADate(Me.BackwardHexToNumber(parts(2)))
                ' For a whole day number, ToOADate returns the same value that was decoded from
                ' part 2, so the modulo is taken on that number.
                If licenceEnd.ToOADate Mod Me.UserID = Me.BackwardHexToNumber(parts(1)) Then validCode = True
            End If
        Catch ex As Exception
        End Try
        ' A failed code closes the whole dialog as cancelled rather than asking again.
        If validCode = False Then
            CoreApplicationServices.MessageBoxDelegate.Invoke("The licence code is invalid.", Me.ProgramTitle, _viewHwnd, MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Me.Cancelled = True
            _view.CloseMe()
            Exit Sub
        End If
        ' Only the expiry is written here; no other saved value changes.
        Dim userInfoSaver As New SaveUserInfo(_accessController)
        userInfoSaver.SetValue("LicenceExpiry", licenceEnd)
        Me.Cancelled = False
        '// Close dialog.
        _view.CloseMe()
    End Sub

    Private Function NextStepCommand_CanExecute() As Boolean
        '// User has to agree to EULA terms to enable nav buttons.
        Return Me.AgreeToEULA
    End Function

    ''' <summary>
    ''' Advances one page after ValidateStep passes. Welcome goes to UserDetails, which goes to
    ''' Secrets for a full licence or straight to the EULA for a demo; Next on the EULA page runs
    ''' the registration. AgreeToEULA is forced True first, so Next stays usable on the following
    ''' page, and is cleared only when the EULA page is entered.
    ''' </summary>
    Private Sub NextStepCommand_Executed()
        If Not Me.ValidateStep() Then Exit Sub
        Me.IsLastStep = False
        Me.AgreeToEULA = True
        Select Case Me.CurrentStep
            Case WizardStep.WelcomeStep
                Me.ShowNavigationButtons = True
                Me.CurrentStep = WizardStep.UserDetailsStep
            Case WizardStep.UserDetailsStep
                If Me.IsRegisteringFullVersion Then
                    '// Full version
                    Me.CurrentStep = WizardStep.SecretsStep
                Else
                    '// Demo
                    Me.AgreeToEULA = False
                    Me.CurrentStep = WizardStep.EULAStep
                    Me.IsLastStep = True
                End If
            Case WizardStep.SecretsStep
                ' Cleared before switching pages so the EULA page opens with Next disabled until
                ' the user agrees.
                Me.AgreeToEULA = False
                Me.CurrentStep = WizardStep.EULAStep
                Me.IsLastStep = True
            Case WizardStep.EULAStep
                ' The top of the method reset IsLastStep, so it is set back here. If registration
                ' fails, the dialog stays on this page with IsLastStep True.
                Me.IsLastStep = True
                Me.DoTheRegThing()
            ' Any other WizardStep value leaves the page unchanged.
            Case Else
                Exit Sub
        End Select
    End Sub

    ''' <summary>
    ''' The welcome page has no previous page, so Back is disabled there; the CurrentStep setter
    ''' re-queries this.
    ''' </summary>
    Private Function PreviousStepCommand_CanExecute() As Boolean
        Return Me.CurrentStep <> WizardStep.WelcomeStep
    End Function

    ''' <summary>
    ''' Mirrors the forward route. The EULA page returns to Secrets or UserDetails depending on
    ''' IsRegisteringFullVersion, and returning to Welcome hides the navigation buttons again.
    ''' </summary>
    Private Sub PreviousStepCommand_Executed()
        Me.IsLastStep = False
        Select Case Me.CurrentStep
            Case WizardStep.UserDetailsStep
                Me.ShowNavigationButtons = False
                Me.CurrentStep = WizardStep.WelcomeStep
            Case WizardStep.SecretsStep
                Me.CurrentStep = WizardStep.UserDetailsStep
            Case WizardStep.EULAStep
                ' Restored because entering the EULA page cleared it; without this, Next would
                ' stay disabled on the page being returned to.
                Me.AgreeToEULA = True
                If Me.IsRegisteringFullVersion Then
                    '// Full version
                    Me.CurrentStep = WizardStep.SecretsStep
                Else
                    '// Demo
                    Me.CurrentStep = WizardStep.UserDetailsStep
                End If
            Case Else
                Exit Sub
        End Select
    End Sub

    ''' <summary>
    ''' Used by BackwardHexToNumber; for example "8CFA" becomes "AFC8".
    ''' </summary>
    Private Function ReverseString(ByVal input As String) As String
        Dim chars() As Char = input.ToCharArray
        Array.Reverse(chars)
        Return New String(chars)
    End Function

    ''' <summary>
    ''' Runs when the user picks a registration option. It records the choice and then either closes
    ''' the dialog, asks for a renewal code, or starts the wizard.
    ''' </summary>
    Private Sub StartCommand_Executed(ByVal obj As RegistrationScreenOption)
        Me.IsRegisteringFullVersion = Not obj.IsDemoOption
        Me.SelectedRegOption = obj
        ' VB evaluates this as (IsDemoOption And status = DemoInstalled) OrElse status =
        ' FullyRegisteredButNeedsEditionChoiceMenu. A demo that is still running closes with
        ' Cancelled False, and the edition-choice status closes that way for any option.
        If obj.IsDemoOption And Me.RegistrationStatus = RegistrationStatus.DemoInstalled OrElse Me.RegistrationStatus = RegistrationStatus.FullyRegisteredButNeedsEditionChoiceMenu Then
            Me.Cancelled = False
            _view.CloseMe()
        ElseIf obj.IsDemoOption And Me.RegistrationStatus = RegistrationStatus.DemoExpired Then
            Me.EnterLicenceCodeCommand.Execute(True)
        Else
            ' The sample values pass every UserDetailsStep check and the password checks on the
            ' secrets page. The licence code is left unset, so it still has to be entered.
            If My.Computer.Keyboard.CtrlKeyDown AndAlso
            My.Computer.Keyboard.AltKeyDown AndAlso
            Keyboard.IsKeyDown(Key.Z) Then
                '// Janky hack for testing, activated by pressing CTRL-ALT-Z.
                Me.Name = "Test User"
                Me.Company = "Test Company Ltd"
                Me.Address1 = "1 Sample Street"
                Me.Address2 = "Sample Business Park"
                Me.Address3 = "Sampletown"
                Me.Postcode = "AB1 2CD"
                Me.Email = "sales@company.example"
                Me.Tel = "01632 960000"
                Me.Password = "testpass"
                Me.ConfirmPassword = Me.Password
                Me.VatNumber = "000 0000 00"
            End If
            ' Every other case starts the wizard. ValidateStep always passes on the welcome page,
            ' so this moves straight to UserDetailsStep and shows the navigation buttons.
            Me.NextStepCommand.Execute()
        End If
    End Sub

    Private Function ValidateEmailAddress(ByVal emailAddress As String) As Boolean
        ' The spaces in this list have no effect, because any space has already made the address
        ' fail.
        Dim legalChars As String = "abcdefghijklmnopqrstuvwxyzABCDEFGHIJKLMNOPQRSTUVWXYZ0123456789! # @ $ % & ' * + - / = ? ^ _ ` { | } ~."
        Dim nameString As String, domainString As String
        Try
            If emailAddress Is Nothing Then Return False
            If emailAddress.Length = 0 Then Return False
            '// Check for spaces in string.
            If emailAddress.IndexOf(" ", 0) <> -1 Then Return False
            '// Break string into name@domain portions.
            nameString = ""
            domainString = ""
            Dim parts() As String = emailAddress.Split("@".ToCharArray)
            If parts.Length <> 2 Then Return False
            nameString = parts(0)
            domainString = parts(1)
            '// Check for leading and trailing periods in name string.
            If nameString.StartsWith(".") Then Return False
            If nameString.EndsWith(".") Then Return False
            '// Check for leading and trailing periods in domain & minimum one period in domain string.
            If domainString.StartsWith(".") Then Return False
            If domainString.EndsWith(".") Then Return False
            If domainString.IndexOf(".") < 0 Then Return False
            '// Check for illegal characters in email.
            For c As Integer = 0 To emailAddress.Length - 1
                ' Every character of the whole address, including the single @, is looked up in
                ' legalChars.
                If legalChars.IndexOf(emailAddress.Substring(c, 1)) < 0 Then Return False
            Next
        Catch ex As Exception
            Return False
        End Try
        Return True
    End Function

    ''' <summary>
    ''' An empty or Nothing number is valid, which lets Tel and Mobile each be optional. Otherwise
    ''' every character must be a digit, +, (, ), period, dash or space, so "(0123) 456-789" passes
    ''' and "0123 ext 4" fails on the letters.
    ''' </summary>
    Private Function ValidatePhoneNo(ByVal phoneNo As String) As Boolean
        Dim legalChars As String = "0123456789+().- "
        If String.IsNullOrEmpty(phoneNo) Then Return True
        For x As Integer = 0 To phoneNo.Length - 1
            If Not legalChars.Contains(phoneNo.Substring(x, 1)) Then Return False
        Next
        Return True
    End Function

    ''' <summary>
    ''' Builds a form post to the register endpoint and reads the XML reply. It sends the app
    ''' identity, an action, the contact fields from _accessController.UserInfo rather than from
    ''' this view model's properties, the password and licence code (fixed placeholders for a demo)
    ''' and a source label. Success needs an empty error description and a non-zero assoc_id.
    ''' </summary>
    Private Function WebRegister(ByRef newUserID As Integer, ByRef errorDescription As String) As Boolean
        '// Create web-post object.
        Dim webPost As New WebPoster(CoreApplicationServices.GetUrl("api/register"))
        '// Associate ID.
        webPost.WebParameters.AddItem("assoc_id", _accessController.UserInfo.UserID.ToString)
        '// Software type.
        webPost.WebParameters.AddItem("software_type", CoreApplicationServices.AppType)
        '// Software version.
        webPost.WebParameters.AddItem("software_version", CoreApplicationServices.VersionString)
        '// Update (or add new) entry.
        If Me.RegistrationStatus = RegistrationStatus.DemoExpired Or Me.RegistrationStatus = RegistrationStatus.DemoInstalled Then
            ' DemoExpired and DemoInstalled send "update" with the current UserID as assoc_id;
            ' every other status sends "new".
            webPost.WebParameters.AddItem("action", "update")
        Else
            webPost.WebParameters.AddItem("action", "new")
        End If
        '// User's details..
        With _accessController.UserInfo
            webPost.WebParameters.AddItem("name", .UserName)
            webPost.WebParameters.AddItem("company", .Company)
            webPost.WebParameters.AddItem("address1", .Address1)
            webPost.WebParameters.AddItem("address2", .Address2)
            webPost.WebParameters.AddItem("address3", .Address3)
            webPost.WebParameters.AddItem("postcode", .Postcode)
            webPost.WebParameters.AddItem("tel", .Tel)
            webPost.WebParameters.AddItem("fax", .Fax)
            webPost.WebParameters.AddItem("mobile", .Mobile)
            webPost.WebParameters.AddItem("email", .Email)
        End With
        '// Add password and licence code.
        If Not Me.IsRegisteringFullVersion Then
            webPost.WebParameters.AddItem("password", "PASSWORD")
            webPost.WebParameters.AddItem("cd_key", "DEMO")
        Else
            webPost.WebParameters.AddItem("password", Me.Password)
            webPost.WebParameters.AddItem("cd_key", Me.CleanedLicenceCode)
        End If
        '// Source.
        If Not Me.IsRegisteringFullVersion Then
            ' For a demo the label is the day count, then " day Demo ", then _cdSource, for
            ' example "14 day Demo " followed by that text. Trim removes only outer whitespace.
            webPost.WebParameters.AddItem("source", (_demoDays.ToString & " day Demo " & _cdSource).Trim)
        Else
            webPost.WebParameters.AddItem("source", _cdSource)
        End If
        '// Go!
        Dim doc As XmlNode = webPost.PostItAndReturnXml
        ' With no reply document the method returns False and leaves errorDescription as Nothing.
        If doc Is Nothing Then Return False
        '// Get error.
        errorDescription = doc.SelectSingleNode("error/description").InnerText
        ' Only an empty description counts as success, and even then the returned assoc_id must
        ' parse to a non-zero integer.
        If errorDescription.Length = 0 Then
            newUserID = CInt(doc.SelectSingleNode("assoc_id").InnerText)
            If newUserID <> 0 Then Return True
        End If
        Return False
    End Function

End Class

End Namespace
