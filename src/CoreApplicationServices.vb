' Holds application-wide shared state and services: version numbers, product strings, the log
' manager, a message bus, the dialog service, UI delegates and, with the longer setup overloads,
' an access controller. Initialize must run before the other members are used. Each overload
' stores its arguments in the shared fields and writes a startup diagnostics entry to the log, and
' only the overloads that take a message-box delegate create the access controller. Proxy settings
' move between the access controller's meta values and a modal dialog through
' GetProxyConfiguration and SetProxyConfiguration, with the password passed through Encrypt before
' it is stored and Decrypt after it is read. ShowErrorDialog shows a modal error view and can post
' the session log and exception text to a web endpoint built by GetUrl.
Imports System.Windows.Forms
Imports GARTERO.Extensions
Imports GARTERO.Logging
Imports GARTERO.Messaging
Imports GARTERO.MVVMFramework.DialogService
Imports GARTERO.MVVMFramework.ViewModel
Imports GARTERO.WWW

Public Class CoreApplicationServices
    ''' <summary>
    ''' All state is Shared and is filled by Initialize. Until then the getters below return Nothing
    ''' or zero, except AccessController, which throws, and CloudDriveProviders, which creates its
    ''' own instance.
    ''' </summary>
    Private Shared _accessController As AccessController
    Private Shared _appMajor As Integer
    Private Shared _appMinor As Integer
    Private Shared _appRevision As Integer
    Private Shared _appType As String
    Private Shared _assemblyProduct As String
    Private Shared _assemblyTitle As String
    Private Shared _cloudDriveProviders As IO.CloudDriveProviders
    Private Shared _dialogService As IDialogService
    Private Shared _logManager As ILogManager
    Private Shared _messagebus As IMessageBus
    Private Shared _registrationView As IView(Of RegistrationViewModel)
    Private Shared _wpfApplication As System.Windows.Application

    Public Shared ReadOnly Property AccessController As AccessController
        Get
            ' Throws instead of returning Nothing, so code in this class that must tolerate a
            ' missing controller tests _accessController directly. The controller is created only
            ' by the Initialize overloads that take a message-box delegate.
            If _accessController Is Nothing Then Throw New NullReferenceException($"{NameOf(AccessController)} is nothing. Have you called Initialize?")
            Return _accessController
        End Get
    End Property
    Public Shared ReadOnly Property AppMajor As Integer
        Get
            Return _appMajor
        End Get
    End Property
    Public Shared ReadOnly Property AppMinor As Integer
        Get
            Return _appMinor
        End Get
    End Property
    Public Shared ReadOnly Property AppRevision As Integer
        Get
            Return _appRevision
        End Get
    End Property
    Public Shared ReadOnly Property AppType As String
        Get
            Return _appType
        End Get
    End Property
    Public Shared ReadOnly Property AppTypeAndAppMajor As String
        Get
            ' Joins the two values with no separator, for example AppType "Std" and AppMajor 4
            ' give "Std4".
            Return $"{AppType}{AppMajor}"
        End Get
    End Property
    Public Shared ReadOnly Property AssemblyProduct As String
        Get
            Return _assemblyProduct
        End Get
    End Property
    Public Shared ReadOnly Property AssemblyTitle As String
        Get
            Return _assemblyTitle
        End Get
    End Property
    Public Shared ReadOnly Property CloudDriveProviders As IO.CloudDriveProviders
        Get
            ' Created on first read rather than in Initialize, so it can be used even if
            ' Initialize has not run.
            If _cloudDriveProviders Is Nothing Then _cloudDriveProviders = New IO.CloudDriveProviders
            Return _cloudDriveProviders
        End Get
    End Property
    Public Shared ReadOnly Property DialogService As IDialogService
        Get
            Return _dialogService
        End Get
    End Property
    ''' <summary>
    ''' Gets access to the application wide log manager.
    ''' </summary>
    Public Shared ReadOnly Property LogManager As ILogManager
        Get
            Return _logManager
        End Get
    End Property
    Public Shared ReadOnly Property MessageBus As IMessageBus
        Get
            Return _messagebus
        End Get
    End Property
    Public Shared ReadOnly Property RegistrationView As IView(Of RegistrationViewModel)
        Get
            Return _registrationView
        End Get
    End Property
    Public Shared ReadOnly Property VersionString As String
        Get
            ' Joins major, minor and revision with dots, for example 2, 1 and 15 give "2.1.15".
            ' Before Initialize it gives "0.0.0".
            Return $"{AppMajor}.{AppMinor}.{AppRevision}"
        End Get
    End Property
    Public Shared ReadOnly Property WpfApplication As System.Windows.Application
        Get
            Return _wpfApplication
        End Get
    End Property
    ''' <summary>
    ''' The longer Initialize overloads set these three delegates. They are public, so a host can
    ''' also assign them directly. HideSplashScreenDelegate is invoked with ?., so a missing
    ''' delegate is simply skipped.
    ''' </summary>
    Public Shared Property GetEulaDelegate As Func(Of String)
    Public Shared Property HideSplashScreenDelegate As Action(Of Object)
    Public Shared Property MessageBoxDelegate As Action(Of String, String, IntPtr, MessageBoxButtons, MessageBoxIcon)

    ''' <summary>
    ''' Appends a relative path to the fixed service base address. Null or empty returns the base
    ''' alone. One leading slash is dropped so the base's trailing slash is not doubled, so
    ''' "/register/email.aspx" and "register/email.aspx" give the same URL. Only the first slash is
    ''' removed, so "//x" keeps one.
    ''' </summary>
    Public Shared Function GetUrl(path As String) As String
        If String.IsNullOrEmpty(path) Then
            Return "https://secure.service-host.example/"
        End If
        If path.StartsWith("/") Then path = path.Substring(1)
        Return "https://secure.service-host.example/" & path
    End Function

    ''' <summary>
    ''' Minimal setup. It stores the services and version data and logs the startup entry. It
    ''' creates no access controller and sets none of the UI delegates or the registration view, so
    ''' AccessController throws and the proxy helpers fall back to defaults.
    ''' </summary>
    Public Shared Sub Initialize(logManager As ILogManager, wpfApplication As System.Windows.Application, appType As String, appMajor As Integer, appMinor As Integer, appRevision As Integer, assemblyProduct As String, assemblyTitle As String, dialogService As IDialogService)

        _logManager = logManager
        _messagebus = New MessageBus

        _appMajor = appMajor
        _appMinor = appMinor
        _appRevision = appRevision
        _appType = appType
        _assemblyProduct = assemblyProduct
        _assemblyTitle = assemblyTitle
        _dialogService = dialogService

        ' StartupLogMessage writes through LogManager, so it must run after _logManager is
        ' assigned.
        StartupLogMessage()

        _wpfApplication = wpfApplication

    End Sub

    ''' <summary>
    ''' Full setup. Besides the shared services, it stores the UI delegates and the registration
    ''' view and creates the access controller. ShowProxyConfiguration, the proxy helpers and the
    ''' error report's sender details all depend on that controller.
    ''' </summary>
    Public Shared Sub Initialize(logManager As ILogManager,
                           messagebox As Action(Of String, String, IntPtr, MessageBoxButtons, MessageBoxIcon),
                           registrationView As IView(Of RegistrationViewModel),
                           hideSplashScreen As Action(Of Object),
                           geteula As Func(Of String),
                           appType As String,
                           appMajor As Integer, appMinor As Integer, appRevision As Integer,
                           assemblyProduct As String, assemblyTitle As String,
                           wpfApplication As System.Windows.Application,
                           dialogService As IDialogService)

        _logManager = logManager
        _messagebus = New MessageBus
        MessageBoxDelegate = messagebox
        _registrationView = registrationView
        HideSplashScreenDelegate = hideSplashScreen
        GetEulaDelegate = geteula
        _dialogService = dialogService

        ' Runs before the version and product fields below are assigned. The log entry reads only
        ' the entry assembly and the environment, not these fields.
        StartupLogMessage()

        _appMajor = appMajor
        _appMinor = appMinor
        _appRevision = appRevision
        _appType = appType
        _assemblyProduct = assemblyProduct
        _assemblyTitle = assemblyTitle
        _wpfApplication = wpfApplication

        ' Replaced on every call, so calling Initialize again discards the previous controller.
        _accessController = New AccessController
        _accessController.Initialize(IntPtr.Zero)

    End Sub

    ''' <summary>
    ''' Same as the full overload but passes Nothing for the WPF application, so WpfApplication
    ''' stays Nothing.
    ''' </summary>
    Public Shared Sub Initialize(logManager As ILogManager,
                                 messagebox As Action(Of String, String, IntPtr, MessageBoxButtons, MessageBoxIcon),
                                 registrationView As IView(Of RegistrationViewModel),
                                 hideSplashScreen As Action(Of Object),
                                 geteula As Func(Of String),
                                 appType As String,
                                 appMajor As Integer, appMinor As Integer, appRevision As Integer,
                                 assemblyProduct As String, assemblyTitle As String,
                                 dialogService As IDialogService)

        Initialize(logManager, messagebox, registrationView, hideSplashScreen, geteula,
                   appType,
                   appMajor, appMinor, appRevision,
                   assemblyProduct, assemblyTitle, Nothing,
                   dialogService)
    End Sub

    ''' <summary>
    ''' Does nothing without an access controller, because the settings live in its meta values. The
    ''' view model is loaded with the stored settings and the dialog runs modally. The edited
    ''' settings are saved only if the view model reports Success after the dialog closes.
    ''' </summary>
    Public Shared Sub ShowProxyConfiguration()
        If _accessController Is Nothing Then
            Exit Sub
        End If
        Dim dialog = New ProxyConfigurationDialog
        Dim viewModel = New ProxyConfigurationViewModel
        dialog.DataContext = viewModel
        viewModel.Initialize(GetProxyConfiguration(), Nothing)
        dialog.ShowDialog()
        If viewModel.Success Then
            SetProxyConfiguration(viewModel.ToProxyConfiguration)
        End If
    End Sub

    ''' <summary>
    ''' Reads each proxy setting from the access controller's meta values. A Nothing value leaves
    ''' that property at its default. With no access controller every property keeps its default,
    ''' the Windows proxy, so requests can still be built.
    ''' </summary>
    Friend Shared Function GetProxyConfiguration() As ProxyConfiguration

        If _accessController Is Nothing Then Return New ProxyConfiguration

        Dim configuration = New ProxyConfiguration

        ' The stored text is converted by ToEnum, with UseWindowsProxy given as its fallback
        ' argument.
        Dim proxyTypeValue = AccessController.MetaInfo.GetMetaValue("ProxyType", "")
        If proxyTypeValue IsNot Nothing Then
            configuration.ProxyType = CStr(proxyTypeValue).ToEnum(ProxyType.UseWindowsProxy)
        Else
            configuration.ProxyType = ProxyType.UseWindowsProxy
        End If

        Dim proxyUsername = AccessController.MetaInfo.GetMetaValue("ProxyUsername", "")
        If proxyUsername IsNot Nothing Then
            configuration.Username = CStr(proxyUsername)
        End If

        Dim proxyPassword = AccessController.MetaInfo.GetMetaValue("ProxyPassword", "")
        ' An empty stored password is skipped rather than decrypted. A non-empty one is decrypted
        ' with the same key that SetProxyConfiguration encrypts with.
        If proxyPassword IsNot Nothing AndAlso Not String.IsNullOrEmpty(CStr(proxyPassword)) Then
            configuration.Password = CStr(proxyPassword).Decrypt("PROXY_PASSWORD_KEY_PLACEHOLDER")
        End If

        Dim proxyDomain = AccessController.MetaInfo.GetMetaValue("ProxyDomain", "")
        If proxyDomain IsNot Nothing Then
            configuration.Domain = CStr(proxyDomain)
        End If

        Dim proxyPort = AccessController.MetaInfo.GetMetaValue("ProxyPort", "")
        If proxyPort IsNot Nothing Then
            ' The return value is ignored. Port is a property passed ByRef, so the parsed value is
            ' copied back into it, and text that does not parse sets it to 0.
            Integer.TryParse(CStr(proxyPort), configuration.Port)
        End If

        Dim proxyAddress = AccessController.MetaInfo.GetMetaValue("ProxyAddress", "")
        If proxyAddress IsNot Nothing Then
            configuration.Address = CStr(proxyAddress)
        End If

        Return configuration
    End Function

    ''' <summary>
    ''' Writes every field back as text under the same keys that GetProxyConfiguration reads. The
    ''' port is stored with ToString and read back with Integer.TryParse.
    ''' </summary>
    Private Shared Sub SetProxyConfiguration(configuration As ProxyConfiguration)
        If _accessController Is Nothing Then Exit Sub

        AccessController.MetaInfo.SetMetaValue("ProxyType", configuration.ProxyType.ToString())
        AccessController.MetaInfo.SetMetaValue("ProxyUsername", configuration.Username)
        ' An empty password writes nothing, so any previously stored password stays in place and
        ' is read back next time.
        If Not String.IsNullOrEmpty(configuration.Password) Then
            AccessController.MetaInfo.SetMetaValue("ProxyPassword", configuration.Password.Encrypt("PROXY_PASSWORD_KEY_PLACEHOLDER"))
        End If
        AccessController.MetaInfo.SetMetaValue("ProxyDomain", configuration.Domain)
        AccessController.MetaInfo.SetMetaValue("ProxyPort", configuration.Port.ToString)
        AccessController.MetaInfo.SetMetaValue("ProxyAddress", configuration.Address)
    End Sub

    ''' <summary>
    ''' Offers the error report by default.
    ''' </summary>
    Public Shared Sub ShowErrorDialog(dialogTitle As String, introText As String, detailText As String, exception As Exception, emailAddress As String)
        ShowErrorDialog(dialogTitle, introText, detailText, exception, emailAddress, True)
    End Sub

    ''' <summary>
    ''' Hides any splash screen first, then shows the error view modally. SendErrorReport is read
    ''' again after the view closes, so the value the view holds at that point decides whether a
    ''' report is posted.
    ''' </summary>
    Public Shared Sub ShowErrorDialog(dialogTitle As String, introText As String, detailText As String, exception As Exception, emailAddress As String, sendErrorReport As Boolean)
        HideSplashScreenDelegate?.Invoke(Nothing)

        Dim view = New ErrorDialogView With {
            .DialogTitle = dialogTitle,
            .IntroText = introText,
            .DetailText = detailText,
            .SendErrorReport = sendErrorReport
            }
        view.ShowDialog()

        If view.SendErrorReport Then
            Dim result As String = Nothing

            Try

                Dim body = New System.Text.StringBuilder
                Dim emailSubject As String
                Dim fromName As String
                Dim fromAddress As String
                Dim userId As Integer

                'add the log file
                If LogManager IsNot Nothing AndAlso System.IO.File.Exists(LogManager.SessionLogFileName) Then
                    Try
                        body.AppendLine(System.IO.File.ReadAllText(LogManager.SessionLogFileName))
                    Catch ex As Exception
                    End Try
                End If

                ' A line of 25 '#' characters separates the log text from the exception details.
                body.AppendLine(New String("#"c, 25))
                body.AppendLine("Original Exception")
                If exception IsNot Nothing Then
                    body.AppendLine(exception.ToString())
                End If

                Dim poster = New WebPoster(GetUrl("register/email.aspx"))

                ' Default sender details used when no access controller exists: a name built from
                ' AssemblyProduct, a fixed address and user ID -1.
                fromName = $"{AssemblyProduct} User"
                fromAddress = "someone@example.com"
                userId = -1

                If _accessController IsNot Nothing Then
                    fromName = AccessController.UserInfo.UserName
                    fromAddress = AccessController.UserInfo.Email
                    userId = AccessController.UserInfo.UserID
                End If

                ' The subject uses the entry assembly's version rather than the version values
                ' passed to Initialize.
                emailSubject = $"{AssemblyProduct} {Reflection.Assembly.GetEntryAssembly().GetName().Version} Error Report"

                poster.WebParameters.AddItem("To", emailAddress)
                poster.WebParameters.AddItem("FromName", fromName)
                poster.WebParameters.AddItem("FromAddress", fromAddress)
                poster.WebParameters.AddItem("Subject", emailSubject)
                poster.WebParameters.AddItem("UserID", userId.ToString)
                poster.WebParameters.AddItem("Body", body.ToString)

                ' A non-empty response counts as success.
                result = poster.PostItAndReturnString()

            Catch ex As Exception
                ' Errors while building or posting the report are logged and not rethrown, which
                ' leaves result as Nothing.
                CoreApplicationServices.LogManager.GetLogger().ErrorException("Application_DispatcherUnhandledException+SendErrorReport: {0}", ex)
            End Try

            'report failure to send
            If String.IsNullOrEmpty(result) Then
                ' Reached both when an exception was thrown and when the server returned an empty
                ' response. The message points the user to the session log file, and any error
                ' while showing it is ignored.
                Try
                    MsgBox($"Unable to send the error report.{Environment.NewLine}{Environment.NewLine}The error log file can be  found here: {LogManager.SessionLogFileName}", vbCritical, "EstimatorXpress")
                Catch ex As Exception
                End Try
            End If
        Else
            'Do nothing
        End If
    End Sub

    ''' <summary>
    ''' Builds one multi-line Info entry describing the process, machine, displays, cultures and
    ''' drives, framed by two lines of 80 asterisks. A new GUID is generated on each call, so each
    ''' Initialize logs a distinct session ID, which is not stored anywhere else.
    ''' </summary>
    Private Shared Sub StartupLogMessage()
        Dim converter = New MVVMFramework.Converters.FileSizeConverter
        Dim message = New System.Text.StringBuilder
        message.AppendLine()
        message.AppendLine(New String("*"c, 80))
        message.AppendLine("Application starting up.")
        message.AppendLine($"Session ID : {Guid.NewGuid().ToString()}")
        ' GetEntryAssembly can return Nothing, so the path and version lines are written only when
        ' an entry assembly exists.
        If Reflection.Assembly.GetEntryAssembly IsNot Nothing Then
            message.AppendFormat("Application Path  :  {0}{1}", Reflection.Assembly.GetEntryAssembly.Location, Environment.NewLine)
            message.AppendFormat("Application Version  :  {0}{1}", Reflection.Assembly.GetEntryAssembly.GetName.Version, Environment.NewLine)
        End If
        message.AppendFormat("Application Command Line Arguments  :  {0}{1}", Environment.CommandLine, Environment.NewLine)

        Dim managementData = New Management.ManagementObjectData
        message.AppendFormat("Operating System Name  :  {0}{1}", managementData.OperatingSystemName, Environment.NewLine)
        message.AppendFormat("Operating System Architecture  :  {0}{1}", managementData.OperatingSystemArchitecture, Environment.NewLine)
        message.AppendFormat("Operating System Service Pack  :  {0}{1}", managementData.OperatingSystemServicePack, Environment.NewLine)
        message.AppendFormat("Processor Count  :  {0}{1}", Environment.ProcessorCount, Environment.NewLine)

        message.AppendFormat("Machine Name  :  {0}{1}", Environment.MachineName, Environment.NewLine)
        message.AppendFormat("Windows User Name  :  {0}{1}", Environment.UserName, Environment.NewLine)
        message.AppendFormat("Windows User Domain Name  :  {0}{1}", Environment.UserDomainName, Environment.NewLine)
        message.AppendFormat(".Net CLR Version  :  {0}{1}", Environment.Version, Environment.NewLine)

        Dim machineInfo = New Devices.ComputerInfo()
        ' Byte counts are formatted by FileSizeConverter, the same converter used for drive sizes
        ' below.
        message.AppendFormat("Total Physical Memory : {0}{1}", converter.Convert(machineInfo.TotalPhysicalMemory, Nothing, Nothing, Globalization.CultureInfo.CurrentCulture), Environment.NewLine)
        message.AppendFormat("Available Physical Memory : {0}{1}", converter.Convert(machineInfo.AvailablePhysicalMemory, Nothing, Nothing, Globalization.CultureInfo.CurrentCulture), Environment.NewLine)
        ' Screens are sorted by device name so the order is the same from run to run. Each line
        ' shows the full bounds, then the working area, for example 1920x1080 (1920x1040).
        For Each screenInfo As Screen In Screen.AllScreens.OrderBy(Function(x) x.DeviceName)
            message.AppendFormat("Screen: {0} {1}x{2} ({3}x{4}){5}", screenInfo.DeviceName, screenInfo.Bounds.Width, screenInfo.Bounds.Height, screenInfo.WorkingArea.Width, screenInfo.WorkingArea.Height, Environment.NewLine)
        Next

        Dim tz = TimeZoneInfo.Local
        message.AppendFormat("Time zone : {0}{1}", tz.DisplayName, Environment.NewLine)
        ' The installed and current UI cultures are logged with matching fields, because the two
        ' can differ.
        Dim installedUiCultureInfo = Globalization.CultureInfo.InstalledUICulture
        message.AppendFormat("InstalledUI Culture : {0} - {1}{2}", installedUiCultureInfo.Name, installedUiCultureInfo.DisplayName, Environment.NewLine)
        message.AppendFormat("InstalledUI DateTimeFormat NativeCalendarName : {0}{1}", installedUiCultureInfo.DateTimeFormat.NativeCalendarName, Environment.NewLine)
        message.AppendFormat("InstalledUI DateTimeFormat FirstDayOfWeek : {0}{1}", installedUiCultureInfo.DateTimeFormat.FirstDayOfWeek.ToString(), Environment.NewLine)
        message.AppendFormat("InstalledUI DateTimeFormat ShortDatePattern : {0}{1}", installedUiCultureInfo.DateTimeFormat.ShortDatePattern, Environment.NewLine)
        message.AppendFormat("InstalledUI DateTimeFormat LongDatePatter : {0}{1}", installedUiCultureInfo.DateTimeFormat.LongDatePattern, Environment.NewLine)
        message.AppendFormat("InstalledUI DateTimeFormat ShortTimePattern : {0}{1}", installedUiCultureInfo.DateTimeFormat.ShortTimePattern, Environment.NewLine)
        message.AppendFormat("InstalledUI DateTimeFormat LongTimePattern : {0}{1}", installedUiCultureInfo.DateTimeFormat.LongTimePattern, Environment.NewLine)
        message.AppendFormat("InstalledUI NumberFormat CurrencySymbol : {0}{1}", installedUiCultureInfo.NumberFormat.CurrencySymbol, Environment.NewLine)
        message.AppendFormat("InstalledUI NumberFormat NumberDecimalSeparator : {0}{1}", installedUiCultureInfo.NumberFormat.NumberDecimalSeparator, Environment.NewLine)
        message.AppendFormat("InstalledUI NumberFormat NumberGroupSeparator : {0}{1}", installedUiCultureInfo.NumberFormat.NumberGroupSeparator, Environment.NewLine)
        message.AppendFormat("InstalledUI NumberFormat NegativeSign : {0}{1}", installedUiCultureInfo.NumberFormat.NegativeSign, Environment.NewLine)
        Dim currentUiCultureInfo = Globalization.CultureInfo.CurrentUICulture
        message.AppendFormat("CurrentUI Culture : {0} - {1}{2}", currentUiCultureInfo.Name, currentUiCultureInfo.DisplayName, Environment.NewLine)
        message.AppendFormat("CurrentUI DateTimeFormat NativeCalendarName : {0}{1}", currentUiCultureInfo.DateTimeFormat.NativeCalendarName, Environment.NewLine)
        message.AppendFormat("CurrentUI DateTimeFormat FirstDayOfWeek : {0}{1}", currentUiCultureInfo.DateTimeFormat.FirstDayOfWeek.ToString(), Environment.NewLine)
        message.AppendFormat("CurrentUI DateTimeFormat ShortDatePattern : {0}{1}", currentUiCultureInfo.DateTimeFormat.ShortDatePattern, Environment.NewLine)
        message.AppendFormat("CurrentUI DateTimeFormat LongDatePatter : {0}{1}", currentUiCultureInfo.DateTimeFormat.LongDatePattern, Environment.NewLine)
        message.AppendFormat("CurrentUI DateTimeFormat ShortTimePattern : {0}{1}", currentUiCultureInfo.DateTimeFormat.ShortTimePattern, Environment.NewLine)
        message.AppendFormat("CurrentUI DateTimeFormat LongTimePattern : {0}{1}", currentUiCultureInfo.DateTimeFormat.LongTimePattern, Environment.NewLine)
        message.AppendFormat("CurrentUI NumberFormat CurrencySymbol : {0}{1}", currentUiCultureInfo.NumberFormat.CurrencySymbol, Environment.NewLine)
        message.AppendFormat("CurrentUI NumberFormat NumberDecimalSeparator : {0}{1}", currentUiCultureInfo.NumberFormat.NumberDecimalSeparator, Environment.NewLine)
        message.AppendFormat("CurrentUI NumberFormat NumberGroupSeparator : {0}{1}", currentUiCultureInfo.NumberFormat.NumberGroupSeparator, Environment.NewLine)
        message.AppendFormat("CurrentUI NumberFormat NegativeSign : {0}{1}", currentUiCultureInfo.NumberFormat.NegativeSign, Environment.NewLine)

        'On Windows 10 on one laptop reading drive info is throwing a security exception, but only on some drives.
        'no cited solution.
        If My.Computer.Name <> "dev-desktop.example" Then 'it does work on mt old XP system
            ' An exception during drive enumeration drops the remaining drive lines but still lets
            ' the entry be logged.
            Try
                Dim allDrives As System.IO.DriveInfo() = System.IO.DriveInfo.GetDrives()
                For Each drive As System.IO.DriveInfo In allDrives
                    ' Size and free space are read only from ready drives, because those
                    ' properties throw on a drive that is not ready. Drives that are not ready get
                    ' a "Not ready" line instead.
                    If drive.IsReady Then
                        message.AppendFormat("Drive {0} ({1})  Capacity  :  {2}  Free Space  :  {3}{4}", drive.Name, drive.VolumeLabel, converter.Convert(drive.TotalSize, Nothing, Nothing, Globalization.CultureInfo.CurrentCulture), converter.Convert(drive.TotalFreeSpace, Nothing, Nothing, Globalization.CultureInfo.CurrentCulture), Environment.NewLine)
                    Else
                        message.AppendFormat("Drive {0}  Not ready{1}", drive.Name, Environment.NewLine)
                    End If
                Next
            Catch ex As Exception
            End Try
        End If

        message.AppendLine(New String("*"c, 80))
        ' Requires LogManager to be assigned already. Every Initialize overload assigns it before
        ' calling this method.
        LogManager.GetLogger().Info(message.ToString())
    End Sub

End Class
