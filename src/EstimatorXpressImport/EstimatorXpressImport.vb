' Holds the details of one imported estimating job and wraps it in a result object that reports
' whether loading it worked. JobData is a plain property bag whose only logic is two read-only
' display strings built from its other properties. A new JobDataResult starts as a failure with an
' empty JobData, so a loader must fill in the existing Result's properties and then set Success.
Imports GARTERO.Shared.Utility
Imports GARTERO.Shared.Utility.Utility.EstimatingUtility.CostHours
Imports System.Data.SQLite
Imports System.Runtime.CompilerServices

Namespace EstimatorXpressImport

    Public Class JobData
        ''' <summary>
        ''' The explicit integer values keep each member's number fixed even if the members are
        ''' reordered.
        ''' </summary>
        Enum QuoteTaxTypeEnum
            Percentage = 0
            Fixed = 1
            InputOnlyNotTaxRegistered = 2
        End Enum

        ''' <summary>
        ''' None of the list properties is initialised here, so each stays Nothing until assigned,
        ''' and adding items before that throws.
        ''' </summary>
        Public Property Assumptions As List(Of String)
        Public Property BuildProgrammeData As List(Of BuildProgrammeData)
        Public Property BuildProgrammeLinkData As List(Of BuildProgrammeLinkData)
        ''' <summary>
        ''' DateTime properties that are never set hold DateTime.MinValue rather than Nothing.
        ''' </summary>
        Public Property BuildProgrammeEndDate As DateTime
        Public Property BuildProgrammeStartDate As DateTime
        Public Property ClientAddress1 As String
        Public Property ClientAddress2 As String
        Public Property ClientAddress3 As String
        Public Property ClientAddress4 As String
        Public Property ClientEmail As String
        Public Property ClientMob As String
        Public Property ClientName As String
        Public Property ClientPostCode As String
        Public Property ClientTel As String
        Public Property Filename As String
        Public Property InflatedJobValueExProfit As Double
        Public Property InflatedJobValueIncProfit As Double
        Public Property InflationDelayWeeks As Integer
        Public Property JobDescription As String
        Public Property JobName As String
        Public Property JobNumber As String
        Public Property JobValueExProfit As Double
        Public Property JobValueIncProfit As Double
        Public Property LabourInflation As Decimal
        Public Property LabourProfit As Decimal
        Public Property LabourOverhead As Decimal
        Public Property LastModified As DateTime
        Public Property MaterialInflation As Decimal
        Public Property MaterialProfit As Decimal
        Public Property MaterialOverhead As Decimal
        Public Property Omissions As List(Of String)
        Public Property PlantInflation As Decimal
        Public Property PlantProfit As Decimal
        Public Property PlantOverhead As Decimal
        ''' <summary>
        ''' Null parts render as empty text in the interpolation, so JobNumber "42", JobName "Smith"
        ''' and JobDescription "Extension" give "Job 42 Smith, Extension", and all three null give
        ''' "Job  , ".
        ''' </summary>
        Public ReadOnly Property DisplayName As String
            Get
                Return $"Job {JobNumber} {JobName}, {JobDescription}"
            End Get
        End Property
        ''' <summary>
        ''' Appends the Filename in brackets, giving for example "Job 42 Smith, Extension (name)".
        ''' </summary>
        Public ReadOnly Property DisplayNameAndFilename As String
            Get
                Return $"{DisplayName} ({Filename})"
            End Get
        End Property
        Public Property PriceBreakdownData As List(Of PriceBreakdownData)
        Public Property SiteAddress1 As String
        Public Property SiteAddress2 As String
        Public Property SiteAddress3 As String
        Public Property SiteAddress4 As String
        Public Property SiteEmail As String
        Public Property SiteMob As String
        Public Property SiteName As String
        Public Property SitePostCode As String
        Public Property SiteTel As String
        Public Property SubcontractInflation As Decimal
        Public Property SubcontractProfit As Decimal
        Public Property SubcontractOverhead As Decimal
        Public Property SundryInflation As Decimal
        Public Property SundryProfit As Decimal
        Public Property SundryOverhead As Decimal
        Public Property VAT As String
        Public Property WorkingTimes As List(Of WorkingTime)
        Public Property QuoteHasSettings As Boolean
        Public Property QuoteTaxType As QuoteTaxTypeEnum
        Public Property QuoteFixedTax As Double
        Public Property QuotePercentageTax As Double
        Public Property QuoteIncludeInflation As Boolean
        Public Property QuoteUseCustomerFriendlyNames As Boolean
    End Class

    Public Class JobDataResult
        ''' <summary>
        ''' Success starts False and ErrorMessage stays Nothing, so a result counts as failed until
        ''' the caller sets Success to True.
        ''' </summary>
        Public Sub New()
            Success = False
            _Result = New JobData()
        End Sub

        Public Property Success As Boolean
        Public Property ErrorMessage As String
        ''' <summary>
        ''' Read-only, so only the constructor assigns it (through its _Result backing field) and it
        ''' is never Nothing after construction.
        ''' </summary>
        Public ReadOnly Property Result As JobData
    End Class
End Namespace
