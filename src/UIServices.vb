Imports System.Windows
Imports System.Windows.Input
Imports System.Windows.Threading

Public NotInheritable Class UIServices

    Private Shared IsBusy As Boolean

    Private Sub New()
    End Sub

    Private Shared Sub DispatcherTimer_Tick(sender As Object, e As EventArgs)
        Dim dispatcherTimer As DispatcherTimer = TryCast(sender, DispatcherTimer)
        If dispatcherTimer IsNot Nothing Then
            SetBusyState(False)
            dispatcherTimer.Stop()
        End If
    End Sub

    Private Shared Sub SetBusyState(busy As Boolean)
        ' The IsBusy check makes repeated calls do nothing until the state flips. Without a WPF
        ' Application nothing happens at all.
        If Application.Current IsNot Nothing AndAlso busy <> IsBusy Then
            IsBusy = busy
            Application.Current.Dispatcher.Invoke(
                Sub()
                    Mouse.OverrideCursor = If(busy, Cursors.Wait, Nothing)
                End Sub)

            If IsBusy Then
                ' The constructor starts this zero-interval timer. Because it runs at
                ' ApplicationIdle priority, it ticks only once queued work is done, and its tick
                ' then clears the wait cursor.
                Dim dispatcherTimer As New DispatcherTimer(TimeSpan.FromSeconds(0), DispatcherPriority.ApplicationIdle, AddressOf DispatcherTimer_Tick, Application.Current.Dispatcher)
            End If
        End If
    End Sub

    Public Shared Sub SetBusyState()
        SetBusyState(True)
    End Sub

    Public Shared Sub SetNotBusyState()
        SetBusyState(False)
    End Sub

End Class
