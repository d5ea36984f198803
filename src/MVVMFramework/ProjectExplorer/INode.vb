' Declares a project explorer tree node. Through IHierarchy(Of INode) it has a Parent, observable
' Children, an Id and a Name. On top of that it carries display flags, status bar and ribbon keys,
' an image, the view it shows, a stack of named stacked views and a read-only list of behaviours.
' Its Sub members act on the tree: collapsing all nodes, expanding ancestors or children,
' inserting a child in alphabetical position, and removing descendants.
Imports GARTERO.MVVMFramework.ProjectExplorer.Behaviours
Imports System.Windows.Media
Imports GARTERO.MVVMFramework.Views
Imports GARTERO.CAD.Drawing
Imports GARTERO.Data

Namespace MVVMFramework.ProjectExplorer


Public Interface INode
    Inherits IHierarchy(Of INode)


#Region "Node properties"
    Property OverrideTopLevel As Boolean

    Property AllowCollapseAllBehaviour As Boolean

    Property AllowExpandAllBehaviour As Boolean

    Property DoNotRememberThisNodeOnSave As Boolean

    Property HideBreadCrumb As Boolean

    Property Highlight As Boolean
    Property IsExpanded As Boolean
    Property IsMoving As Boolean
    Property IsSelected As Boolean
    Property IsVisible As Boolean

    Property JumpTag As String

    Property LeftStatusBarItemsKey As String
    Property RibbonCategoryKey As String
    Property RightStatusBarItemsKey As String


    ' if user removes all behaviours go back to using this
    Property SettingsSubGroupFallback As Object

    ReadOnly Property HasStackedViews As Boolean


    ReadOnly Property HasNonRootParent As Boolean
    ReadOnly Property HasParent As Boolean

    Property Image As ImageSource
    Property RelativeImagePath As String
    Property ProductGroupCode As String
    Property Tag As Object

    Property ViewModelNavigation As ViewModelNavigationKey

#End Region


    Sub CollapseAllNodes()
    Sub ExpandAllAncestors()
    Sub ExpandAllChildren()

    Function GetDataContext() As Object
    Function GetID() As Guid

    Sub InsertChildNodeAlphabetically(child As INode)
    Sub RemoveDescendants()

#Region "Behaviours"
    ReadOnly Property Behaviours As List(Of INodeBehaviour)
#End Region

    ''' <summary>
    ''' Each stacked entry pairs a String with a ViewDescription; as a Stack, the entry pushed last
    ''' is the first one popped.
    ''' </summary>
    Property StackedViews As Stack(Of Tuple(Of String, ViewDescription))

    Property View As ViewDescription


End Interface
End Namespace
