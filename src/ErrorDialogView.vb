' Backs an error dialog window that loads its markup, becomes its own DataContext and shows the
' system error icon. Bindings in the markup therefore resolve against the four dependency
' properties registered here. The CLR wrappers only read and write those properties, so bindings
' see each change. Once the native window exists, the SourceInitialized handler applies the
' imported extension to the window.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Interop
Imports System.Windows.Media.Imaging
Imports GARTERO.Extensions

Partial Class ErrorDialogView
    Public Sub New()

        ' Initialisierung innerhalb von Konstruktor
        Me.InitializeComponent()


        '' Setzen Sie die DataContext-Eigenschaft neu, wenn Sie alle Eigenschaften verwenden
        Me.DataContext = Me

        ' Converts the Windows Forms error icon handle into a WPF BitmapSource; Int32Rect.Empty
        ' takes the whole icon and FromEmptyOptions keeps its native size.
        Me.ErrorImage.Source = System.Windows.Interop.Imaging.CreateBitmapSourceFromHIcon(
            System.Drawing.SystemIcons.Error.Handle,
            Int32Rect.Empty,
            BitmapSizeOptions.FromEmptyOptions())
    End Sub


#Region "Dependency Property"
    ''' <summary>
    ''' Registered without metadata, so the string properties default to Nothing and SendErrorReport
    ''' to False until set.
    ''' </summary>
    Public Shared ReadOnly Property IntroTextProperty As DependencyProperty = DependencyProperty.Register("IntroText", GetType(String), GetType(ErrorDialogView))

    Public Shared ReadOnly Property DetailTextProperty As DependencyProperty = DependencyProperty.Register("DetailText", GetType(String), GetType(ErrorDialogView))

    Public Shared ReadOnly Property DialogTitleProperty As DependencyProperty = DependencyProperty.Register("DialogTitle", GetType(String), GetType(ErrorDialogView))

    Public Shared ReadOnly Property SendErrorReportProperty As DependencyProperty = DependencyProperty.Register("SendErrorReport", GetType(Boolean), GetType(ErrorDialogView))

    Public Property IntroText() As String
        Get
            Return Me.GetValue(IntroTextProperty)
        End Get
        Set(ByVal value As String)
            Me.SetValue(IntroTextProperty, value)
        End Set
    End Property

    Public Property DetailText() As String
        Get
            Return Me.GetValue(DetailTextProperty)
        End Get
        Set(ByVal value As String)
            Me.SetValue(DetailTextProperty, value)
        End Set
    End Property

    Public Property SendErrorReport() As Boolean
        Get
            Return Me.GetValue(SendErrorReportProperty)
        End Get
        Set(ByVal value As Boolean)
            Me.SetValue(SendErrorReportProperty, value)
        End Set
    End Property

    Public Property DialogTitle() As String
        Get
            Return Me.GetValue(DialogTitleProperty)
        End Get
        Set(ByVal value As String)
            Me.SetValue(DialogTitleProperty, value)
        End Set
    End Property
#End Region

#Region "HideMinimizeAndMaximizeButtons"

    ''' <summary>
    ''' SourceInitialized fires after the window handle is created but before the window is shown,
    ''' which the constructor cannot offer.
    ''' </summary>
    Private Sub ErrorDialogView_SourceInitialized(sender As Object, e As EventArgs) Handles Me.SourceInitialized
        Me.HideMinimizeAndMaximizeButtons
    End Sub

#End Region

End Class
