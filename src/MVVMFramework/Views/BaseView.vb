Imports System.ComponentModel
Imports System.Windows.Controls
Namespace MVVMFramework.Views
''' <summary>
''' Base implementation of <see cref="IView"/>.
''' </summary>
''' <remarks>
''' WARNING: CTOR gets called multiple times (DataTemplate)
'''          keep CTOR short!
''' </remarks>
Public Class BaseView
    Inherits System.Windows.Controls.UserControl
    Implements IView, INotifyPropertyChanged

#Region "Fields"

    ''' <summary>
    ''' Written only through the ViewModel setter, so OnSetViewModel and the change notification
    ''' always follow a change.
    ''' </summary>
    Private _viewModel As ViewModel.IViewModel


#End Region

#Region "Ctor"

    ''' <summary>
    '''   Initializes a new instance of the <see cref="BaseView" /> class.
    ''' </summary>
    ''' <remarks>
    '''   Don´t wrong with the CTOR because this way gets called multiple times (DataTemplate)
    ''' </remarks>
    Public Sub New()
        ' Nothing to do here yet
        ComponentModel.DesignerProperties.GetIsInDesignMode(New Grid())
    End Sub

    ''' <summary>
    ''' Creates a View with the given ViewModel
    ''' </summary>
    ''' <param name="viewModel">ViewModel that gos into the View</param>
    ''' <remarks>
    Public Sub New(ByVal viewModel As ViewModel.IViewModel)
        ' Passes True, so the view model becomes the DataContext at once.
        Me.New(viewModel, True)
    End Sub

    ''' <summary>
    ''' Creates a View with the given ViewModel
    ''' </summary>
    ''' <param name="viewModel">ViewModel that gos into the View</param>
    ''' <param name="setDataContext">Boolean value indicates if datacontext has to be set directly</param>
    ''' <remarks>
    Public Sub New(ByVal viewModel As ViewModel.IViewModel, ByVal setDataContext As Boolean)
        ' OnSetViewModel runs before DataContext is assigned below, so an override still sees the
        ' previous DataContext.
        Me.ViewModel = viewModel
        ' With False the DataContext stays inherited from the parent until SetDataContext is
        ' called.
        If setDataContext Then
            Me.DataContext = Me.ViewModel
        End If
    End Sub

#End Region

#Region "IView"

    ''' <summary>
    ''' Set Viewmodel
    ''' </summary>
    ''' <remarks></remarks>
    Public Property ViewModel As ViewModel.IViewModel Implements IView.ViewModel
        Get
            Return _viewModel
        End Get
        Protected Set(ByVal value As ViewModel.IViewModel)
            ' There is no equality check, so assigning the same instance again still runs
            ' OnSetViewModel and raises PropertyChanged.
            _viewModel = value
            OnSetViewModel()
            RaisePropertyChanged(NameOf(ViewModel))
        End Set
    End Property

    Public Overridable Sub SetFocus() Implements IView.SetFocus
    End Sub

    ''' <summary>
    ''' View Unloads
    ''' </summary>
    ''' <remarks></remarks>
    Public Overridable Sub UnloadView() Implements IView.UnloadView
        ' Views made by the parameterless constructor, for example from a DataTemplate, may never
        ' get a view model.
        If ViewModel IsNot Nothing Then
            ViewModel.ViewUnloaded()
        End If
    End Sub

#End Region

#Region "INotifyPropertyChanged"

    ''' <summary>
    ''' Implementation of <see cref="INotifyPropertyChanged"></see>
    ''' </summary>
    ''' <remarks></remarks>
    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    ''' <summary>
    ''' Raise property changed
    ''' </summary>
    ''' <param name="propertyName">Name of property that changes</param>
    ''' <remarks></remarks>
    Protected Sub RaisePropertyChanged(ByVal propertyName As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
    End Sub

#End Region

#Region "Sets DataContext"

    ''' <summary>
    ''' View gets ViewModel as DataContext
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub SetDataContext() Implements IView.SetDataContext
        ' Assigns the current ViewModel even when it is Nothing, and a local Nothing overrides any
        ' inherited DataContext.
        Me.DataContext = ViewModel
    End Sub

#End Region

#Region "SourceInitialized"
    Public Overridable Sub SourceInitializedFromHost() Implements IView.SourceInitializedFromHost
    End Sub


#End Region

#Region "OnSetViewModel"

    Public Overridable Sub OnSetViewModel() Implements IView.OnSetViewModel
    End Sub

#End Region

#Region "View Title"
    Private _title As String
    Public Property Title As String Implements IView.Title
        Get
            Return _title
        End Get
        Set(value As String)
            ' Object.Equals handles Nothing on either side, and an equal value raises no event.
            If Object.Equals(_title, value) = False Then
                _title = value
                RaisePropertyChanged(nameOf(Title))
            End If
        End Set
    End Property
#End Region


End Class
End Namespace
