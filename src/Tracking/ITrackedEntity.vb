' Declares an entity with a fixed Id, an editable Name, a type name, a tracking priority and an
' ExactClone method.
Imports GARTERO.Tracking

Namespace Tracking
Public Interface ITrackedEntity
    ReadOnly Property Id As Guid
    Property Name As String
    ReadOnly Property TypeName As String
    Function ExactClone() As ITrackedEntity

    ReadOnly Property TrackingPriority As Integer
End Interface
End Namespace
