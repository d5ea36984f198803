Namespace Validation
''' <summary>
''' A rule whose bounds can come from a range source at check time.
''' </summary>
Public Interface IInputValidationRangeAware(Of T)

  Property RangeDataSource As IInputValidationRangeSource(Of T)

End Interface
End Namespace
