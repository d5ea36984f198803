' Base view model for a list of T with one selected item, built on BaseViewModel. Items is created
' on first read, and while it is attached its CollectionChanged handler disposes outgoing items
' and refreshes DeleteAllItemsCommand. Setting SelectedItem raises SelectionChanging, stores the
' value, raises SelectionChanged, refreshes every command's CanExecute and then notifies the three
' selection properties. Each of the three Selected commands passes the current SelectedItem to its
' per-item counterpart, so overriding the per-item CanExecute or Executed also changes the
' Selected variant. Adding or copying items needs CreateItem overrides, since the base versions
' throw.
Imports System.Collections.ObjectModel
Imports System.Collections.Specialized
Imports System.ComponentModel
Imports System.Windows.Data
Imports Microsoft.Practices.Prism.Commands

Namespace MVVMFramework.ViewModel
    Public MustInherit Class BaseCollectionViewModel(Of T)
        Inherits BaseViewModel

#Region "EVENTS"

        Public Event ItemAdded(sender As Object)
        Public Event Navigate(direction As NavigationEnum)
        Public Event SelectionChanged(sender As Object, e As SelectionChangedEventArgs(Of T))
        Public Event SelectionChanging(sender As Object, e As SelectionChangingEventArgs(Of T))

#End Region

        ''' <summary>
        ''' Has no backing field; its change notification, like that of HasSelection, comes only
        ''' from the SelectedItem setter.
        ''' </summary>
        Public ReadOnly Property HasNoSelection As Boolean
            Get
                Return SelectedItem Is Nothing
            End Get
        End Property

        Public ReadOnly Property HasSelection As Boolean
            Get
                Return SelectedItem IsNot Nothing
            End Get
        End Property

        Public Property Items As ObservableCollection(Of T)
            Get
                ' Created on first read, so the getter never returns Nothing, even after the
                ' setter stored Nothing; the handler is attached here because this collection
                ' never passed through the setter.
                If m_Items Is Nothing Then
                    m_Items = New ObservableCollection(Of T)()
                    AddHandler m_Items.CollectionChanged, AddressOf Items_CollectionChanged
                End If
                Return m_Items
            End Get
            Set(ByVal value As ObservableCollection(Of T))
                ' Detaching stops the previous collection from disposing items or refreshing
                ' commands for this view model once it is replaced; its remaining items are not
                ' disposed here.
                If m_Items IsNot Nothing Then
                    RemoveHandler m_Items.CollectionChanged, AddressOf Items_CollectionChanged
                End If

                m_Items = value

                If value IsNot Nothing Then
                    AddHandler m_Items.CollectionChanged, AddressOf Items_CollectionChanged
                End If

                RaisePropertyChanged("Items")
            End Set
        End Property
        Private m_Items As ObservableCollection(Of T)

        Public Property SelectedItem As T
            Get
                Return m_SelectedItem
            End Get
            Set(ByVal value As T)
                ' Assigning Nothing over Nothing, or the same instance again, returns without
                ' raising anything. The test is by reference, so an equal but distinct instance
                ' still counts as a change.
                If value Is Nothing And m_SelectedItem Is Nothing Then Return
                If value IsNot Nothing AndAlso m_SelectedItem IsNot Nothing AndAlso ReferenceEquals(m_SelectedItem, value) Then Return

                ' Changing fires before the field is written, so handlers still read the old value
                ' from SelectedItem; Changed fires after, when SelectedItem holds the new one.
                OnSelectedItemChanging(value, m_SelectedItem)
                m_SelectedItem = value


                OnSelectedItemChanged()
                ' Every command is refreshed because the CanExecute of each Selected command
                ' depends on the current selection.
                UpdateCommandsCanExecuteStatus(vbNullString)
                RaisePropertyChanged("SelectedItem")
                RaisePropertyChanged("HasSelection")
                RaisePropertyChanged("HasNoSelection")
            End Set
        End Property
        Private m_SelectedItem As T

        Public Property View As ListCollectionView
            Get
                Return m_View
            End Get
            Set(ByVal value As ListCollectionView)
                ' DeleteAllItemsCommand_CanExecute reads View, so its state must be refreshed
                ' whenever the view is replaced.
                m_View = value
                DeleteAllItemsCommand.RaiseCanExecuteChanged()
                RaisePropertyChanged("View")
            End Set
        End Property
        Private m_View As ListCollectionView

#Region "PROPERCTIES"

        ''' <summary>
        ''' When True, AddNewItemCommand and CopyItemCommand select the item they just added; it
        ''' stays False unless a derived class sets it.
        ''' </summary>
        Protected Property SelectNewItemWhenCreated As Boolean

#End Region


#Region "DERIVED CODE"

        ''' <summary>
        ''' The removal goes through Items_CollectionChanged, which disposes the item if it
        ''' implements IDisposable. The selection is then cleared.
        ''' </summary>
        Public Sub RemoveSelectedItem()
            ' Remove runs Items_CollectionChanged first, so the item may already be disposed when
            ' the next assignment raises SelectionChanging with it as OldValue.
            If (SelectedItem IsNot Nothing) Then
                Items.Remove(SelectedItem)
                SelectedItem = Nothing
            End If
        End Sub

        Public Overridable Sub SelectFirstItem()
            ' Clearing first means re-selecting the current first item still raises events: with
            ' Items(0) selected, handlers see a change to Nothing and then back to Items(0). On an
            ' empty list FirstOrDefault yields Nothing and the selection stays cleared.
            SelectedItem = Nothing
            If (Items IsNot Nothing) Then
                SelectedItem = Items.FirstOrDefault()
            End If
        End Sub

        Public Sub SelectLastItem()
            ' As in SelectFirstItem the selection is cleared first; the Count check leaves it
            ' cleared for an empty list.
            SelectedItem = Nothing
            If Items IsNot Nothing AndAlso Items.Count > 0 Then
                SelectedItem = Items.LastOrDefault()
            End If
        End Sub

        ''' <summary>
        ''' Raises CanExecuteChanged on all eight commands after the base hook; the parameter is
        ''' passed only to the base.
        ''' </summary>
        Public Overrides Sub UpdateCommandsCanExecuteStatus(ByVal parameter As String)
            MyBase.UpdateCommandsCanExecuteStatus(parameter)
            AddNewItemCommand.RaiseCanExecuteChanged()
            CopyItemCommand.RaiseCanExecuteChanged()
            CopySelectedItemCommand.RaiseCanExecuteChanged()
            DeleteAllItemsCommand.RaiseCanExecuteChanged()
            DeleteItemCommand.RaiseCanExecuteChanged()
            DeleteSelectedItemCommand.RaiseCanExecuteChanged()
            EditItemCommand.RaiseCanExecuteChanged()
            EditSelectedtemCommand.RaiseCanExecuteChanged()
        End Sub

#End Region


#Region "PROTECTED"

        ''' <summary>
        ''' Returning Nothing from an override makes AddNewItemCommand do nothing; the same holds
        ''' for the copying overload and CopyItemCommand.
        ''' </summary>
        Protected Overridable Function CreateItem() As T
            Throw New NotImplementedException()
        End Function

        Protected Overridable Function CreateItem(ByVal item As T) As T
            Throw New NotImplementedException()
        End Function

        ''' <summary>
        ''' Hook that runs after a created or copied item is in Items and before it is selected.
        ''' </summary>
        Protected Overridable Sub NewItemAdded(ByVal item As T)
        End Sub

        Protected Overridable Sub OnSelectedItemChanged()
            RaiseEvent SelectionChanged(Me, New SelectionChangedEventArgs(Of T)(SelectedItem))
        End Sub

        Protected Overridable Sub OnSelectedItemChanging(ByVal newValue As T, ByVal oldValue As T)
            RaiseEvent SelectionChanging(Me, New SelectionChangingEventArgs(Of T)(newValue, oldValue))
        End Sub

        Protected Sub RaiseNavigateEvent(ByVal direction As NavigationEnum)
            RaiseEvent Navigate(direction)
        End Sub

#End Region


#Region "COMMANDS"

#Region "AddNewItem"

        Public ReadOnly Property AddNewItemCommand As DelegateCommand = New DelegateCommand(AddressOf AddNewItemCommand_Executed, AddressOf AddNewItemCommand_CanExecute)

        Protected Overridable Sub AddNewItemCommand_Executed()
            ' Order: Add raises CollectionChanged, which refreshes DeleteAllItemsCommand, then
            ' NewItemAdded runs, then the optional selection, then a full command refresh.
            Dim item As T = CreateItem()
            If item IsNot Nothing Then
                Items.Add(item)
                NewItemAdded(item)
                If SelectNewItemWhenCreated Then
                    SelectedItem = item
                End If
                UpdateCommandsCanExecuteStatus(vbNullString)
            End If
        End Sub

        Protected Overridable Function AddNewItemCommand_CanExecute() As Boolean
            Return True
        End Function

#End Region

#Region "CopyItem"

        Public ReadOnly Property CopyItemCommand As DelegateCommand(Of T) = New DelegateCommand(Of T)(AddressOf CopyItemCommand_Executed, AddressOf CopyItemCommand_CanExecute)

        Protected Overridable Function CopyItemCommand_CanExecute(ByVal item As T) As Boolean
            Return (item IsNot Nothing)
        End Function

        ''' <summary>
        ''' There is no full command refresh here; apart from DeleteAllItemsCommand, commands are
        ''' refreshed only when the copy is selected through SelectedItem.
        ''' </summary>
        Protected Overridable Sub CopyItemCommand_Executed(ByVal item As T)
            Dim newItem As T = CreateItem(item)
            If newItem IsNot Nothing Then
                Items.Add(newItem)
                NewItemAdded(newItem)
                If SelectNewItemWhenCreated Then
                    SelectedItem = newItem
                End If
            End If
        End Sub

#End Region


#Region "CopySelectedItem"

        Public ReadOnly Property CopySelectedItemCommand As DelegateCommand = New DelegateCommand(AddressOf CopySelectedItemCommand_Executed, AddressOf CopySelectedItemCommand_CanExecute)

        Protected Overridable Function CopySelectedItemCommand_CanExecute() As Boolean
            ' Forwards to CopyItemCommand so the rule lives in one place; with no selection this
            ' gives False.
            Return CopyItemCommand.CanExecute(SelectedItem)
        End Function

        Protected Overridable Sub CopySelectedItemCommand_Executed()
            CopyItemCommand.Execute(SelectedItem)
        End Sub

#End Region


#Region "DeleteAllItemsCommand"

        Public ReadOnly Property DeleteAllItemsCommand As DelegateCommand = New DelegateCommand(AddressOf DeleteAllItemsCommand_Executed, AddressOf DeleteAllItemsCommand_CanExecute)

        Protected Overridable Function DeleteAllItemsCommand_CanExecute() As Boolean
            ' With no View the answer is just whether Items has entries. With a View, 0 entries
            ' gives False, exactly 1 gives True only if that entry is a T, and 2 or more give True
            ' without any type check. For example, a view whose single entry is some other object
            ' disables the command, while the same object among three entries does not.
            If View Is Nothing Then
                Return Items.Count > 0
            ElseIf View.Count = 0 Then
                Return False
            ElseIf View.Count = 1 Then
                If Not TypeOf View.Cast(Of Object)().ElementAtOrDefault(0) Is T Then Return False
            End If
            Return True
        End Function

        Protected Overridable Sub DeleteAllItemsCommand_Executed()
        End Sub

#End Region


#Region "DeleteItem"

        Public ReadOnly Property DeleteItemCommand As DelegateCommand(Of T) = New DelegateCommand(Of T)(AddressOf DeleteItemCommand_Executed, AddressOf DeleteItemCommand_CanExecute)

        Protected Overridable Function DeleteItemCommand_CanExecute(ByVal item As T) As Boolean
            If item Is Nothing Then Return False
            Return True
        End Function

        Protected Overridable Sub DeleteItemCommand_Executed(ByVal item As T)
        End Sub

#End Region


#Region "DeleteSelectedtem"

        Public ReadOnly Property DeleteSelectedItemCommand As DelegateCommand = New DelegateCommand(AddressOf DeleteSelectedItemCommand_Executed, AddressOf DeleteSelectedItemCommand_CanExecute)

        Protected Overridable Function DeleteSelectedItemCommand_CanExecute() As Boolean
            ' Forwards the selection; since DeleteItemCommand_CanExecute rejects Nothing, having
            ' no selection disables this command.
            Return DeleteItemCommand.CanExecute(SelectedItem)
        End Function

        Protected Overridable Sub DeleteSelectedItemCommand_Executed()
            DeleteItemCommand.Execute(SelectedItem)
        End Sub

#End Region


#Region "EditItem"

        Public ReadOnly Property EditItemCommand As DelegateCommand(Of T) = New DelegateCommand(Of T)(AddressOf EditItemCommand_Executed, AddressOf EditItemCommand_CanExecute)

        Protected Overridable Function EditItemCommand_CanExecute(ByVal item As T) As Boolean
            Return (item IsNot Nothing)
        End Function

        Protected Overridable Sub EditItemCommand_Executed(ByVal item As T)
        End Sub

#End Region


#Region "EditSelectedItem"

        Public ReadOnly Property EditSelectedtemCommand As DelegateCommand = New DelegateCommand(AddressOf EditSelectedItemCommand_Executed, AddressOf EditSelectedItemCommand_CanExecute)

        Protected Overridable Function EditSelectedItemCommand_CanExecute() As Boolean
            Return EditItemCommand.CanExecute(SelectedItem)
        End Function

        Protected Overridable Sub EditSelectedItemCommand_Executed()
            EditItemCommand.Execute(SelectedItem)
        End Sub

#End Region

#End Region


#Region "EVENT HANDLERS"

        ''' <summary>
        ''' The list owns its items: every item in OldItems that implements IDisposable is disposed.
        ''' A move keeps its item in the list, so it is not disposed. Clear raises Reset with no
        ''' OldItems, so cleared items are not disposed.
        ''' </summary>
        Protected Overridable Sub Items_CollectionChanged(ByVal sender As Object, ByVal e As NotifyCollectionChangedEventArgs)
            If e.OldItems IsNot Nothing AndAlso e.Action <> NotifyCollectionChangedAction.Move Then
                For Each item In e.OldItems
                    ' Each entry is converted from Object to T before the IDisposable test. A
                    ' Replace also lists the outgoing element in OldItems, so it is disposed just
                    ' as a removed one is.
                    Dim oldItem As T = item
                    If TypeOf oldItem Is IDisposable Then DirectCast(oldItem, IDisposable).Dispose()
                Next
            End If

            ' Runs for every action, Reset included, because any change can alter the count that
            ' DeleteAllItemsCommand_CanExecute reads.
            DeleteAllItemsCommand.RaiseCanExecuteChanged()
        End Sub

#End Region

    End Class
End Namespace
