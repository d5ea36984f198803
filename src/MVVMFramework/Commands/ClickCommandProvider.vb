' Registers three attached ICommand properties that XAML can set on any element, each defaulting
' to Nothing, with the paired shared Get and Set accessors that WPF attached-property syntax
' needs. Each accessor reads or writes the value on the target element itself, so every element
' carries its own command. Nothing in this class invokes the commands; it only stores them for
' whatever reads them.
Imports System.Windows
Imports System.Windows.Input

Namespace MVVMFramework.Commands
    ''' <summary>
    ''' Attached property for the <see cref="ClickCommandProvider"/>
    ''' </summary>
    Public Class ClickCommandProvider

        ''' <summary>
        ''' The name string passed to RegisterAttached must match the suffix of the Get and Set
        ''' methods, or XAML cannot resolve the attached property; the owner type is
        ''' ClickCommandProvider.
        ''' </summary>
        Public Shared ReadOnly CustomButton1ClickCommandProperty As DependencyProperty = DependencyProperty.RegisterAttached("CustomButton1ClickCommand", GetType(ICommand), GetType(ClickCommandProvider), New UIPropertyMetadata(Nothing))
        Public Shared ReadOnly CustomButton2ClickCommandProperty As DependencyProperty = DependencyProperty.RegisterAttached("CustomButton2ClickCommand", GetType(ICommand), GetType(ClickCommandProvider), New UIPropertyMetadata(Nothing))
        Public Shared ReadOnly CustomButton3ClickCommandProperty As DependencyProperty = DependencyProperty.RegisterAttached("CustomButton3ClickCommand", GetType(ICommand), GetType(ClickCommandProvider), New UIPropertyMetadata(Nothing))
        Public Shared Function GetCustomButton1ClickCommand(target As DependencyObject) As ICommand
            ' Returns Nothing when no command was set on target, because the registered default is
            ' Nothing; SetValue rejects values that are not ICommand, so the cast only ever sees
            ' an ICommand or Nothing.
            Return CType(target.GetValue(CustomButton1ClickCommandProperty), ICommand)
        End Function
        Public Shared Sub SetCustomButton1ClickCommand(target As DependencyObject, value As ICommand)
            target.SetValue(CustomButton1ClickCommandProperty, value)
        End Sub

        Public Shared Function GetCustomButton2ClickCommand(target As DependencyObject) As ICommand
            Return CType(target.GetValue(CustomButton2ClickCommandProperty), ICommand)
        End Function
        Public Shared Sub SetCustomButton2ClickCommand(target As DependencyObject, value As ICommand)
            target.SetValue(CustomButton2ClickCommandProperty, value)
        End Sub

        Public Shared Function GetCustomButton3ClickCommand(target As DependencyObject) As ICommand
            Return CType(target.GetValue(CustomButton3ClickCommandProperty), ICommand)
        End Function
        Public Shared Sub SetCustomButton3ClickCommand(target As DependencyObject, value As ICommand)
            target.SetValue(CustomButton3ClickCommandProperty, value)
        End Sub

    End Class

End Namespace
