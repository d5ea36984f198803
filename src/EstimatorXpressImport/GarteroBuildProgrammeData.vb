' Plain data holders for importing a build programme. PriceBreakdownData holds one priced resource
' line with its phase, start date, duration and VAT and inflation cost variants. RecentJobData
' describes a saved job file for display, UpdateBuildProgrammeResult reports the outcome of an
' update, and WorkingTime holds the hours for one weekday. The classes share no state, and only
' their read-only properties compute anything.
Namespace EstimatorXpressImport
    Public Class PriceBreakdownData
        Public Property CostExVatIncProfitExInflation As Double
        Public Property CostExVatIncProfitIncInflation As Double
        Public Property CostInputVatIncProfitExInflation As Double
        Public Property CostInputVatIncProfitIncInflation As Double
        Public Property DurationDays As Integer
        Public Property PhaseName As String
        Public Property PhaseNameToUseInOutputs As String
        Public Property ResourceDescription As String
        Public Property ItemUsedFor As String
        Public Property StartDate As DateTime
        Public Property IsProvisionalSum As Boolean
        Public Property ResourceType As String
        Public Property ResourceQuantityIncludingWastageAlteringOrderQuantity As Double
        Public Property ResourceCostIncludingTotalWastage As Double
        Public Property CustomerFriendlyResourceDescription As String
        Public Property TypeOfResource As String
        Public Property ResourceCode As Double
        Public Property ResourcePurchaseCost As Double
        Public Property ResourcePurchaseUnit As String

        ''' <summary>
        ''' Gives a sort rank for the resource type: null or empty is 0, Material 1, Labour 2, Plant
        ''' 3, Sundry 4, Subcontractor 5, and any other text 6. The comparisons are exact and
        ''' case-sensitive, so "material" ranks 6, after every known type.
        ''' </summary>
        Public ReadOnly Property TypeOfResourceOrder As Integer
            Get
                If String.IsNullOrEmpty(TypeOfResource) Then
                    Return 0
                ElseIf TypeOfResource = "Material" Then
                    Return 1
                ElseIf TypeOfResource = "Labour" Then
                    Return 2
                ElseIf TypeOfResource = "Plant" Then
                    Return 3
                ElseIf TypeOfResource = "Sundry" Then
                    Return 4
                ElseIf TypeOfResource = "Subcontractor" Then
                    Return 5
                Else
                    Return 6
                End If
            End Get
        End Property
    End Class

    Public Class RecentJobData
        Public Property Filename As String
        Public Property JobDescription As String
        Public Property JobName As String
        Public Property JobNumber As String
        Public Property LastModified As Date

        Public ReadOnly Property DisplayName As String
            Get
                ' With JobNumber "12", JobName "Smith" and JobDescription "Extension", this yields
                ' "Job 12 Smith, Extension". A null part formats as an empty string.
                Return String.Format("Job {0} {1}, {2}",
                                     JobNumber,
                                     JobName,
                                     JobDescription)
            End Get
        End Property

        Public ReadOnly Property DisplayNameAndFilename As String
            Get
                ' Appends Filename in brackets, for example "Job 12 Smith, Extension (job.xml)".
                Return String.Format("{0} ({1})",
                                     DisplayName,
                                     Filename)
            End Get
        End Property
    End Class

    Public Class UpdateBuildProgrammeResult
        Public Property Success As Boolean
        Public Property ErrorMessage As String
    End Class

    Public Class WorkingTime
        ''' <summary>
        ''' These are public fields, not properties. Each instance pairs one weekday with a start
        ''' and an end TimeSpan.
        ''' </summary>
        Public DayOfWeek As DayOfWeek
        Public StartTime As TimeSpan
        Public EndTime As TimeSpan
    End Class
End Namespace
