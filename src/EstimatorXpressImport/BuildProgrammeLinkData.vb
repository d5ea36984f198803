' Plain data holder for one dependency link between a build phase and its predecessor, with link
' type and lag.
Namespace EstimatorXpressImport
Public Class BuildProgrammeLinkData
    Property BuildPhaseName As String

    Property PredecessorName As String

    Property LinkType As String

    Property LinkLag As Integer

    Property LinkLagWorkingTime As TimeSpan

End Class
End Namespace
