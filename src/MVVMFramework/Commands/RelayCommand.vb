' Wraps delegates as WPF ICommand objects: Execute forwards the parameter to the supplied action,
' and CanExecute runs the optional predicate or returns True when there is none. Both classes tie
' CanExecuteChanged to CommandManager.RequerySuggested, so WPF re-queries CanExecute whenever the
' command manager suggests it, rather than the command raising its own event. The generic class
' holds typed delegates and passes the Object parameter straight into them.
Imports System.Windows.Input

Namespace MVVMFramework.Commands


Public Class RelayCommand
    Implements ICommand

    Private ReadOnly _execute As Action(Of Object)
    Private ReadOnly _canExecute As Predicate(Of Object)

    Public Sub New(ByVal execute As Action(Of Object))
        Me.New(execute, Nothing)
    End Sub

    Public Sub New(ByVal execute As Action(Of Object), ByVal canExecute As Predicate(Of Object))
        ' A missing action is rejected at construction, so Execute never has to check for Nothing.
        ' A missing predicate is allowed and means the command can always execute.
        If execute Is Nothing Then
            Throw New ArgumentNullException("execute")
        Else
            Me._execute = execute
            Me._canExecute = canExecute
        End If
    End Sub

    <System.Diagnostics.DebuggerStepThrough()>
    Public Function CanExecute(ByVal parameter As Object) As Boolean Implements System.Windows.Input.ICommand.CanExecute
        ' Example: when only an action was given, CanExecute returns True for any parameter, so
        ' bound buttons stay enabled.
        Return If(Me._canExecute Is Nothing, True, Me._canExecute(parameter))
    End Function

    Public Custom Event CanExecuteChanged As EventHandler Implements System.Windows.Input.ICommand.CanExecuteChanged
        AddHandler(value As EventHandler)
            ' Handlers are handed to CommandManager.RequerySuggested instead of being stored here,
            ' so they run when WPF suggests a requery. The empty RaiseEvent block means this class
            ' never raises the event itself.
            AddHandler CommandManager.RequerySuggested, value
        End AddHandler
        RemoveHandler(value As EventHandler)
            RemoveHandler CommandManager.RequerySuggested, value
        End RemoveHandler
        RaiseEvent(sender As Object, e As EventArgs)
        End RaiseEvent
    End Event

    Public Sub Execute(ByVal parameter As Object) Implements System.Windows.Input.ICommand.Execute
        Me._execute(parameter)
    End Sub

End Class

Public Class RelayCommand(Of T)
    Implements ICommand

    Private ReadOnly _execute As Action(Of T)
    Private ReadOnly _canExecute As Predicate(Of T)

    Public Sub New(ByVal execute As Action(Of T))
        Me.New(execute, Nothing)
    End Sub

    Public Sub New(ByVal execute As Action(Of T), ByVal canExecute As Predicate(Of T))
        If execute Is Nothing Then
            Throw New ArgumentNullException("execute")
        Else
            Me._execute = execute
            Me._canExecute = canExecute
        End If
    End Sub

    <System.Diagnostics.DebuggerStepThrough()>
    Public Function CanExecute(ByVal parameter As Object) As Boolean Implements System.Windows.Input.ICommand.CanExecute
        Return If(Me._canExecute Is Nothing, True, Me._canExecute(parameter))
    End Function

    Public Custom Event CanExecuteChanged As EventHandler Implements System.Windows.Input.ICommand.CanExecuteChanged
        AddHandler(value As EventHandler)
            AddHandler CommandManager.RequerySuggested, value
        End AddHandler
        RemoveHandler(value As EventHandler)
            RemoveHandler CommandManager.RequerySuggested, value
        End RemoveHandler
        RaiseEvent(sender As Object, e As EventArgs)
        End RaiseEvent
    End Event

    Public Sub Execute(ByVal parameter As Object) Implements System.Windows.Input.ICommand.Execute
        Me._execute(parameter)
    End Sub

End Class
End Namespace
