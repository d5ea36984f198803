Imports System.Windows.Interop
Imports System.ComponentModel

Namespace WWW
''' <summary>
''' An interface to an application view.
''' It is preferable to work with the view through a
''' ModelView due to the difficulties of mocking a GUI.
''' </summary>
Public Interface IView

    ''' <summary>
    ''' The handler can set e.Cancel to True to keep the window open.
    ''' </summary>
    Sub ViewClosing(e As CancelEventArgs)

    ''' <summary>
    ''' Close the window.
    ''' </summary>
    Sub CloseMe()

    ''' <summary>
    ''' A handle to the window.
    ''' </summary>
    ReadOnly Property Hwnd As IntPtr

    ''' <summary>
    ''' Show the view.
    ''' </summary>
    Sub ShowMe()

    Sub SourceInitializedFromHost()

End Interface
End Namespace
