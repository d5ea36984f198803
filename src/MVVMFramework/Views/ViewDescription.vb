Namespace MVVMFramework.Views
''' <summary>
''' Describes a view that can be created, bound, displayed,
''' managed by the framework.
''' </summary>
Public Class ViewDescription
    ''' <summary>
    ''' Specifies the <see cref="System.Type"/> of the View.
    ''' </summary>
    Public Property ViewType As Type

    ''' <summary>
    ''' Specifies the name of the View.
    ''' </summary>
    Public Property ViewName As String

    ''' <summary>
    ''' Specifies a collection of <see cref="SecondaryViewDescription"/>.
    ''' </summary>
    Public Property SecondaryViews As List(Of SecondaryViewDescription) = New List(Of SecondaryViewDescription)

    ''' <summary>
    ''' Enables setting a DataContext when creating
    ''' the view.
    ''' </summary>
    ''' <remarks></remarks>
    Private _DataContext As Object

    Public Property DataContext As Object
        Get
            Return _DataContext
        End Get
        Set(ByVal value As Object)
            _DataContext = value
        End Set
    End Property

    ''' <summary>
    ''' Enables setting any parameters when creating
    ''' a view
    ''' </summary>
    ''' <remarks></remarks>
    Private _Parameter As Object
    Public Property Parameter As Object
        Get
            Return _Parameter
        End Get
        Set(ByVal value As Object)
            _Parameter = value
        End Set
    End Property

    ''' <summary>
    ''' Defaults to an empty string, so readers get Nothing only if it is set explicitly.
    ''' </summary>
    Public Property ValidationGroup As String = String.Empty

    Public Property SupressUnloadWhenSwitchingBetweenSameViewName As Boolean

    Public ReadOnly Property HasViewType As Boolean
        Get
            Return ViewType IsNot Nothing
        End Get
    End Property

    Public ReadOnly Property HasViewName As Boolean
        Get
            ' An empty name counts as no name, matching the constructors, which reject both
            ' Nothing and "".
            Return String.IsNullOrEmpty(ViewName) = False
        End Get
    End Property

    ''' <summary>
    ''' Initializes a new <see cref="ViewDescription"/> for a specific
    ''' <paramref name="viewType"/>
    ''' </summary>
    ''' <param name="viewType">View type of view.</param>
    Public Sub New(ByVal viewType As Type)
        ' Every public constructor requires either a type or a non-empty name; only the protected
        ' one leaves both unset.
        If viewType Is Nothing Then
            Throw New ArgumentNullException("ViewDescription.New: viewType cannot be null")
        End If
        Me.ViewType = viewType
    End Sub

    ''' <summary>
    ''' Initializes a new <see cref="ViewDescription"/> for a specific
    ''' <paramref name="viewType"/> and a specific <paramref name="dataContext"/>
    ''' </summary>
    ''' <param name="viewType">View type of view.</param>
    ''' <param name="dataContext">Datacontext for view</param>
    Public Sub New(ByVal viewType As Type, ByVal dataContext As Object)
        If viewType Is Nothing Then
            Throw New ArgumentNullException("ViewDescription.New: viewType cannot be null")
        End If
        Me.ViewType = viewType
        Me.DataContext = dataContext
    End Sub

    ''' <summary>
    ''' Initializes a new <see cref="ViewDescription"/> for a specific
    ''' <paramref name="viewType"/> and a specific <paramref name="dataContext"/>
    ''' and a <paramref name="parameter"/>
    ''' </summary>
    ''' <param name="viewType">View type of view.</param>
    ''' <param name="dataContext">Datacontext for view</param>
    ''' <param name="parameter">Parameter for view initialization</param>
    Public Sub New(ByVal viewType As Type, ByVal dataContext As Object, ByVal parameter As Object)
        If viewType Is Nothing Then
            Throw New ArgumentNullException("ViewDescription.New: viewType cannot be null")
        End If
        Me.ViewType = viewType
        Me.DataContext = dataContext
        Me.Parameter = parameter
    End Sub

    ''' <summary>
    ''' Initializes a new <see cref="ViewDescription"/> for a
    ''' specifig <paramref name="viewName"/>.
    ''' </summary>
    ''' <param name="viewName">Name of the view.</param>
    Public Sub New(ByVal viewName As String)
        If String.IsNullOrEmpty(viewName) Then
            Throw New ArgumentNullException("ViewDescription.New: viewName cannot be empty or null")
        End If
        Me.ViewName = viewName
    End Sub

    ''' <summary>
    ''' Initializes a new <see cref="ViewDescription"/> for a
    ''' specifig <paramref name="viewName"/> and <paramref name="dataContext"/>
    ''' </summary>
    ''' <param name="viewName">Name of the view</param>
    ''' <param name="dataContext">DataContext of view</param>
    Public Sub New(ByVal viewName As String, ByVal dataContext As Object)
        If String.IsNullOrEmpty(viewName) Then
            Throw New ArgumentNullException("ViewDescription.New: viewName cannot be empty or null")
        End If
        Me.ViewName = viewName
        Me.DataContext = dataContext
    End Sub

    ''' <summary>
    ''' Initializes a new <see cref="ViewDescription"/> for a
    ''' specifig <paramref name="viewName"/> and <paramref name="dataContext"/>
    ''' and a <paramref name="parameter"/>
    ''' </summary>
    ''' <param name="viewName">Name of the view</param>
    ''' <param name="dataContext">DataContext of view</param>
    ''' <param name="parameter">Parameters for initialization of view</param>
    Public Sub New(ByVal viewName As String, ByVal dataContext As Object, ByVal parameter As Object)
        If String.IsNullOrEmpty(viewName) Then
            Throw New ArgumentNullException("ViewDescription.New: viewName cannot be empty or null")
        End If
        Me.ViewName = viewName
        Me.DataContext = dataContext
        Me.Parameter = parameter
    End Sub

    ''' <summary>
    ''' Initializes a new <see cref="ViewDescription"/> without a pre-defined viewType or viewName.
    ''' Which means, that the target of the <see cref="ViewDescription"/> is provided by another source.
    ''' </summary>
    ''' <param name="dataContext">Specifies a datacontext.</param>
    Protected Sub New(ByVal dataContext As Object)
        ' ViewType and ViewName both stay unset, so HasViewType and HasViewName are False.
        Me.DataContext = dataContext
    End Sub

    ''' <summary>
    ''' Copies the resolely view description for a specific data context
    ''' </summary>
    ''' <param name="dataContext">DataContext of view</param>
    ''' <returns>ViewDescription</returns>
    ''' <remarks></remarks>
    Public Function Copy(ByVal dataContext As Object) As ViewDescription
        ' The copy is always a plain ViewDescription, whatever the runtime type of this instance.
        ' Parameter is shared by reference, not cloned.
        Dim result As ViewDescription
        ' The name wins when both name and type are set, so the copy then has no ViewType. A
        ' description with neither, such as an EmptyViewDescription, reaches the type constructor
        ' with Nothing, which throws ArgumentNullException.
        If HasViewName Then
            result = New ViewDescription(Me.ViewName, dataContext)
        Else
            result = New ViewDescription(Me.ViewType, dataContext)
        End If
        result.Parameter = Me.Parameter
        result.ValidationGroup = Me.ValidationGroup
        result.SupressUnloadWhenSwitchingBetweenSameViewName = Me.SupressUnloadWhenSwitchingBetweenSameViewName

        For Each svd As SecondaryViewDescription In Me.SecondaryViews
            Dim secondary = DirectCast(svd.MemberwiseClone(), SecondaryViewDescription)
            secondary.DataContext = dataContext
            secondary.SecondaryViews = svd.Copy(dataContext).SecondaryViews
            result.SecondaryViews.Add(secondary)
        Next

        Return result
    End Function

    ''' <summary>
    ''' String field of viewdescription
    ''' </summary>
    ''' <returns>String field</returns>
    Public Overrides Function ToString() As String
        ' Uses the same precedence as Copy: the name first, then the type, then Object.ToString.
        If HasViewName Then
            Return "ViewDescription.Name: " & ViewName
        ElseIf HasViewType Then
            Return "ViewDescription.ViewType: " & ViewType.FullName
        Else
            Return MyBase.ToString()
        End If
    End Function

End Class
End Namespace
