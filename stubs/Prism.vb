' Stand-in for Prism 4 (Microsoft.Practices.Prism), which no registry here serves: only the members
' that the library calls, NotificationObject and DelegateCommand.
Imports System.ComponentModel
Imports System.Windows.Input

Namespace Microsoft.Practices.Prism.ViewModel

    ''' <summary>
    ''' Base for objects that tell bindings when a property changes.
    ''' </summary>
    <Serializable>
    Public MustInherit Class NotificationObject
        Implements INotifyPropertyChanged

        <NonSerialized>
        Private _propertyChanged As PropertyChangedEventHandler

        Public Custom Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged
            AddHandler(value As PropertyChangedEventHandler)
                _propertyChanged = CType([Delegate].Combine(_propertyChanged, value), PropertyChangedEventHandler)
            End AddHandler
            RemoveHandler(value As PropertyChangedEventHandler)
                _propertyChanged = CType([Delegate].Remove(_propertyChanged, value), PropertyChangedEventHandler)
            End RemoveHandler
            RaiseEvent(sender As Object, e As PropertyChangedEventArgs)
                If _propertyChanged IsNot Nothing Then _propertyChanged.Invoke(sender, e)
            End RaiseEvent
        End Event

        ''' <summary>
        ''' Raises PropertyChanged once for each name given.
        ''' </summary>
        Protected Overridable Sub RaisePropertyChanged(ParamArray propertyNames As String())
            ' A null array throws NullReferenceException here, unlike Prism, which throws
            ' ArgumentNullException.
            For Each propertyName As String In propertyNames
                RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
            Next
        End Sub

    End Class

End Namespace

Namespace Microsoft.Practices.Prism.Commands

    ''' <summary>
    ''' A command that calls delegates to run and to tell whether it can run.
    ''' </summary>
    Public Class DelegateCommand(Of T)
        Implements ICommand

        Private ReadOnly _executeMethod As Action(Of T)
        Private ReadOnly _canExecuteMethod As Func(Of T, Boolean)

        Public Sub New(executeMethod As Action(Of T))
            Me.New(executeMethod, Function(parameter) True)
        End Sub

        ''' <summary>
        ''' Neither delegate is checked here, unlike Prism, which throws ArgumentNullException for a
        ''' null one; a null delegate fails only when it is called.
        ''' </summary>
        Public Sub New(executeMethod As Action(Of T), canExecuteMethod As Func(Of T, Boolean))
            _executeMethod = executeMethod
            _canExecuteMethod = canExecuteMethod
        End Sub

        Public Event CanExecuteChanged As EventHandler Implements ICommand.CanExecuteChanged

        Public Overridable Function CanExecute(parameter As T) As Boolean
            Return _canExecuteMethod(parameter)
        End Function

        Public Overridable Sub Execute(parameter As T)
            _executeMethod(parameter)
        End Sub

        Public Sub RaiseCanExecuteChanged()
            RaiseEvent CanExecuteChanged(Me, EventArgs.Empty)
        End Sub

        Private Function ICommand_CanExecute(parameter As Object) As Boolean Implements ICommand.CanExecute
            Return CanExecute(If(parameter Is Nothing, Nothing, CType(parameter, T)))
        End Function

        Private Sub ICommand_Execute(parameter As Object) Implements ICommand.Execute
            Execute(If(parameter Is Nothing, Nothing, CType(parameter, T)))
        End Sub

    End Class

    ''' <summary>
    ''' A command with no parameter.
    ''' </summary>
    Public Class DelegateCommand
        Inherits DelegateCommand(Of Object)

        Public Sub New(executeMethod As Action)
            ' A null executeMethod is captured rather than rejected, so it fails only when the
            ' command runs, not at construction as in Prism.
            MyBase.New(Sub(parameter) executeMethod())
        End Sub

        Public Sub New(executeMethod As Action, canExecuteMethod As Func(Of Boolean))
            MyBase.New(Sub(parameter) executeMethod(), Function(parameter) canExecuteMethod())
        End Sub

        Public Overloads Sub Execute()
            MyBase.Execute(Nothing)
        End Sub

    End Class

End Namespace
