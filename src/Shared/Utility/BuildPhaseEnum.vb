Namespace [Shared].Utility.Utility.EstimatingUtility.CostHours
    ''' <summary>
    ''' The price book sections of an estimate, as a job file's PriceBookSectionID column holds them.
    ''' </summary>
    Public Enum BuildPhaseEnum
        Materials
        Labour
        Plant
        Sundries
        Subcontractors
    End Enum
End Namespace
