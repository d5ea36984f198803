' Declares three visibility flags for a CAD entity: visible, hidden by the user, and hidden from
' snapping.
Namespace CAD.Entities
Public Interface IEntity


    Property IsVisible As Boolean
    Property IsUserHidden As Boolean
    Property HiddenFromSnapping As Boolean


End Interface
End Namespace
