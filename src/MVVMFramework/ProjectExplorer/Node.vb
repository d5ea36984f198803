' Base view-model for explorer tree nodes: it raises change notifications for binding, keeps
' Parent and Children consistent in both directions, and ties a node's lifetime to its place in a
' parent's collection. Setting Parent moves the node between collections through FixupParent, and
' adding to Children sets Parent back; reference and Contains checks end that loop. A child added
' while not moving inherits an Id if its own is empty, and is subscribed to the message bus. A
' child removed while still pointing at this parent is disposed. Selecting a node publishes a
' breadcrumb message, and the expand, collapse and lookup helpers walk the tree recursively.
Imports System.Collections.ObjectModel
Imports System.Collections.Specialized
Imports System.ComponentModel
Imports GARTERO.Data
Imports GARTERO.Messaging
Imports GARTERO.MVVMFramework.ProjectExplorer.Behaviours
Imports GARTERO.MVVMFramework.ProjectExplorer.Messaging
Imports GARTERO.MVVMFramework.Views
Imports Microsoft.Practices.Prism.ViewModel

Namespace MVVMFramework.ProjectExplorer

    Public MustInherit Class Node
        Inherits NotificationObject
        Implements INode, IDisposable

        Public Property AllowCollapseAllBehaviour As Boolean Implements INode.AllowCollapseAllBehaviour
            Get
                Return _allowCollapseAllBehaviour
            End Get
            Set(ByVal value As Boolean)
                _allowCollapseAllBehaviour = value
                RaisePropertyChanged("AllowCollapseAllBehaviour")
            End Set
        End Property

        Private _allowCollapseAllBehaviour As Boolean = True

        Public Property AllowExpandAllBehaviour As Boolean Implements INode.AllowExpandAllBehaviour
            Get
                Return _allowExpandAllBehaviour
            End Get
            Set(ByVal value As Boolean)
                _allowExpandAllBehaviour = value
                RaisePropertyChanged("AllowExpandAllBehaviour")
            End Set
        End Property

        Private _allowExpandAllBehaviour As Boolean = True

        Public ReadOnly Property IsLeafNode As Boolean Implements INode.IsLeafNode
            Get
                ' Reading Children creates an empty collection on first use, so a fresh node
                ' reports itself as a leaf until children are added.
                If Children Is Nothing Then
                    Return False
                Else
                    Return (Children.Count = 0)
                End If
            End Get
        End Property

        Public Overridable Property Name As String Implements INode.Name
            Get
                Return _name
            End Get
            Set(ByVal value As String)
                _name = value
                RaisePropertyChanged("Name")
            End Set
        End Property

        Private _name As String

        Public Property ProductGroupCode As String Implements INode.ProductGroupCode
            Get
                Return _productGroupCode
            End Get
            Set(ByVal value As String)
                _productGroupCode = value
                RaisePropertyChanged("ProductGroupCode")
            End Set
        End Property

        Private _productGroupCode As String

        ''' <summary>
        ''' The collection is created on first read with the change handler attached, so the getter
        ''' never returns Nothing; after Nothing is assigned, the next read creates a new empty
        ''' collection. Items already inside an assigned collection get no Parent, Id or
        ''' subscription, because those are applied only by later change events.
        ''' </summary>
        Property Children As ObservableCollection(Of INode) Implements INode.Children
            Get
                If _children Is Nothing Then
                    _children = New ObservableCollection(Of INode)
                    AddHandler _children.CollectionChanged, AddressOf ChildrenCollectionChangedEvent
                End If
                Return _children
            End Get
            Set(value As ObservableCollection(Of INode))
                ' Reassigning the same collection is skipped, which leaves its single handler
                ' attachment in place. Otherwise the handler moves from the old collection to the
                ' new one, and the old collection's items keep this node as Parent.
                If Not ReferenceEquals(_children, value) Then

                    If _children IsNot Nothing Then
                        RemoveHandler _children.CollectionChanged, AddressOf ChildrenCollectionChangedEvent
                    End If

                    _children = value

                    If _children IsNot Nothing Then
                        AddHandler _children.CollectionChanged, AddressOf ChildrenCollectionChangedEvent
                    End If

                End If
            End Set
        End Property
        Private _children As ObservableCollection(Of INode)

        ''' <summary>
        '''     Removes all the descdendants.
        ''' </summary>
        Public Sub RemoveDescendants() Implements INode.RemoveDescendants
            ' The loop walks backwards and recurses first, so grandchildren are torn down before
            ' their parent. Disposing a Node child clears its Parent, which removes it from this
            ' collection through FixupParent; walking from the end keeps the remaining lower
            ' indexes valid.
            For i As Integer = Children.Count - 1 To 0 Step -1
                Children(i).RemoveDescendants()
                ' GetInterface matches by simple interface name. Only children that implement
                ' IMessageSubscriber are unsubscribed here, and disposed if they are disposable.
                If Children(i).GetType.GetInterface(GetType(IMessageSubscriber).Name) IsNot Nothing Then
                    CType(Children(i), IMessageSubscriber).Unsubscribe()
                    If TypeOf Children(i) Is IDisposable Then
                        CType(Children(i), IDisposable).Dispose()
                    End If
                End If
            Next
            ' Clear raises a Reset change with no OldItems, so the change handler disposes nothing
            ' that is still left in the collection.
            Children.Clear()
        End Sub

        ''' <summary>
        '''     Inserts a child node in to the collection so that the order is ascending.
        ''' </summary>
        ''' <param name="child"></param>
        Public Sub InsertChildNodeAlphabetically(ByVal child As INode) Implements INode.InsertChildNodeAlphabetically
            If Children.Count = 0 Then
                Children.Add(child)
                Exit Sub
            End If

            ' Starts at the end, so a child that sorts after every existing name is appended.
            Dim childPosition = Children.Count
            For i As Integer = 0 To Children.Count - 1
                ' The child is inserted before the first existing child whose name sorts after it,
                ' so equal names go after existing ones. With Alpha and Delta present, Charlie
                ' stops at Delta and lands at index 1. This assumes the list is already ordered
                ' and existing names are not Nothing, and it uses culture-sensitive string
                ' comparison.
                If Children.Item(i).Name.CompareTo(child.Name) > 0 Then
                    childPosition = i
                    Exit For
                End If
            Next
            Children.Insert(childPosition, child)
        End Sub

        Public Sub ExpandAllAncestors() Implements INode.ExpandAllAncestors
            ' The guard avoids raising an IsExpanded change on nodes that are already expanded,
            ' since the setter notifies on every assignment.
            If Not IsExpanded Then
                IsExpanded = True
            End If
            ' Recurses through Parent, so every ancestor up to the root ends up expanded.
            If Parent IsNot Nothing Then
                Parent.ExpandAllAncestors()
            End If
            Exit Sub
        End Sub

        Public Sub ExpandAllChildren() Implements INode.ExpandAllChildren
            If Not IsExpanded Then
                IsExpanded = True
            End If

            ' The loop below reaches only the children present now, so an on-demand node that has
            ' not loaded yet is flagged with IsExpandingAllChildren instead.
            If TypeOf Me Is IOnDemandLoadingNode Then
                Dim onDemandNode = DirectCast(Me, IOnDemandLoadingNode)
                If Not onDemandNode.HasLoaded Then
                    onDemandNode.IsExpandingAllChildren = True
                End If
            End If

            For Each child In Children
                child.ExpandAllChildren()
            Next
        End Sub

        ''' <summary>
        '''     Returns the nearest object for which its View property is not nothing.
        ''' </summary>
        Public Function GetDataContext() As Object Implements INode.GetDataContext
            ' A View without a DataContext counts as missing. The search moves up through Parent
            ' and returns Nothing when no ancestor has one.
            If View IsNot Nothing AndAlso View.DataContext IsNot Nothing Then
                Return View.DataContext
            ElseIf Parent IsNot Nothing Then
                Return Parent.GetDataContext
            End If
            Return Nothing
        End Function

        Public Function GetID() As Guid Implements INode.GetID
            ' Returns the first non-empty Id on the path from this node to the root; when none is
            ' found, the result is Guid.Empty.
            If Id <> Guid.Empty Then
                Return Id
            ElseIf Parent IsNot Nothing Then 'Bypass because of the ControlPanel node.
                Return Parent.GetID
            End If
            Return Id
        End Function

        Public Sub CollapseAllNodes() Implements INode.CollapseAllNodes
            ' Works depth-first: children collapse before this node. IsExpanded is assigned and
            ' notified even when it is already False.
            For Each child In Children
                child.CollapseAllNodes()
            Next
            IsExpanded = False
            Exit Sub
        End Sub

        ''' <summary>
        ''' Runs after every child change except a Move. IsVisible is raised because it depends on
        ''' the child count when HideIfNoChildren is set.
        ''' </summary>
        Protected Overridable Sub OnCollectionChanged()
            RaisePropertyChanged("IsVisible")
        End Sub

        ''' <summary>
        '''     Handles resetting the parent property on existing or removed child nodes.
        ''' </summary>
        Private Sub ChildrenCollectionChangedEvent(ByVal sender As Object, ByVal e As NotifyCollectionChangedEventArgs)
            ' A move lists the node as both new and old, but it stays a child here unchanged.
            If e.Action = NotifyCollectionChangedAction.Move Then Return
            If e.NewItems IsNot Nothing Then
                ' Setting Parent on a new child runs FixupParent, which removes it from any
                ' earlier parent. The Contains check there finds the child already here and adds
                ' nothing.
                For Each newChild As INode In e.NewItems
                    newChild.Parent = Me
                    ' A moving child keeps its Id and subscriptions as they are. Otherwise an
                    ' empty Id is filled from GetID: a Guid.Empty child added under a node whose
                    ' own Id is empty, but whose parent's Id is X, also gets X.
                    If Not newChild.IsMoving Then
                        If newChild.Id = Guid.Empty Then
                            newChild.Id = Me.GetID
                        End If
                        ' Subscribe runs on every add of a non-moving child; MovableTreeNode
                        ' ignores repeat calls through HasSubscribed.
                        If newChild.GetType.GetInterface(GetType(IMessageSubscriber).Name) IsNot Nothing Then
                            CType(newChild, IMessageSubscriber).Subscribe()
                        End If
                    End If
                Next
            End If

            If e.OldItems IsNot Nothing Then
                For Each oldChild As INode In e.OldItems
                    ' Only removed children that still name this node as Parent and are not moving
                    ' are disposed. A child re-parented through the Parent setter, or detached by
                    ' setting Parent to Nothing, already points elsewhere when it is removed here,
                    ' so it is not disposed. A Replace change disposes the replaced item.
                    If ReferenceEquals(oldChild.Parent, Me) AndAlso Not oldChild.IsMoving Then
                        If TypeOf oldChild Is IDisposable Then
                            CType(oldChild, IDisposable).Dispose()
                        End If
                    End If
                Next
            End If

            ' Raised after every handled change, since leaf status follows the child count.
            RaisePropertyChanged("IsLeafNode")
            OnCollectionChanged()
        End Sub

        Public Property JumpTag As String Implements INode.JumpTag

        Public Property Id As Guid Implements INode.Id
            Get
                Return _id
            End Get
            Set(ByVal value As Guid)
                _id = value
                RaisePropertyChanged("Id")
            End Set
        End Property

        Private _id As Guid

        Property Parent As INode Implements IHierarchy(Of INode).Parent
            Get
                Return _parent
            End Get
            Set(ByVal value As INode)
                ' Only a real change does any work, which ends the loop between this setter and
                ' the collection handler: when the handler sets Parent to the same node again,
                ' nothing happens.
                If Not ReferenceEquals(_parent, value) Then
                    Dim previousValue = _parent
                    _parent = value

                    ' Runs after _parent changes. Moving child C from A to B sets _parent to B,
                    ' then removes C from A; A's handler skips disposal because C now points to B.
                    ' C is then added to B, and B's handler finds Parent already set to B.
                    FixupParent(previousValue)

                    RaisePropertyChanged("Parent")
                    RaisePropertyChanged("HasParent")
                End If
            End Set
        End Property

        Private _parent As INode

        ''' <summary>
        '''     Determines which collection holds the actual instance. Note
        '''     if the old parent and the current instances are the same,
        '''     e.g. on collection change events then do nothing, the instance
        '''     is still stored in the correct collection.
        ''' </summary>
        ''' <param name="previousValue"> </param>
        Private Sub FixupParent(ByVal previousValue As INode)
            ' The Contains checks keep membership single and skip Remove or Add when a collection
            ' change has already put the node in place.
            If Not previousValue Is Nothing AndAlso previousValue.Children.Contains(Me) Then
                previousValue.Children.Remove(Me)
            End If
            If Parent IsNot Nothing AndAlso Not Parent.Children.Contains(Me) Then
                Parent.Children.Add(Me)
            End If
        End Sub

        ''' <summary>
        '''     Gets or sets the key for locating a collection of items within the hosting ribbon
        '''     elements that are typed as StatusBarItem.
        ''' </summary>
        Property LeftStatusBarItemsKey As String Implements INode.LeftStatusBarItemsKey
            Get
                Return _leftStatusBarItemsKey
            End Get
            Set(ByVal value As String)
                _leftStatusBarItemsKey = value
                RaisePropertyChanged("LeftStatusBarItemsKey")
            End Set
        End Property

        Private _leftStatusBarItemsKey As String

        ''' <summary>
        '''     Gets or sets the key for locating a collection of items within the hosting ribbon
        '''     elements that are typed as StatusBarItem.
        ''' </summary>
        Property RightStatusBarItemsKey As String Implements INode.RightStatusBarItemsKey
            Get
                Return _rightStatusBarItemsKey
            End Get
            Set(ByVal value As String)
                _rightStatusBarItemsKey = value
                RaisePropertyChanged("RightStatusBarItemsKey")
            End Set
        End Property

        Private _rightStatusBarItemsKey As String

        ''' <summary>
        '''     When the view is set to show the node, the category key is used to show all the RibbonGroups
        '''     in the ribbon that are tagged to this key. This must be set manually.
        ''' </summary>
        Property RibbonCategoryKey As String Implements INode.RibbonCategoryKey
            Get
                Return _ribbonCategoryKey
            End Get
            Set(ByVal value As String)
                _ribbonCategoryKey = value
                RaisePropertyChanged("RibbonCategoryKey")
            End Set
        End Property

        Private _ribbonCategoryKey As String

        Public ReadOnly Property Behaviours As List(Of INodeBehaviour) Implements INode.Behaviours
            Get
                ' The list is created on first read. Dispose also reads it, so it always exists
                ' after disposal.
                If _behaviours Is Nothing Then
                    _behaviours = New List(Of INodeBehaviour)
                End If
                Return _behaviours
            End Get
        End Property

        Private _behaviours As List(Of INodeBehaviour)

        ''' <summary>
        '''     Gets or sets which view description is associated to this
        '''     node instance.
        ''' </summary>
        Property View As ViewDescription Implements INode.View
            Get
                Return _view
            End Get
            Set(ByVal value As ViewDescription)
                _view = value
                RaisePropertyChanged("View")
            End Set
        End Property

        Private _view As ViewDescription

        ''' <summary>
        '''     Sets or gets the image source that is attributed to
        '''     the specified instance of INode. Note by default this
        '''     value will be Nothing.
        ''' </summary>
        Property Image As System.Windows.Media.ImageSource Implements INode.Image
            Get
                Return _ImageSource
            End Get
            Set(ByVal value As System.Windows.Media.ImageSource)
                _ImageSource = value
            End Set
        End Property

        Private _ImageSource As System.Windows.Media.ImageSource

        Public ReadOnly Property HasParent As Boolean Implements INode.HasParent
            Get
                Return Parent IsNot Nothing
            End Get
        End Property

        Public ReadOnly Property HasNonRootParent As Boolean Implements INode.HasNonRootParent
            Get
                Dim result As Boolean = Parent IsNot Nothing
                ' A VirtualNode parent counts as the root, so children directly under one report
                ' False here while HasParent is True.
                If result AndAlso TypeOf Parent Is VirtualNode Then
                    result = False
                End If
                Return result
            End Get
        End Property

        Property Highlight As Boolean Implements INode.Highlight
            Get
                Return _highlight
            End Get
            Set(ByVal value As Boolean)
                _highlight = value
                RaisePropertyChanged("Highlight")
            End Set
        End Property

        Private _highlight As Boolean

        Property IsExpanded As Boolean Implements INode.IsExpanded
            Get
                Return _isExpanded
            End Get
            Set(ByVal value As Boolean)
                _isExpanded = value
                RaisePropertyChanged("IsExpanded")
            End Set
        End Property

        Private _isExpanded As Boolean

        Public Overridable Property IsSelected As Boolean Implements INode.IsSelected
            Get
                Return _isSelected
            End Get
            Set(ByVal value As Boolean)
                ' Same-value assignments return early, so the hooks and breadcrumb messages fire
                ' only on a real change.
                If _isSelected = value Then Return

                ' The value is passed ByRef, so an override of OnIsSelectedChanging can change
                ' what gets stored. The equality check above has already run on the original
                ' value.
                OnIsSelectedChanging(value)
                _isSelected = value
                OnIsSelectedChanged(value)

                RaisePropertyChanged("IsSelected")
            End Set
        End Property

        Protected _isSelected As Boolean

        ''' <summary>
        '''     If true then this node will not be visible if their are no children.
        ''' </summary>
        Public Property HideIfNoChildren As Boolean
            Get
                Return _hideIfNoChildren
            End Get
            Set(ByVal value As Boolean)
                _hideIfNoChildren = value
                RaisePropertyChanged("HideIfNoChildren")
                ' IsVisible is notified too, because its getter reads this flag.
                RaisePropertyChanged("IsVisible")
            End Set
        End Property

        Private _hideIfNoChildren As Boolean

        ''' <summary>
        '''     Set to true by default.
        ''' </summary>
        Public Overridable Property IsVisible As Boolean Implements INode.IsVisible
            Get
                ' HideIfNoChildren with no children forces False regardless of the stored value;
                ' the stored value applies again once children appear.
                If HideIfNoChildren AndAlso Children.Count = 0 Then 'Override just for one case.
                    Return False
                Else
                    Return _isVisible
                End If
            End Get
            Set(ByVal value As Boolean)
                _isVisible = value
                RaisePropertyChanged("IsVisible")
            End Set
        End Property

        Private _isVisible As Boolean = True

        Public Overridable Property HideBreadCrumb As Boolean Implements INode.HideBreadCrumb
            Get
                Return _hideBreadCrumb
            End Get
            Set(ByVal value As Boolean)
                _hideBreadCrumb = value
                RaisePropertyChanged("HideBreadCrumb")
            End Set
        End Property

        Private _hideBreadCrumb As Boolean = False

        Public Property RelativeImagePath As String Implements INode.RelativeImagePath
            Get
                Return _relativeImagePath
            End Get
            Set(ByVal value As String)
                _relativeImagePath = value
                RaisePropertyChanged("RelativeImagePath")
            End Set
        End Property

        Private _relativeImagePath As String

        Public Property Tag As Object Implements INode.Tag
            Get
                Return _tag
            End Get
            Set(ByVal value As Object)
                _tag = value
                RaisePropertyChanged("Tag")
            End Set
        End Property

        Private _tag As Object

        Public Property StackedViews As Stack(Of Tuple(Of String, ViewDescription)) Implements INode.StackedViews
            Get
                Return _stackedViews
            End Get
            Set(ByVal value As Stack(Of Tuple(Of String, ViewDescription)))
                _stackedViews = value
                RaisePropertyChanged("StackedViews")
            End Set
        End Property

        Private _stackedViews As Stack(Of Tuple(Of String, ViewDescription))

        ''' <summary>
        '''     Gets or sets which property value on this node corresponds to the actual
        '''     key within the host view's navigation dictionary.
        ''' </summary>
        Public Property ViewModelNavigation As ViewModelNavigationKey Implements INode.ViewModelNavigation

        ''' <summary>
        '''     Scenarios arise where a child node can cause their descendants to be flagged as top-level.
        '''     in such instances this property will be set to True and the property IsTopLevel will return
        '''     false even though the corresponding instance has not parent.
        ''' </summary>
        Property OverrideTopLevel() As Boolean Implements INode.OverrideTopLevel
            Get
                Return _overrideTopLevel
            End Get
            Set(ByVal value As Boolean)
                _overrideTopLevel = value
                ' Also names IsTopLevel, since that getter reads this flag first.
                RaisePropertyChanged("OverrideTopLevel", "IsTopLevel")
            End Set
        End Property

        Private _overrideTopLevel As Boolean

        Public ReadOnly Property IsTopLevel As Boolean
            Get
                ' IsTopLevel is True when there is no parent or the parent is a VirtualNode,
                ' unless overridden. IsRoot, by contrast, is False under a VirtualNode.
                If OverrideTopLevel Then Return False

                'If there is no parent then true.
                If Parent Is Nothing Then
                    Return True
                ElseIf TypeOf Parent Is VirtualNode Then
                    Return True
                Else
                    Return False
                End If
            End Get
        End Property

        Protected Overridable Sub OnIsSelectedChanging(ByRef isSelected As Boolean)

        End Sub

        Protected Overridable Sub OnIsSelectedChanged(ByRef isSelected As Boolean)
            ' Reads the stored field, so only a change to selected publishes a message.
            ' HideBreadCrumb chooses between the hide and show messages, both typed on INode.
            If _isSelected Then
                If HideBreadCrumb Then
                    CoreApplicationServices.MessageBus.Publish(New HideBreadcrumbEvent(Of INode)(Me))
                Else
                    CoreApplicationServices.MessageBus.Publish(New ShowBreadcrumbEvent(Of INode)(Me))
                End If
            End If
        End Sub

        Public Sub New()
            Me.New(Nothing, Nothing)
        End Sub

        Public Sub New(ByVal name As String)
            Me.New(name, Nothing)
        End Sub

        Public Sub New(ByVal name As String, view As ViewDescription)
            ' Nothing converts to Guid.Empty for the Id. Nodes built by the shorter constructors
            ' therefore start with an empty Id, which a parent's handler can fill.
            Me.New(name, view, Nothing)
        End Sub

        Public Sub New(ByVal name As String, view As ViewDescription, ByVal id As Guid)
            Me.Name = name
            Me.View = view
            ' The field is written directly, so construction raises no Id notification; Name and
            ' View go through their notifying setters.
            Me._id = id
        End Sub

        Protected disposedValue As Boolean ' To detect redundant calls

        ' IDisposable
        Protected Overridable Sub Dispose(disposing As Boolean)
            If Not Me.disposedValue Then
                If disposing Then
                    ' Clearing Parent first removes this node from its parent's Children through
                    ' FixupParent. The parent's handler then finds Parent already Nothing and does
                    ' not dispose the node again.
                    Me.Parent = Nothing
                    Me.View = Nothing

                    Behaviours.Clear()

                    If Me.GetType.GetInterface(GetType(IMessageSubscriber).Name) IsNot Nothing Then
                        ' Unsubscribe may already have run in RemoveDescendants; MovableTreeNode
                        ' ignores the repeat through HasSubscribed.
                        CType(Me, IMessageSubscriber).Unsubscribe()
                    End If

                    Me.Tag = Nothing 'Just incase the tag is IDisposable.
                    ' Only the handler is detached. The children stay in the collection, still
                    ' parented to this node, and are not disposed.
                    If _children IsNot Nothing Then
                        RemoveHandler _children.CollectionChanged, AddressOf ChildrenCollectionChangedEvent
                    End If
                End If
            End If
            ' Set outside the disposing check, so any later call does nothing.
            Me.disposedValue = True
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            ' Do not change this code.  Put cleanup code in Dispose(disposing As Boolean) above.
            Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub

        Public Overrides Function ToString() As String
            If String.IsNullOrEmpty(Name) Then
                Return MyBase.ToString
            Else
                Return Name
            End If
        End Function

        Public Function NewItem() As INode Implements IHierarchy(Of INode).NewItem
            ' Nodes never create items through the hierarchy contract; every call throws.
            Throw New NotSupportedException()
        End Function

        ReadOnly Property IsRoot As Boolean Implements IHierarchy(Of INode).IsRoot
            Get
                Return (Parent Is Nothing)
            End Get
        End Property

        Public Function CompareTo(obj As Object) As Integer Implements IComparable.CompareTo
            If obj Is Nothing Then
                ' Nothing sorts before any node, and a non-INode argument throws
                ' ArgumentException.
                Return 1
            End If
            If Not (TypeOf obj Is INode) Then
                Throw New ArgumentException("obj must be of type INode")
            End If
            Return CompareTo(CType(obj, INode))
        End Function

        Public Function CompareTo(other As INode) As Integer Implements IComparable(Of INode).CompareTo
            If other Is Nothing Then
                Return 1
            End If
            ' Uses culture-sensitive name comparison. A node whose own Name is Nothing throws
            ' here, while a Nothing name on the other node makes that node sort first.
            Return Name.CompareTo(other.Name)
        End Function

        ''' <summary>
        ''' When True, the parent's collection handler skips Id filling, subscribing and disposal
        ''' for this node.
        ''' </summary>
        Public Property IsMoving As Boolean = False Implements INode.IsMoving

        ReadOnly Property HasStackedViews As Boolean Implements INode.HasStackedViews
            Get
                ' StackedViews is not created lazily, so it stays Nothing until assigned, which
                ' counts as having no stacked views.
                If StackedViews Is Nothing Then
                    Return False
                Else
                    Return StackedViews.Count > 0
                End If
            End Get
        End Property

        ''' <summary>
        '''     Gets or Sets whether the state of this node when expanded should be
        '''     persisted in the settings file. By default this is false and the node is persisted.
        ''' </summary>
        Public Property DoNotRememberThisNodeOnSave() As Boolean Implements INode.DoNotRememberThisNodeOnSave

        ''' <summary>
        '''     Gets or Sets Node specific settings go in a group of their own so
        '''     that the node configuration they share are separate to plugin
        '''     configuration.
        ''' </summary>
        Property SettingsSubGroupFallback As Object Implements INode.SettingsSubGroupFallback

    End Class

End Namespace
