Imports System.Data.Common
Imports System.Data.SqlServerCe
Imports System.IO
Imports System.IO.Compression
Imports System.Windows.Forms
Imports System.Xml
Imports System.Xml.Serialization
Imports GARTERO.IO
Imports GARTERO.Logging

Namespace EstimatorXpressImport
Public Class Manager

    ''' <summary>
    ''' One name serves as both the archive entry and the temp file name. Every call therefore
    ''' shares a single temp file, and calls must not overlap.
    ''' </summary>
    Private Shared ReadOnly _entryName As String = "EstimateSettings.sdf"

    Private Shared ReadOnly _logger As ILogger

    ''' <summary>
    ''' _logger stays Nothing when no log manager exists the first time the class is used.
    ''' </summary>
    Shared Sub New()

        If CoreApplicationServices.LogManager IsNot Nothing Then
            _logger = CoreApplicationServices.LogManager.GetLogger()
        End If

    End Sub

    Public Shared ReadOnly Property MaxEstimatorXpressVersion As Version
        Get
            '' Up to but not including 10.7
            Return New Version(10, 7)
        End Get
    End Property

    Public Shared ReadOnly Property MinEstimatorXpressVersion As Version
        Get
            '' From 10.6
            Return New Version(10, 6)
        End Get
    End Property

    ''' <summary>
    ''' Takes Object so callers need not reference SQL Server Compact types. The connection must
    ''' already be open; it is left open and the caller owns it. Bad arguments come back as
    ''' ErrorMessage, but failures while reading throw.
    ''' </summary>
    Public Shared Function GetJobData(sqlCeConnection As Object) As JobDataResult
        Dim result As New JobDataResult
        If sqlCeConnection Is Nothing Then
            result.ErrorMessage = "sqlCeConnection is null"
            Return result
        End If

        If Not TypeOf sqlCeConnection Is SqlCeConnection Then
            result.ErrorMessage = "sqlCeConnection is not of type SqlCeConnection"
            Return result
        End If

        ' The TypeOf check above ensures this conversion from Object succeeds.
        Dim typedConnection As SqlCeConnection = sqlCeConnection
        If typedConnection.State <> ConnectionState.Open Then
            result.ErrorMessage = "sqlCeConnection state is not open"
            Return result
        End If

        GetJobDataInternal(typedConnection, result)

        Return result
    End Function

    ''' <summary>
    ''' The version check comes first. On a rejected version, data is left untouched and Success
    ''' stays False.
    ''' </summary>
    Private Shared Sub GetJobDataInternal(connection As SqlCeConnection, result As JobDataResult)
        Dim data As JobData = result.Result

        '' Check version
        Dim estimatorXpressVersionString = GetMetaData(connection, "Version")
        ' A missing Version value, or one not in major.minor[.build[.revision]] form, throws here.
        ' It leaves the method as an exception instead of an ErrorMessage.
        Dim estimatorXpressVersion As New Version(estimatorXpressVersionString)

        ' The accepted range is 10.6 up to but not including 10.7. "10.6.3" passes, "10.5.9" is
        ' too old, and both "10.7" and "10.7.1" are too new.
        If estimatorXpressVersion < MinEstimatorXpressVersion Then
            '' Less than 10.6
            result.ErrorMessage = $"This job has been saved using an older, incompatible version of EstimatorXpress (v{estimatorXpressVersionString}).{Environment.NewLine}{Environment.NewLine}Please open up the job using EstimatorXpress {MinEstimatorXpressVersion.Major}.{MinEstimatorXpressVersion.Minor} or newer and re-save it before importing it into {My.Application.Info.ProductName}."
            Return
        End If

        If estimatorXpressVersion >= MaxEstimatorXpressVersion Then
            result.ErrorMessage = $"This job has been saved using an newer, incompatible version of EstimatorXpress (v{estimatorXpressVersionString}).{Environment.NewLine}{Environment.NewLine}Please install a newer version of {My.Application.Info.ProductName}."
            Return
        End If
        '' end check version

        data.ClientName = GetMetaData(connection, "ClientName")
        data.ClientAddress1 = GetMetaData(connection, "ClientAddress1")
        data.ClientAddress2 = GetMetaData(connection, "ClientAddress2")
        data.ClientAddress3 = GetMetaData(connection, "ClientAddress3")
        data.ClientAddress4 = GetMetaData(connection, "ClientAddress4")
        data.ClientEmail = GetMetaData(connection, "ClientEmail")
        data.ClientMob = GetMetaData(connection, "ClientMob")
        data.ClientPostCode = GetMetaData(connection, "ClientPostCode")
        data.ClientTel = GetMetaData(connection, "ClientTel")
        data.SiteName = GetMetaData(connection, "SiteName")
        data.SiteAddress1 = GetMetaData(connection, "SiteAddress1")
        data.SiteAddress2 = GetMetaData(connection, "SiteAddress2")
        data.SiteAddress3 = GetMetaData(connection, "SiteAddress3")
        data.SiteAddress4 = GetMetaData(connection, "SiteAddress4")
        data.SiteEmail = GetMetaData(connection, "SiteEmail")
        data.SiteMob = GetMetaData(connection, "SiteMob")
        data.SitePostCode = GetMetaData(connection, "SitePostCode")
        data.SiteTel = GetMetaData(connection, "SiteTel")
        data.JobName = GetMetaData(connection, "JobName")
        data.JobNumber = GetMetaData(connection, "JobNumber")
        data.JobDescription = GetMetaData(connection, "JobDescription")
        ' CDbl parses the stored text with the current culture. A decimal separator that differs
        ' from the culture's can be misread or rejected.
        data.JobValueExProfit = CDbl(GetMetaData(connection, "JobValueExOverheadAndProfit"))
        data.JobValueIncProfit = CDbl(GetMetaData(connection, "JobValueIncOverheadAndProfit"))
        ' This is an OLE Automation date: a day count with the time of day as the fraction, so .5
        ' is noon.
        data.LastModified = Date.FromOADate(CDbl(GetMetaData(connection, "LastModified")))
        data.InflatedJobValueExProfit = CDbl(GetMetaData(connection, "InflatedJobValueExProfit"))
        data.InflatedJobValueIncProfit = CDbl(GetMetaData(connection, "InflatedJobValueIncProfit"))

        ' Only the base estimate, VariationNumber 0, is read. A section with no row or a NULL rate
        ' keeps the property's existing value, and a repeated section overwrites the earlier row.
        Using profitsCommand As New SqlCeCommand("SELECT PriceBookSectionID, ProfitRate, OverheadRate FROM JobProfit WHERE VariationNumber=0", connection)
            Using reader = profitsCommand.ExecuteReader()
                While reader.Read()
                    ' Section IDs other than the five listed are skipped.
                    Select Case CType(reader("PriceBookSectionID"), BuildPhaseEnum)
                        Case BuildPhaseEnum.Materials
                            If Not IsDBNull(reader("ProfitRate")) Then
                                data.MaterialProfit = reader("ProfitRate")
                            End If
                            If Not IsDBNull(reader("OverheadRate")) Then
                                data.MaterialOverhead = reader("OverheadRate")
                            End If
                        Case BuildPhaseEnum.Labour
                            If Not IsDBNull(reader("ProfitRate")) Then
                                data.LabourProfit = reader("ProfitRate")
                            End If
                            If Not IsDBNull(reader("OverheadRate")) Then
                                data.LabourOverhead = reader("OverheadRate")
                            End If
                        Case BuildPhaseEnum.Plant
                            If Not IsDBNull(reader("ProfitRate")) Then
                                data.PlantProfit = reader("ProfitRate")
                            End If
                            If Not IsDBNull(reader("OverheadRate")) Then
                                data.PlantOverhead = reader("OverheadRate")
                            End If
                        Case BuildPhaseEnum.Sundries
                            If Not IsDBNull(reader("ProfitRate")) Then
                                data.SundryProfit = reader("ProfitRate")
                            End If
                            If Not IsDBNull(reader("OverheadRate")) Then
                                data.SundryOverhead = reader("OverheadRate")
                            End If
                        Case BuildPhaseEnum.Subcontractors
                            If Not IsDBNull(reader("ProfitRate")) Then
                                data.SubcontractProfit = reader("ProfitRate")
                            End If
                            If Not IsDBNull(reader("OverheadRate")) Then
                                data.SubcontractOverhead = reader("OverheadRate")
                            End If
                    End Select
                End While
            End Using
        End Using

        data.InflationDelayWeeks = CInt(GetMetaData(connection, "JobInflationDelay"))

        ' There is no variation filter here. A later row for the same section overwrites an
        ' earlier one.
        Using inflationCommand As New SqlCeCommand("SELECT PriceBookSectionID, Rate FROM JobInflation", connection)
            Using reader = inflationCommand.ExecuteReader()
                While reader.Read()
                    Select Case CType(reader("PriceBookSectionID"), BuildPhaseEnum)
                        Case BuildPhaseEnum.Materials
                            If Not IsDBNull(reader("Rate")) Then
                                data.MaterialInflation = reader("Rate")
                            End If
                        Case BuildPhaseEnum.Labour
                            If Not IsDBNull(reader("Rate")) Then
                                data.LabourInflation = reader("Rate")
                            End If
                        Case BuildPhaseEnum.Plant
                            If Not IsDBNull(reader("Rate")) Then
                                data.PlantInflation = reader("Rate")
                            End If
                        Case BuildPhaseEnum.Sundries
                            If Not IsDBNull(reader("Rate")) Then
                                data.SundryInflation = reader("Rate")
                            End If
                        Case BuildPhaseEnum.Subcontractors
                            If Not IsDBNull(reader("Rate")) Then
                                data.SubcontractInflation = reader("Rate")
                            End If
                    End Select
                End While
            End Using
        End Using

        '' BarChartStartDate and BarChartEndDate are read from MetaData.
        '' These will only be set when the EstimatorXpress job has opened the Analysis by Gantt window.
        data.BuildProgrammeStartDate = Date.FromOADate(CDbl(GetMetaData(connection, "BarChartStartDate")))
        data.BuildProgrammeEndDate = Date.FromOADate(CDbl(GetMetaData(connection, "BarChartEndDate")))

        data.BuildProgrammeData = New List(Of BuildProgrammeData)
        ' There is no ORDER BY, so rows arrive in the order the database returns them, and the
        ' Reverse below relies on that order.
        Using buildProgrammeCommand As New SqlCeCommand("SELECT BuildPhase, StartDate, Duration, StartDay, StartDateTime, EndDateTime, DurationTimeSpan FROM ChartData", connection)
            Using reader = buildProgrammeCommand.ExecuteReader()
                While reader.Read()
                    Dim buildProgrammeData As New BuildProgrammeData With {
                        .PhaseName = CType(reader("BuildPhase"), String)
                    }
                    If Not IsDBNull(reader("StartDate")) Then
                        buildProgrammeData.StartDate = Date.FromOADate(reader("StartDate"))
                    End If
                    If Not IsDBNull(reader("StartDay")) Then
                        buildProgrammeData.StartDay = reader("StartDay")
                    End If
                    If Not IsDBNull(reader("Duration")) Then
                        buildProgrammeData.DurationDays = reader("Duration")
                    End If
                    ' Example: StartDay 3 with Duration 4 gives EndDay 7, and EndDate is four
                    ' calendar days after StartDate. A NULL Duration leaves DurationDays at its
                    ' default.
                    buildProgrammeData.EndDay = buildProgrammeData.StartDay + buildProgrammeData.DurationDays
                    buildProgrammeData.EndDate = buildProgrammeData.StartDate.AddDays(buildProgrammeData.DurationDays)

                    If Not IsDBNull(reader("StartDateTime")) Then
                        buildProgrammeData.StartDateTime = Date.FromOADate(reader("StartDateTime"))
                    Else
                        '' We must set the values to something
                        '' If a Job was created before, for example, version 6.0 then these values will be NULL 
                        '' but the BarChartStartDate and BarChartEndDate will be filled.
                        '' In order to discern between 'not yet set' and 'not set because user has not opened build programme window yet'
                        '' We can check for the BarChartStartDate and BarChartEndDate on the JobData object
                        buildProgrammeData.StartDateTime = buildProgrammeData.StartDate
                    End If

                    If Not IsDBNull(reader("EndDateTime")) Then
                        buildProgrammeData.EndDateTime = Date.FromOADate(reader("EndDateTime"))
                    Else
                        '' We must set the values to something
                        '' If a Job was created before, for example, version 6.0 then these values will be NULL 
                        '' but the BarChartStartDate and BarChartEndDate will be filled.
                        '' In order to discern between 'not yet set' and 'not set because user has not opened build programme window yet'
                        '' We can check for the BarChartStartDate and BarChartEndDate on the JobData object
                        buildProgrammeData.EndDateTime = buildProgrammeData.EndDate
                    End If

                    If Not IsDBNull(reader("DurationTimeSpan")) Then
                        ' XmlConvert reads ISO 8601 durations, so "PT8H" is 8 hours and "P1DT2H"
                        ' is 26 hours. Text in any other form throws FormatException.
                        buildProgrammeData.Duration = XmlConvert.ToTimeSpan(reader("DurationTimeSpan"))
                    Else
                        buildProgrammeData.Duration = TimeSpan.Zero
                    End If


                    data.BuildProgrammeData.Add(buildProgrammeData)
                End While
            End Using
        End Using
        '' Reverse the order so that they appear as per the build programme window
        data.BuildProgrammeData.Reverse()

        '' Use this when adding items to the build programme
        Dim outputBuildPhaseNameLookup As New Dictionary(Of String, String)
        '' Get a lookup table for the deprecated names to be used in outputs
        '' If set, then we should use this in outputs instead of BuildPhaseName
        '' This is done so that we can have different names of BuildPhases that can be summarised under a single name
        '' on the Quote. e.g. Fuzzy Logic and Fuzzy Logic Add-ons. Both are listed under Labour in the build programme
        '' but we want to list them as different build phases on the quote.
        '' BuildPhaseName = 'Fuzzy Logic Add-ons'
        '' BuildPhaseNameInOutputs = 'Fuzzy Logic'
        Using buildPhasesCommand As New SqlCeCommand("SELECT BuildPhaseName, BuildPhaseNameInOutputs FROM BuildPhases", connection)
            Using reader = buildPhasesCommand.ExecuteReader()
                While reader.Read()
                    If Not IsDBNull(reader("BuildPhaseName")) AndAlso
                        Not IsDBNull(reader("BuildPhaseNameInOutputs")) AndAlso
                        reader("BuildPhaseNameInOutputs").ToString.Length > 0 Then
                        ' Add throws ArgumentException if a BuildPhaseName repeats. Rows with an
                        ' empty output name are left out, so those phases fall back to their own
                        ' name.
                        outputBuildPhaseNameLookup.Add(reader("BuildPhaseName").ToString(), reader("BuildPhaseNameInOutputs").ToString())
                    End If
                End While
            End Using
        End Using
        Dim outputBuildPhaseName As String = Nothing
        For Each dataItem In data.BuildProgrammeData
            ' Several phases may share one output name. A phase with no entry uses its own name.
            If outputBuildPhaseNameLookup.TryGetValue(dataItem.PhaseName, outputBuildPhaseName) Then
                dataItem.PhaseNameForOutputs = outputBuildPhaseName
            Else
                dataItem.PhaseNameForOutputs = dataItem.PhaseName
            End If
        Next

        '' ChartDataLinks can be null
        '' If the user loads or creates a new job they won't appear until they open the Gantt Chart WorkProgramme dialog
        If DoesTableExist("ChartDataLinks", connection) Then
            data.BuildProgrammeLinkData = New List(Of BuildProgrammeLinkData)
            Using buildProgrammeLinkCommand As New SqlCeCommand("SELECT BuildPhase, Predecessor, LinkType, LinkLag, LinkLagWorkingTime FROM ChartDataLinks", connection)
                Using reader = buildProgrammeLinkCommand.ExecuteReader()
                    While reader.Read()
                        '' First extract the value
                        Dim lagDays As Integer = reader("LinkLag")
                        '' This used to be a measure in Days, now it's as a TimeSpan
                        '' So if the database row has a value for LinkLagWorkingTime then use this otherwise convert Lag in Days to a TimeSpan
                        Dim lagTimeSpan As TimeSpan
                        ' Only LinkLagWorkingTime may be NULL, because LinkLag is converted above
                        ' with no NULL check. In the fallback, a lag of 2 days becomes 48 hours of
                        ' calendar time, and a negative lag gives a negative span.
                        If Not IsDBNull(reader("LinkLagWorkingTime")) Then
                            lagTimeSpan = XmlConvert.ToTimeSpan(reader("LinkLagWorkingTime"))
                        Else
                            lagTimeSpan = TimeSpan.FromHours(24 * lagDays)
                        End If
                        Dim link As New BuildProgrammeLinkData With {
                            .BuildPhaseName = reader("BuildPhase"),
                            .PredecessorName = reader("Predecessor"),
                            .LinkType = reader("LinkType"),
                            .LinkLag = lagDays,
                            .LinkLagWorkingTime = lagTimeSpan
                        }
                        data.BuildProgrammeLinkData.Add(link)
                    End While
                End Using
            End Using
        End If

        If DoesTableExist("WorkingTimes", connection) Then
            '' Working times are always written
            Using workingTimesCommand As New SqlCeCommand("SELECT DayOfWeek, StartTime, EndTime FROM WorkingTimes ORDER BY Id", connection)
                Using reader = workingTimesCommand.ExecuteReader()
                    ' The list is created only when the table exists. An existing but empty table
                    ' gives an empty list, while a missing table leaves WorkingTimes unassigned.
                    data.WorkingTimes = New List(Of WorkingTime)
                    While reader.Read()
                        Dim workingTime As New WorkingTime With {
                            .DayOfWeek = reader("DayOfWeek"),
                            .StartTime = XmlConvert.ToTimeSpan(reader("StartTime")),
                            .EndTime = XmlConvert.ToTimeSpan(reader("EndTime"))
                        }
                        data.WorkingTimes.Add(workingTime)
                    End While
                End Using
            End Using
        Else
            '' Leave it as null. This is different from being empty. No table also means no working times. But this is invalid. So the concept of [] is not relevant here.
        End If

        data.PriceBreakdownData = New List(Of PriceBreakdownData)
        ' Every column except CustomerFriendlyResourceDescription must be non-NULL. Casting DBNull
        ' to String, Date, Double or Boolean throws InvalidCastException and aborts the whole
        ' read.
        Using priceBreakdownCommand As New SqlCeCommand("SELECT * FROM PriceBreakdownXconnex", connection)
            Using reader = priceBreakdownCommand.ExecuteReader()
                While reader.Read()
                    ' The four cost figures are rounded to 2 places with Math.Round's default
                    ' to-even rule, so 2.125 becomes 2.12. The other amounts keep full precision.
                    ' StartDate goes through CDate, so this column must hold a date, unlike the
                    ' OLE Automation numbers in ChartData.
                    Dim priceBreakdownData As New PriceBreakdownData With {
                        .PhaseName = CType(reader("PhaseName"), String),
                        .PhaseNameToUseInOutputs = CType(reader("PhaseNameToUseInOutputs"), String),
                        .StartDate = CDate(reader("StartDate")),
                        .DurationDays = CInt(reader("DurationDays")),
                        .ItemUsedFor = CType(reader("ItemUsedFor"), String),
                        .ResourceDescription = CType(reader("ResourceDescription"), String),
                        .CustomerFriendlyResourceDescription = If(IsDBNull(reader("CustomerFriendlyResourceDescription")), Nothing, CType(reader("CustomerFriendlyResourceDescription"), String)),
                        .TypeOfResource = CType(reader("TypeOfResource"), String),
                        .CostExVatIncProfitIncInflation = Math.Round(CDbl(reader("Cost_ExVat_IncProfit_IncInflation")), 2),
                        .CostExVatIncProfitExInflation = Math.Round(CDbl(reader("Cost_ExVat_IncProfit_ExInflation")), 2),
                        .CostInputVatIncProfitIncInflation = Math.Round(CDbl(reader("Cost_InputVat_IncProfit_IncInflation")), 2),
                        .CostInputVatIncProfitExInflation = Math.Round(CDbl(reader("Cost_InputVat_IncProfit_ExInflation")), 2),
                        .IsProvisionalSum = CBool(reader("IsProvisionalSum")),
                        .ResourceCostIncludingTotalWastage = CDbl(reader("ResourceCostIncludingTotalWastage")),
                        .ResourceCode = CDbl(reader("ResourceCode")),
                        .ResourcePurchaseCost = CDbl(reader("ResourcePurchaseCost")),
                        .ResourcePurchaseUnit = CType(reader("ResourcePurchaseUnit"), String),
                        .ResourceType = CType(reader("ResourceType"), String),
                        .ResourceQuantityIncludingWastageAlteringOrderQuantity = CDbl(reader("ResourceQuantityIncludingWastageAlteringOrderQuantity"))
                        }
                    ' This is the same fallback as for build programme phases: a blank output name
                    ' means the phase name is used.
                    If String.IsNullOrWhiteSpace(priceBreakdownData.PhaseNameToUseInOutputs) Then
                        priceBreakdownData.PhaseNameToUseInOutputs = priceBreakdownData.PhaseName
                    End If
                    data.PriceBreakdownData.Add(priceBreakdownData)
                End While
            End Using
        End Using

        data.Assumptions = New List(Of String)
        data.Omissions = New List(Of String)
        ' ORDER BY keeps the stored order inside each list. Rows with NULL text are dropped, and
        ' IsAssumption must be non-NULL on the others, since CBool of DBNull throws.
        Using assumptionsAndOmissionCommand As New SqlCeCommand("SELECT TextValue, IsAssumption FROM AssumptionsAndOmissions ORDER BY OrderOfItems;", connection)
            Using reader = assumptionsAndOmissionCommand.ExecuteReader()
                Dim textValue As String
                Dim isAssumption As Boolean
                While reader.Read()
                    If Not IsDBNull(reader("TextValue")) Then
                        textValue = CType(reader("TextValue"), String)
                        isAssumption = CBool(reader("IsAssumption"))
                        If isAssumption Then
                            data.Assumptions.Add(textValue)
                        Else
                            data.Omissions.Add(textValue)
                        End If
                    End If
                End While
            End Using
        End Using 


        '' Quote tax settings have been saved as an XML document
        Dim quoteSettings As String = Nothing
        '' Only get the latest. Row not in order but ID is identity so is unique and adds in order
        Using quoteTaxSettingsCommand As New SqlCeCommand("SELECT TOP 1 ID, Settings FROM Quotes WHERE Target = 0 ORDER BY ID DESC;", connection)
            Using reader = quoteTaxSettingsCommand.ExecuteReader()
                ' TOP 1 yields at most one row, so this loop runs once at most.
                While reader.Read()
                    If Not IsDBNull(reader("Settings")) Then
                        Dim settingsBytes As Byte() = CType(reader("Settings"), Byte())
                        If settingsBytes IsNot Nothing Then
                            ' ASCII decoding turns every byte above 127 into '?', so non-ASCII
                            ' text in the settings does not survive.
                            quoteSettings = System.Text.Encoding.ASCII.GetString(settingsBytes)
                        End If
                    End If
                End While
            End Using
        End Using
        ' QuoteHasSettings ends True only when all five elements are found and parse. Each later
        ' step clears it before trying, so one failure stops the chain, but values already parsed
        ' stay on data. Example: tax type and fixed tax parse but percentage tax is missing, so
        ' QuoteTaxType and QuoteFixedTax are set while QuoteHasSettings is False.
        If Not String.IsNullOrWhiteSpace(quoteSettings) Then
            ' Malformed XML is swallowed by the Catch. The job still loads with Success True and
            ' whatever quote values were set before the error.
            Try
                Dim doc As New XmlDocument()
                doc.LoadXml(quoteSettings)
                '' Assume data.QuoteHasSettings is false
                Dim nodeList = doc.GetElementsByTagName("QuoteTaxType")
                Dim taxTypeValue As JobData.QuoteTaxTypeEnum
                ' GetElementsByTagName searches the whole document, and only the first match is
                ' used.
                If nodeList.Count > 0 AndAlso System.Enum.TryParse(nodeList(0).InnerText, taxTypeValue) Then
                    data.QuoteTaxType = taxTypeValue
                    data.QuoteHasSettings = True
                End If
                If data.QuoteHasSettings Then
                    nodeList = doc.GetElementsByTagName("QuoteFixedTax")
                    data.QuoteHasSettings = False
                    Dim fixedTaxValue As Double
                    ' Double.TryParse uses the current culture. "12.5" fails where the decimal
                    ' separator is a comma, and QuoteHasSettings then stays False.
                    If nodeList.Count > 0 AndAlso Double.TryParse(nodeList(0).InnerText, fixedTaxValue) Then
                        data.QuoteFixedTax = fixedTaxValue
                        data.QuoteHasSettings = True
                    End If
                End If
                If data.QuoteHasSettings Then
                    nodeList = doc.GetElementsByTagName("QuotePercentageTax")
                    data.QuoteHasSettings = False
                    Dim percentageTaxValue As Double
                    If nodeList.Count > 0 AndAlso Double.TryParse(nodeList(0).InnerText, percentageTaxValue) Then
                        data.QuotePercentageTax = percentageTaxValue
                        data.QuoteHasSettings = True
                    End If
                End If
                If data.QuoteHasSettings Then
                    nodeList = doc.GetElementsByTagName("IncludeInflation")
                    data.QuoteHasSettings = False
                    Dim includeInflationValue As Boolean
                    ' Boolean.TryParse accepts only "True" or "False" in any letter case, so "1"
                    ' or "yes" fail.
                    If nodeList.Count > 0 AndAlso Boolean.TryParse(nodeList(0).InnerText, includeInflationValue) Then
                        data.QuoteIncludeInflation = includeInflationValue
                        data.QuoteHasSettings = True
                    End If
                End If
                If data.QuoteHasSettings Then
                    nodeList = doc.GetElementsByTagName("UseFriendlyNames")
                    data.QuoteHasSettings = False
                    Dim useCustomerFriendlyNames As Boolean
                    If nodeList.Count > 0 AndAlso Boolean.TryParse(nodeList(0).InnerText, useCustomerFriendlyNames) Then
                        data.QuoteUseCustomerFriendlyNames = useCustomerFriendlyNames
                        data.QuoteHasSettings = True
                    End If
                End If
            Catch ex As Exception
                '' Ignore any error with reading Quote data
            End Try
        End If
        ' Success is set only when every read above has finished. A query or conversion failure
        ' throws past this line, and the caller sees the exception.
        result.Success = True
    End Sub

    ''' <summary>
    ''' An empty filename opens a file dialog, which needs a UI thread. Cancelling returns a result
    ''' with no ErrorMessage and Success False. Data is read from a temp copy of the embedded
    ''' database, never from the job file itself.
    ''' </summary>
    Public Shared Function GetJobData(filename As String) As JobDataResult
        Dim result As New JobDataResult
        '' If not provided, we should show a file dialog
        If String.IsNullOrEmpty(filename) Then
            filename = BrowseForFile()
            If String.IsNullOrEmpty(filename) Then
                Return result
            End If
        End If

        If Not File.Exists(filename) Then
            result.ErrorMessage = $"Cannot find the file '{filename}'"
            Return result
        End If
        '' WE can't delete it here as file is in use
        '' Must delete at start
        If Not DeleteTempFile() Then
            result.ErrorMessage = "DeleteTempFile failed"
            Return result
        End If

        If Not ExtractEstimateSettingsDatabase(filename) Then
            result.ErrorMessage = "Unable to extract EstimateSettings database: " & filename & ". The file may be in use or read-only."
            Return result
        End If

        Using connection As New SqlCeConnection(GetConnectionString(GetTempEstimateSettingsFilePath(), "AWXL"))
            connection.Open()
            result.Result.Filename = filename
            GetJobDataInternal(connection, result)
            connection.Close()
        End Using

        '' Don't delete it here in case we update this temp file and then save it back to filename

        Return result
    End Function

    ''' <summary>
    ''' Counts matching rows in INFORMATION_SCHEMA.TABLES: 0 means missing and anything else means
    ''' present. A result that does not parse as Integer counts as missing.
    ''' </summary>
    Protected Shared Function DoesTableExist(tableName As String, connection As SqlCeConnection) As Boolean
        Dim existCount As Integer

        Using tableExistsCommand As New SqlCeCommand("SELECT COUNT(*) FROM INFORMATION_SCHEMA.TABLES WHERE TABLE_NAME = @a", connection)
            tableExistsCommand.Parameters.AddWithValue("@a", tableName)
            '' Will return either 0 or 1
            If Not Integer.TryParse(tableExistsCommand.ExecuteScalar().ToString(), existCount) Then
                existCount = 0
            End If
        End Using
        Return existCount <> 0
    End Function

    ''' <summary>
    ''' Always opens the file dialog.
    ''' </summary>
    Public Shared Function GetJobData() As JobDataResult
        Return GetJobData(CType(Nothing, String))
    End Function

    ''' <summary>
    ''' Works on a fresh extract in the temp folder, edits ChartData, BuildPhases and MetaData
    ''' there, then writes that file back as the archive entry. Errors come back as ErrorMessage
    ''' with the exception text. Success is True only after the archive is saved.
    ''' </summary>
    Public Shared Function UpdateBuildProgramme(filename As String, data As List(Of BuildProgrammeData)) As UpdateBuildProgrammeResult
        Dim result As New UpdateBuildProgrammeResult
        If String.IsNullOrEmpty(filename) Then
            result.ErrorMessage = "Filename missing"
            Return result
        End If

        If data Is Nothing OrElse
            data.Count = 0 Then
            result.ErrorMessage = "No build programme data found"
            Return result
        End If

        '' WE can't delete it here as file is in use
        '' Must delete at start
        If Not DeleteTempFile() Then
            result.ErrorMessage = "DeleteTempFile failed"
            Return result
        End If

        If Not ExtractEstimateSettingsDatabase(filename) Then
            result.ErrorMessage = "Unable to extract EstimateSettings database: " & filename & ". The file may be in use or read-only."
            Return result
        End If

        Try
            Using connection As New SqlCeConnection(GetConnectionString(GetTempEstimateSettingsFilePath(), "AWXL"))
                connection.Open()

                '' First make sure that all BuildPhases contained in data exist
                '' If not, add it

                '' Now we store the start date for all in ChartData. 
                '' In PJX we store a TimeSpan, the time from midnight

                '' In ChartData (the build programme) we have StartDay. 
                '' "AWT-18 : StartDay is the starting Day (numerically, starting from 1) for this build phase on the 
                '' build programme. (The first day is 1, the second day is 2, and so on.) For the construction phase
                '' this value is 1, since a build starts on the first day."
                '' We will deal with this first

                '' So if we take a start time of 7am
                '' If there's a job on Monday and Tuesday and we add a new build phase on Wednesday we will have a start time of
                '' Wed at 7am
                '' we deal with that by using a zero-based structure. Midnight of Monday is 1. Midnight of Wednesday is 3
                '' If we move the job so that it starts on Tuesday, we need to change the StartDate, StartDay and StartDateTime.
                '' The Tuesday build phase start day should now be set to 1
                '' and the Wednesday build start day should now be 2

                '' So job starts Tue and ends Thurs
                '' After we import we move the job to Wednesday going forward
                '' We have new row with a start date of Fri.
                '' We will have the job starting on Wed and ends Fri
                '' We find that we must move everything back as the job must start ON THE SAME DAY as the minimum value
                '' in our buildprogrammedata.
                '' Wed and Fri becomes Tue and Thurs

                '' This is done by finding the minimum value across ALL the BuildProgramme items. 
                '' Of course if the user has made all cells TBC then there is no BuildProgramme
                Dim minAllStartDates As Date = (From x In data Select x.StartDate).Min()

                '' Get the start date of the minimum value from existing items (skipping any pre-existing TBCs)
                '' This value is the one that should remain constant
                Dim minExistingStartDate As Date
                ' TBC rows have no positive duration, so only scheduled rows set the existing
                ' base. StartDate here is an OLE Automation date number, hence CDbl and
                ' FromOADate, with .Date dropping the time.
                Using command As New SqlCeCommand("SELECT MIN(StartDate) FROM ChartData WHERE Duration > 0", connection)
                    '' Make sure we skip TBCs
                    Dim val = command.ExecuteScalar()
                    '' Could be DBNull
                    If val IsNot Nothing AndAlso Not IsDBNull(val) Then
                        minExistingStartDate = Date.FromOADate(CDbl(val)).Date
                    Else
                        '' Assume that everything is TBC
                        minExistingStartDate = minAllStartDates.Date
                    End If
                End Using

                '' First get a dictionary that maps from what we want to display in the output to the actual phase name
                Dim outputBuildPhaseNameLookup As New Dictionary(Of String, String)
                Using command As New SqlCeCommand("SELECT BuildPhaseName, BuildPhaseNameInOutputs FROM BuildPhases", connection)
                    Using reader = command.ExecuteReader()
                        While reader.Read()
                            If Not IsDBNull(reader("BuildPhaseName")) AndAlso
                                Not IsDBNull(reader("BuildPhaseNameInOutputs")) AndAlso
                                reader("BuildPhaseNameInOutputs").ToString.Length > 0 Then
                                ' This is the reverse of the lookup used when reading: output name
                                ' to real phase name. Two phases sharing one output name make Add
                                ' throw. The whole update then ends in the Catch below with an
                                ' error message, and the job file is not touched.
                                outputBuildPhaseNameLookup.Add(reader("BuildPhaseNameInOutputs").ToString(), reader("BuildPhaseName").ToString())
                            End If
                        End While
                    End Using
                End Using
                Dim phaseName As String = Nothing
                ' This rewrites PhaseName on the caller's own items, so the list passed in comes
                ' back changed. An item with no PhaseNameForOutputs gets a PhaseName of Nothing.
                For Each dataItem In data
                    If dataItem.PhaseNameForOutputs IsNot Nothing AndAlso
                        outputBuildPhaseNameLookup.TryGetValue(dataItem.PhaseNameForOutputs, phaseName) Then
                        dataItem.PhaseName = phaseName
                    Else
                        dataItem.PhaseName = dataItem.PhaseNameForOutputs
                    End If
                Next

                Dim startDayAdjustment As Integer = 0
                ' Worked example with both dates at midnight: the earliest existing scheduled
                ' start is Wednesday and the earliest start in data is Monday. The adjustment is
                ' 2, existing scheduled rows move two StartDays later, and Monday becomes the
                ' base. When data starts on or after the existing base, nothing shifts and the
                ' existing base is kept.
                If minExistingStartDate > minAllStartDates Then
                    startDayAdjustment = (minExistingStartDate - minAllStartDates.Date).Days
                    '' We need to shift everything down
                    '' So all need to have an updated start day with the value 
                    Using command As New SqlCeCommand("UPDATE ChartData SET StartDay = StartDay + @a WHERE Duration > 0", connection)
                        ' Only rows with a positive Duration move. TBC rows keep their StartDay.
                        command.Parameters.AddWithValue("@a", startDayAdjustment)
                        command.ExecuteNonQuery()
                    End Using
                    ' From here on, every StartDay written below is counted from this date.
                    minExistingStartDate = minAllStartDates.Date
                End If

                For Each item In data
                    '' Now check for the build phase in ChartData
                    Using command As New SqlCeCommand("SELECT COUNT(*) FROM ChartData WHERE BuildPhase = @a", connection)
                        command.Parameters.AddWithValue("@a", item.PhaseName)
                        If CInt(command.ExecuteScalar()) > 0 Then
                            '' exists, update
                            Using updateCommand As New SqlCeCommand("UPDATE ChartData SET Duration = @a, StartDay = @b WHERE BuildPhase = @c", connection)
                                ' Both values count whole calendar days and drop times of day.
                                ' Example: base Monday, start Monday 07:00, end Wednesday 17:00
                                ' gives Duration 2 and StartDay 0.
                                updateCommand.Parameters.AddWithValue("@a", (item.EndDate.Date - item.StartDate.Date).Days)
                                updateCommand.Parameters.AddWithValue("@b", (item.StartDate.Date - minExistingStartDate).Days)
                                updateCommand.Parameters.AddWithValue("@c", item.PhaseName)
                                updateCommand.ExecuteNonQuery()
                            End Using
                        Else
                            '' Doesn't exist in ChartData. INSERT
                            Using addCommand As New SqlCeCommand("INSERT INTO ChartData (BuildPhase, Duration, StartDay) VALUES (@a, @b, @c)", connection)
                                addCommand.Parameters.AddWithValue("@a", item.PhaseName)
                                addCommand.Parameters.AddWithValue("@b", (item.EndDate.Date - item.StartDate.Date).Days)
                                addCommand.Parameters.AddWithValue("@c", (item.StartDate.Date - minExistingStartDate).Days)
                                addCommand.ExecuteNonQuery()
                            End Using
                        End If
                    End Using

                    '' 7/11/2023
                    '' Add the build phase if it appears in the build programme (omnissions are not shown)
                    '' and if not already added to BuildPhases
                    Using command As New SqlCeCommand("SELECT COUNT(*) FROM BuildPhases WHERE BuildPhaseName = @a", connection)
                        command.Parameters.AddWithValue("@a", item.PhaseName)
                        ' Phases are checked one item at a time, so an ID added for one item is
                        ' seen by the MAX query for the next.
                        If CInt(command.ExecuteScalar()) = 0 Then
                            '' No record so add
                            Dim maxBuildPhaseId As Integer
                            Using buildPhaseCommand As New SqlCeCommand("SELECT MAX(BuildPhaseID) + 1 FROM BuildPhases", connection)
                                maxBuildPhaseId = buildPhaseCommand.ExecuteScalar()
                            End Using
                            Using addCommand As New SqlCeCommand("INSERT INTO BuildPhases (BuildPhaseID, BuildPhaseName, BuildPhaseColour, BuildPhaseNameInOutputs, UseQuoteSettingsFromOriginalBuildPhaseName) VALUES (@a, @b, 'Blue', @b, 1)", connection)
                                addCommand.Parameters.AddWithValue("@a", maxBuildPhaseId)
                                addCommand.Parameters.AddWithValue("@b", item.PhaseName)
                                addCommand.ExecuteNonQuery()
                            End Using
                        End If
                    End Using

                Next

                ' Stored as the text "True". SetMetaData updates an existing row or adds one.
                SetMetaData(connection, "BuildProgrammeGanttChartUpdatedByPJX", "True")

                ' Closing releases the temp database so CreateEntryFromFile below can read it. The
                ' job file is only opened after every database change has succeeded.
                connection.Close()
            End Using
        Catch ex As Exception
            '' Use APEX +Flows+ 2236 - databases outside of PJXL
            result.ErrorMessage = "Unable to update data." & vbNewLine & ex.ToString()
            ' Nothing has been written to the job file at this point. Only the temp copy holds
            ' partial changes.
            Return result
        End Try

        '' Replace file using ZipArchive
        '' Even though we made our changes on temp file before we access the file, the file may be in use or read-only
        Try
            ' Update mode needs write access to the job file. A read-only or locked file ends in
            ' the Catch, with the changes kept only in the temp copy.
            Using archive As ZipArchive = ZipFile.Open(filename, ZipArchiveMode.Update)
                Dim existingEntry = archive.GetEntry(_entryName)
                If existingEntry IsNot Nothing Then
                    ' CreateEntryFromFile adds a second entry with the same name rather than
                    ' replacing it, so the old entry is removed first.
                    existingEntry.Delete()
                End If
                archive.CreateEntryFromFile(GetTempEstimateSettingsFilePath(), _entryName)
            End Using
        Catch ex As Exception
            '' Use APEX +Flows+ 2236 - databases outside of PJXL
            result.ErrorMessage = "Unable to save changes to " & filename & vbNewLine & ex.ToString()
            Return result
        End Try
        result.Success = True
        Return result
    End Function

    ''' <summary>
    ''' Any failure, including a cancelled dialog, gives Nothing, and the ErrorMessage is lost.
    ''' </summary>
    Public Shared Function GetJobDataAsXmlString(filename As String) As String
        Dim result As JobDataResult = GetJobData(filename)
        If result Is Nothing Then
            Return Nothing
        End If

        If Not result.Success Then
            Return Nothing
        End If

        Dim serializer As New XmlSerializer(GetType(JobData))
        Using sw As New StringWriter
            serializer.Serialize(sw, result.Result)
            Return sw.ToString
        End Using
    End Function

    ''' <summary>
    ''' Reads the application's per-user recent-job list from roaming app data. A missing file gives
    ''' an empty list, not Nothing. Rows come newest accessed first, and FileName must be non-NULL
    ''' on every row.
    ''' </summary>
    Public Shared Function GetRecentJobs() As List(Of RecentJobData)
        Dim result As New List(Of RecentJobData)
        Dim filename = DirectoryHelper.PathCombine(FolderLocations.RoamingAppDataFolder, "EstimatorXpress10\SystemSettings.sdf")
        If Not File.Exists(filename) Then
            Return result
        End If

        Using connection As New SqlCeConnection(GetConnectionString(filename, "AWXL"))
            connection.Open()

            Using command As New SqlCeCommand("SELECT FileName, JobNumber, JobName, JobDescription, LastModifiedDate FROM MyJobs ORDER BY LastAccessed DESC", connection)
                Using reader = command.ExecuteReader()
                    While reader.Read()
                        Dim data As New RecentJobData With {
                            .Filename = CType(reader("FileName"), String)
                        }
                        If Not IsDBNull(reader("JobNumber")) Then
                            data.JobNumber = CType(reader("JobNumber"), String)
                        End If
                        If Not IsDBNull(reader("JobName")) Then
                            data.JobName = CType(reader("JobName"), String)
                        End If
                        If Not IsDBNull(reader("JobDescription")) Then
                            data.JobDescription = CType(reader("JobDescription"), String)
                        End If
                        If Not IsDBNull(reader("LastModifiedDate")) Then
                            data.LastModified = Date.FromOADate(reader("LastModifiedDate"))
                        End If
                        result.Add(data)
                    End While
                End Using
            End Using

            connection.Close()
        End Using

        Return result
    End Function

    ''' <summary>
    ''' Never returns Nothing. An empty list serializes to an empty root element.
    ''' </summary>
    Public Shared Function GetRecentJobsAsXmlString() As String
        Dim result As List(Of RecentJobData) = GetRecentJobs()

        Dim serializer As New XmlSerializer(GetType(List(Of RecentJobData)))
        Using sw As New StringWriter
            serializer.Serialize(sw, result)
            Return sw.ToString
        End Using
    End Function

    ''' <summary>
    ''' Returns Nothing when the dialog is cancelled. The filter shows only .exjob files.
    ''' </summary>
    Private Shared Function BrowseForFile() As String
        Dim result As String = Nothing
        Using dialog As New OpenFileDialog() With
            {
                .FileName = "",
                .Multiselect = False,
                .AutoUpgradeEnabled = True,
                .AddExtension = True,
                .Title = "Import",
                .CheckFileExists = True,
                .CheckPathExists = True,
                .Filter = String.Format("{0} (*{1})|*{1}", "EstimatorXpress Job", ".exjob")
            }
            If dialog.ShowDialog = DialogResult.OK Then
                result = dialog.FileName
            End If
        End Using

        Return result
    End Function

    ''' <summary>
    ''' Returns False only when the delete throws, for example while another process still holds the
    ''' file open.
    ''' </summary>
    Private Shared Function DeleteTempFile() As Boolean
        '' We want to be sure that there is no EstimatorXpress file in the AWorks (temp) folder
        '' If there is, there's always the risk that there is an old file not related to what we're opening
        Dim tempFilePath = GetTempEstimateSettingsFilePath()
        Try
            If File.Exists(tempFilePath) Then
                File.Delete(tempFilePath)
            End If
            Return True
        Catch ex As Exception
            _logger?.ErrorException($"DeleteTempFile: {tempFilePath}", ex)
        End Try

        Return False
    End Function

    ''' <summary>
    ''' Extract database contained within EstimatorXpress JOB to EstimateSettings.sdf in Temp Folder.
    ''' </summary>
    ''' <param name="exJobFile">Full path to .exjob file.</param>
    ''' <returns>True if successful.</returns>
    Private Shared Function ExtractEstimateSettingsDatabase(exJobFile As String) As Boolean
        '' Use APEX +Flows+ 2236 - databases outside of PJXL
        Try
            ' Opened read-only, so the job file is not changed. Returns False when the entry is
            ' absent or any error occurs; errors are logged, not thrown.
            Using archive As ZipArchive = ZipFile.OpenRead(exJobFile)
                Dim entry = archive.GetEntry(_entryName)
                If entry IsNot Nothing Then
                    entry.ExtractToFile(GetTempEstimateSettingsFilePath())
                    Return True
                End If
            End Using
        Catch ex As Exception
            _logger?.ErrorException($"ExtractEstimateSettingsDatabase: {exJobFile}", ex)
        End Try

        Return False
    End Function

    ''' <summary>
    ''' Units: AutoshrinkThreshold is percent of free space, MaxBufferSize is in KB, MaxDatabaseSize
    ''' is in MB, and FlushInterval is in seconds.
    ''' </summary>
    Private Shared Function GetConnectionString(databaseFile As String, password As String) As String
        Dim builder As New SqlCeConnectionStringBuilder With {
            .AutoshrinkThreshold = 10,
            .DataSource = databaseFile,
            .Password = password,
            .MaxBufferSize = 8192,
            .MaxDatabaseSize = 128,
            .FlushInterval = 10
        }
        Return builder.ConnectionString
    End Function

    ''' <summary>
    ''' When a name repeats, ExecuteScalar returns the first row only. No row gives Nothing, and a
    ''' row with a NULL FieldValue throws on the String cast.
    ''' </summary>
    Private Shared Function GetMetaData(connection As SqlCeConnection, fieldName As String) As String
        Using command As New SqlCeCommand("SELECT FieldValue FROM MetaData WHERE FieldName = @a", connection)
            command.Parameters.AddWithValue("@a", fieldName)
            Dim result = command.ExecuteScalar()
            If result Is Nothing Then
                Return Nothing
            End If

            Return CType(result, String)
        End Using
    End Function

    ''' <summary>
    ''' Insert-or-update by name. The UPDATE changes every row with that name.
    ''' </summary>
    Private Shared Sub SetMetaData(connection As SqlCeConnection, fieldName As String, fieldValue As String)
        Using command As New SqlCeCommand("SELECT COUNT(*) FROM MetaData WHERE FieldName = @a", connection)
            command.Parameters.AddWithValue("@a", fieldName)
            If CInt(command.ExecuteScalar()) > 0 Then
                '' exists, update
                Using updateCommand As New SqlCeCommand("UPDATE MetaData SET FieldValue = @a WHERE FieldName = @b", connection)
                    updateCommand.Parameters.AddWithValue("@a", fieldValue)
                    updateCommand.Parameters.AddWithValue("@b", fieldName)
                    updateCommand.ExecuteNonQuery()
                End Using
            Else
                '' Doesn't exist, add
                Using addCommand As New SqlCeCommand("INSERT INTO MetaData (FieldName, FieldValue) VALUES (@a, @b)", connection)
                    addCommand.Parameters.AddWithValue("@a", fieldName)
                    addCommand.Parameters.AddWithValue("@b", fieldValue)
                    addCommand.ExecuteNonQuery()
                End Using
            End If
        End Using
    End Sub


    ''' <summary>
    ''' Sits in the user's temp folder under the fixed entry name.
    ''' </summary>
    Private Shared Function GetTempEstimateSettingsFilePath() As String
        Return DirectoryHelper.PathCombine(Path.GetTempPath(), _entryName)
    End Function


End Class
End Namespace
