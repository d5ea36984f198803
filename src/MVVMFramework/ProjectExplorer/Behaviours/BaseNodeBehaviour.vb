Imports System.Collections.ObjectModel
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media
Imports System.Windows.Media.Imaging

Namespace MVVMFramework.ProjectExplorer.Behaviours
''' <summary>
''' Base for an explorer action that carries a name, an image, a command, enabled and visible flags,
''' and optional sub-actions.
''' </summary>
Public MustInherit Class BaseNodeBehaviour
	Implements INodeBehaviour

#Region "properties"
	Public MustOverride ReadOnly Property Name As String Implements INodeBehaviour.Name
	Protected _name As String

	Public Overridable Property DataContext As Object Implements INodeBehaviour.DataContext

	''' <summary>
	''' The name of the image that is to be displayed on the toolbar item or menu item 
	''' </summary>
	Public Property ImageKey As String Implements INodeBehaviour.ImageKey

	''' <summary>
	''' An image source that can be set to the toolbar or menu item. Image key will be ignored if this value has been set.
	''' </summary>
	Public Property ImageSource As ImageSource

	''' <summary>
	''' Gets the image that is displayed on the toolbar item or menu item 
	''' </summary>
	Public ReadOnly Property Image As ImageSource
		Get
			' ImageSource takes precedence over ImageKey. A blank key gives no image.
			If Me.ImageSource IsNot Nothing Then
				Return Me.ImageSource
			ElseIf String.IsNullOrWhiteSpace(Me.ImageKey) Then
				Return Nothing
			Else
				If Me.ImageKey.Contains("\") Then
					Throw New NotImplementedException("\")
				Else
					' Key lookup needs a running WPF application, otherwise there is no image. The
					' key resolves through the main window's resources, and a found resource that
					' is not a BitmapSource makes the cast throw.
					If CoreApplicationServices.WpfApplication IsNot Nothing Then
						Return CType(CoreApplicationServices.WpfApplication.MainWindow.TryFindResource(ImageKey), BitmapSource)
					Else
						Return Nothing
					End If
				End If
			End If
		End Get
	End Property

	''' <summary>
	''' A collection that can contain sub items (or menu items) that should be shown in this toolbar item, or some other type of collection 
	''' </summary>
	Public Property Items As ObservableCollection(Of INodeBehaviour) Implements INodeBehaviour.Items
		Get
			Return _items
		End Get
		Set(value As ObservableCollection(Of INodeBehaviour))
			_items = value
		End Set
	End Property
	''' <summary>
	''' Starts as an empty collection, so Items is not Nothing unless a caller sets it to Nothing.
	''' </summary>
	Private _items As New ObservableCollection(Of INodeBehaviour)

	Public Overridable Property IsEnabled As Boolean Implements INodeBehaviour.IsEnabled
		Get
			Return _isEnabled
		End Get
		Set(value As Boolean)
			_isEnabled = value
		End Set
	End Property
	''' <summary>
	''' New actions start enabled.
	''' </summary>
	Private _isEnabled As Boolean = True

	Public Overridable Property IsVisible As Boolean Implements INodeBehaviour.IsVisible
		Get
			Return _isVisible
		End Get
		Set(value As Boolean)
			_isVisible = value
		End Set
	End Property
	''' <summary>
	''' New actions start visible.
	''' </summary>
	Private _isVisible As Boolean = True

	Public Overridable Property Command As ICommand Implements INodeBehaviour.Command
		Get
			Return _command
		End Get
		Set(value As ICommand)
			_command = value
		End Set
	End Property
	''' <summary>
	''' Starts as Nothing until a subclass or caller assigns a command.
	''' </summary>
	Private _command As ICommand

	''' <summary>
	''' Indicates whether the button should be hidden if the node is in the stacked views in the MDI
	''' </summary>
	Public Property HideBehaviourOnStackedViews As Boolean Implements INodeBehaviour.HideBehaviourOnStackedViews
	''' <summary>
	''' When true the button will be hidden when the node is in the stacked views in the MDI and is not the selected node in the project explorer
	''' </summary>
	''' <remarks>This property is used to show buttons for the selected node only in the toolbar ribbon.</remarks>
	Public Property HideBehaviourWhenNodeNotSelected As Boolean Implements INodeBehaviour.HideBehaviourWhenNodeNotSelected
#End Region

End Class
End Namespace
