' Plain data holder with no logic, describing one build phase's timing: its name, a separate name
' for outputs, start and end dates, date-times and day numbers, and duration.
Namespace EstimatorXpressImport
Public Class BuildProgrammeData
    Public Property Duration As TimeSpan

    Public Property DurationDays As Integer

    Public Property EndDate As Date

    Public Property EndDateTime As Date

    Public Property EndDay As Integer

    Public Property PhaseName As String

    Public Property PhaseNameForOutputs As String

    Public Property StartDate As Date

    Public Property StartDateTime As Date

    Public Property StartDay As Integer

End Class
End Namespace
