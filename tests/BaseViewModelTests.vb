Imports GARTERO.MVVMFramework.ViewModel

Public Class BaseViewModelTests

    ''' <summary>
    ''' Raises OnInitialized twice, once while IsInitializing is True and once after it is reset, so
    ''' the test can tell which raise reaches handlers.
    ''' </summary>
    Private Class OrderEntryViewModel
        Inherits BaseViewModel
        Public Overrides Sub Initialize(obj As Object, parameter As Object)
            IsInitializing = True
            RaiseOnInitialized()
            IsInitializing = False
            RaiseOnInitialized()
        End Sub
    End Class

    <Fact>
    Public Sub Initialize_RaisesOnInitializedOnlyOnceSetupHasEnded_AndDisplayNameComesFromTheTypeName()
        Dim viewModel As New OrderEntryViewModel()
        Dim raised = 0
        AddHandler viewModel.OnInitialized, Sub() raised += 1
        ' Called through IViewModel. Only the raise made after IsInitializing goes False should
        ' count. The display name is expected to split the type name into words, drop the
        ' ViewModel suffix, and also serve as ToString.
        CType(viewModel, IViewModel).Initialize(Nothing, Nothing)
        Assert.Equal(1, raised)
        Assert.Equal("Order Entry", viewModel.DisplayName)
        Assert.Equal("Order Entry", viewModel.ToString())
    End Sub

    <Fact>
    Public Sub DisplayName_NotifiesOnlyWhenTheValueChanges()
        Dim viewModel As New OrderEntryViewModel()
        Dim changed As New List(Of String)
        AddHandler viewModel.PropertyChanged, Sub(s, e) changed.Add(e.PropertyName)
        ' The first assignment repeats the current value and must raise nothing; only the change
        ' to "Orders" notifies, once.
        viewModel.DisplayName = "Order Entry"
        viewModel.DisplayName = "Orders"
        Assert.Equal({"DisplayName"}, changed)
    End Sub

    <Fact>
    Public Sub OverridePropertyIsReadOnlyAttribute_OnAPropertyWithoutOneLeavesTheSharedDefaultAlone()
        Dim viewModel As New OrderEntryViewModel()
        ' IsInitializing carries no ReadOnly attribute, so overriding it must not alter the shared
        ' ReadOnlyAttribute.Default instance.
        viewModel.OverridePropertyIsReadOnlyAttribute("IsInitializing", True)
        Assert.False(ComponentModel.ReadOnlyAttribute.Default.IsReadOnly)
    End Sub

End Class
