' Describes a view placed beside a primary view. Its constructors only forward to ViewDescription,
' which throws ArgumentNullException for a null type or an empty name.
Namespace MVVMFramework.Views
''' <summary>
''' Describes a view that can
''' be placed besides the primary view.
''' </summary>
Public Class SecondaryViewDescription
    Inherits ViewDescription
    ''' <summary>
    ''' Defaults to Bottom unless the creator sets it.
    ''' </summary>
    Public Property ViewPlacement As SecondaryViewPlacementEnum = SecondaryViewPlacementEnum.Bottom


    Public Sub New(ByVal viewType As Type)
        MyBase.New(viewType)
    End Sub

    Public Sub New(ByVal viewType As Type, ByVal dataContext As Object)
        MyBase.New(viewType, dataContext)
    End Sub

    Public Sub New(ByVal viewName As String)
        MyBase.New(viewName)
    End Sub

    Public Sub New(ByVal viewName As String, ByVal dataContext As Object)
        MyBase.New(viewName, dataContext)
    End Sub

    ''' <summary>
    ''' For subclasses only; leaves ViewType and ViewName unset.
    ''' </summary>
    Protected Sub New(ByVal dataContext As Object)
        MyBase.New(dataContext)
    End Sub
End Class
End Namespace
