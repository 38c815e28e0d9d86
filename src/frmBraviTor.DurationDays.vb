' Runs a raster model over every time step of a date range and builds per-cell duration products
' (step counts, start day, sum, minimum, maximum, and from these duration days, mean and standard
' deviation) for the DD and MCDD categories. RAEPrep and BindModelParameters set up the shared
' raster model _RM. StepThroughDuration walks _TimeStepDT row by row, and after CreateModelForDate
' runs for a row, the Create methods combine the map-algebra input [ModelValue] with their raster
' from the previous step. _FirstPass decides whether a product starts fresh or builds on that
' previous raster. Standard deviation needs the means, so it is built in a second pass over the
' same rows. The remaining helpers update form controls from the model header and snap the end
' date to whole periods.
Option Strict On
Option Explicit On
Imports System.Data.SqlServerCe
Imports System.Data.OleDb
Imports System.Xml
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.GeoAnalyst
Imports ESRI.ArcGIS.DataSourcesRaster
Imports ESRI.ArcGIS.DataSourcesGDB
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.ArcMapUI
Partial Public Class frmBraviTor
    Inherits Form

#Region "Model Execute Module"
    ''' <summary>
    ''' Binds each parameter raster in _ParameterInfoCollection into _RM under its parameter name,
    ''' so expressions can refer to it by that name. Each entry is an Object array with the name at
    ''' index 2 and the raster at index 3. The collection is 1-based, so the loop runs from 1 to
    ''' Count.
    ''' </summary>
    Private Sub BindModelParameters()
        Try
            AddLogText("Binding model parameters...", LogLabel.LabelNone, False, False, False, True)
            Dim ParamInfo() As Object
            For ParameterIndex As Integer = 1 To _ParameterInfoCollection.Count
                ParamInfo = CType(_ParameterInfoCollection(ParameterIndex), Object())
                ' A missing raster ends the loop with only a log entry and no exception. Rasters
                ' bound before it stay bound in _RM.
                If ParamInfo(3) Is Nothing Then
                    AddLogText("Could not bind parameter", LogLabel.LabelError, False, False, False, True)
                    Exit Sub
                End If
                _RM.BindRaster(CType(ParamInfo(3), IRaster), CType(ParamInfo(2), String))
            Next
            AddLogText("...successfully bound model parameters", LogLabel.LabelNone, False, False, False, True)
        Catch ex As Exception
            AddLogText("Could not bind parameters", LogLabel.LabelError, False, False, False, True)
            LogException(ex)
        End Try
    End Sub
    ''' <summary>
    ''' Configures the analysis environment from the first parameter's raster. Output goes to the
    ''' Rasters folder under _ScratchDir, and that raster's extent, cell size and footprint (used as
    ''' the mask) govern calculations run through _RM.
    ''' </summary>
    Private Sub RAEPrep()
        Try
            AddLogText("Setting raster analysis environment...", LogLabel.LabelNone, False, False, False, True)
            Dim MyWorkSpace As IWorkspace = GetWorkSpace(_ScratchDir & "/Rasters")
            Dim ParamInfo() As Object = CType(_ParameterInfoCollection(1), Object())
            ' _RM is used both as the raster model and as its own analysis environment, so
            ' settings made through _RAE apply to expressions later executed on _RM.
            _RAE = CType(_RM, IRasterAnalysisEnvironment)
            _RAE.OutWorkspace = MyWorkSpace
            _RAE.SetExtent(esriRasterEnvSettingEnum.esriRasterEnvValue, ParamInfo(3), ParamInfo(3))
            _RAE.SetCellSize(esriRasterEnvSettingEnum.esriRasterEnvValue, ParamInfo(3))
            _RAE.Mask = CType(ParamInfo(3), IGeoDataset)
            ' The first parameter is bound here as well. BindModelParameters binds it again along
            ' with the rest.
            _RM.BindRaster(CType(ParamInfo(3), IRaster), CType(ParamInfo(2), String))
            AddLogText("...successfully set raster analysis environment", LogLabel.LabelNone, False, False, False, True)
        Catch ex As Exception
            AddLogText("Could not set raster analysis environment", LogLabel.LabelError, False, False, False, True)
            LogException(ex)
        End Try
    End Sub
    ''' <summary>
    ''' Drives the whole calculation. The first pass reads each row of _TimeStepDT (column 0 a date,
    ''' column 1 a gage value), builds that step's model and folds it into the running DD and MCDD
    ''' rasters. The running rasters are then reduced to final products. A second pass runs only
    ''' when a standard deviation is selected, and accumulates squared differences from the means
    ''' built after the first pass.
    ''' </summary>
    Private Sub StepThroughDuration()
        Try
            lblMsg1.Text = "Stepping through duration..."
            AddLogText("STEPPING THROUGH DURATION", LogLabel.LabelNone, False, True, False, False)
            Dim TimeStepIndex As Int32 = 0
            PB1.Value = 0
            If chkModelParameters.Checked Then ExportModelParameters()
            ' _FirstPass is true only while index 0 is processed. Each Create method reads it to
            ' start from the current step alone instead of combining with its previous raster.
            _FirstPass = True
            For TimeStepIndex = 0 To _TimeStepDT.Rows.Count - 1
                If TimeStepIndex > 0 Then _FirstPass = False
                lblMsg1.Text = CStr(TimeStepIndex + 1) & " of " & _TimeStepDT.Rows.Count

                lblMsg1.Refresh()
                Dim TimeStepDR As DataRow = _TimeStepDT.Rows(TimeStepIndex)
                Dim StartDate As Date = CDate(TimeStepDR(0))
                ' _Date is a 1-based day number counted from dtpStart: a row dated on the start
                ' day gives 1, and a row ten days later gives 11. The start-date rasters record
                ' this number.
                _Date = CInt(DateDiff("d", dtpStart.Value, StartDate) + 1)
                Dim GageValue As Double = CDbl(TimeStepDR(1))
                ' CreateModelForDate must run before the products below, because each of them
                ' reads this step's [ModelValue].
                CreateModelForDate(StartDate, GageValue)
                If chkModelOutputForEachTimeStep.Checked Then ExportTimeStep()

                ' DoEvents lets the form repaint and handle input between steps of a long run.
                System.Windows.Forms.Application.DoEvents()
                If IsSelected(DurationCatagory.DD, DurationProduct.DurationDays) Or _
                    IsSelected(DurationCatagory.DD, DurationProduct.Max) Or _
                    IsSelected(DurationCatagory.DD, DurationProduct.Mean) Or _
                    IsSelected(DurationCatagory.DD, DurationProduct.Min) Or _
                    IsSelected(DurationCatagory.DD, DurationProduct.SDate) Or _
                    IsSelected(DurationCatagory.DD, DurationProduct.StDev) Or _
                    IsSelected(DurationCatagory.DD, DurationProduct.Sum) Then
                    ' The count is built whenever any DD product is wanted, and before the other
                    ' products.
                    CreateDDCount()
                    If IsSelected(DurationCatagory.DD, DurationProduct.SDate) Then CreateDDStartDate()
                    If IsSelected(DurationCatagory.DD, DurationProduct.Min) Then CreateDDMin()
                    If IsSelected(DurationCatagory.DD, DurationProduct.Max) Then CreateDDMax()
                    ' The sum is built for Mean and StDev as well as for Sum itself, because those
                    ' products are finished only after the loop.
                    If IsSelected(DurationCatagory.DD, DurationProduct.Sum) Or _
                    IsSelected(DurationCatagory.DD, DurationProduct.Mean) Or IsSelected(DurationCatagory.DD, DurationProduct.StDev) Then CreateDDSum()

                End If
                If IsSelected(DurationCatagory.MCDD, DurationProduct.DurationDays) Or _
                IsSelected(DurationCatagory.MCDD, DurationProduct.Events) Or _
                  IsSelected(DurationCatagory.MCDD, DurationProduct.Max) Or _
                    IsSelected(DurationCatagory.MCDD, DurationProduct.Mean) Or _
                    IsSelected(DurationCatagory.MCDD, DurationProduct.Min) Or _
                    IsSelected(DurationCatagory.MCDD, DurationProduct.SDate) Or _
                    IsSelected(DurationCatagory.MCDD, DurationProduct.StDev) Or _
                    IsSelected(DurationCatagory.MCDD, DurationProduct.Sum) Then
                    ' MCDD products follow the same pattern with an extra temporary raster per
                    ' product. The temporary count and count come first, and each Tmp method runs
                    ' before its final method.
                    CreateMCDDTempCount()
                    CreateMCDDCount()
                    If IsSelected(DurationCatagory.MCDD, DurationProduct.SDate) Then
                        CreateMCDDTmpStartDate()
                        CreateMCDDStartDate()
                    End If
                    If IsSelected(DurationCatagory.MCDD, DurationProduct.Min) Then
                        CreateMCDDTmpMin()
                        CreateMCDDMin()
                    End If
                    If IsSelected(DurationCatagory.MCDD, DurationProduct.Max) Then
                        CreateMCDDTmpMax()
                        CreateMCDDMax()
                    End If
                    If IsSelected(DurationCatagory.MCDD, DurationProduct.StDev) Or IsSelected(DurationCatagory.MCDD, DurationProduct.Mean) Or IsSelected(DurationCatagory.MCDD, DurationProduct.Sum) Then
                        CreateMCDDTmpSum()
                        CreateMCDDSum()
                    End If

                    If IsSelected(DurationCatagory.MCDD, DurationProduct.Events) Then
                        CreateMCDDEventCount()
                    End If
                End If
                If _TestWriteTestData Then TestAddTimeStep(StartDate, GageValue)

                PBValue(PB1, TimeStepIndex, _TimeStepDT.Rows.Count - 1, False, "")
            Next
            ' The previous-step and temporary rasters are released once the loop ends. _DDCount is
            ' not released, because CreateDD reads it below.
            _DDCountPrev = Nothing
            _DDStartDatePrev = Nothing
            _DDMinPrev = Nothing
            _DDMaxPrev = Nothing
            _DDSumPrev = Nothing
            _MCDDEventCountPrev = Nothing
            _MCDDMaxPrev = Nothing
            _MCDDMinPrev = Nothing
            _MCDDStartDatePrev = Nothing
            _MCDDSumPrev = Nothing
            _MCDDTmpMaxPrev = Nothing
            _MCDDTmpMinPrev = Nothing
            _MCDDTmpStartDatePrev = Nothing
            _MCDDTmpSumPrev = Nothing
            _MCDDTmpMax = Nothing
            _MCDDTmpMin = Nothing
            _MCDDTmpStartDate = Nothing
            _MCDDTmpSum = Nothing
            ModelCleanUp(True)
            ' Duration days and the means are computed once, from the accumulated rasters, not at
            ' each step.
            If IsSelected(DurationCatagory.DD, DurationProduct.DurationDays) Then
                CreateDD()
                TestAddAtIndex("DD", _DD)
            End If
            If IsSelected(DurationCatagory.MCDD, DurationProduct.DurationDays) Then
                CreateMCDD()
                TestAddAtIndex("MCDD", _MCDD)
            End If
            If IsSelected(DurationCatagory.DD, DurationProduct.Mean) Or _
           IsSelected(DurationCatagory.DD, DurationProduct.StDev) Then
                CreateDDMean()
                TestAddAtIndex("DD_Mean", _DDMean)
            End If
            If IsSelected(DurationCatagory.MCDD, DurationProduct.Mean) Or _
            IsSelected(DurationCatagory.MCDD, DurationProduct.StDev) Then
                CreateMCDDMean()
                TestAddAtIndex("MCDD_Mean", _MCDDMean)
            End If


            ' _FirstPass is reset so that the second-pass accumulators start fresh at index 0,
            ' just as the first-pass products did.
            _FirstPass = True
            If IsSelected(DurationCatagory.DD, DurationProduct.StDev) Or IsSelected(DurationCatagory.MCDD, DurationProduct.StDev) Then
                For TimeStepIndex = 0 To _TimeStepDT.Rows.Count - 1

                    If TimeStepIndex > 0 Then _FirstPass = False
                    lblMsg1.Text = "Caclulating standard deviation " & CStr(TimeStepIndex + 1) & " of " & _TimeStepDT.Rows.Count
                    lblMsg1.Refresh()
                    Dim TimeStepDR As DataRow = _TimeStepDT.Rows(TimeStepIndex)
                    Dim StartDate As Date = CDate(TimeStepDR(0))
                    _Date = CInt(DateDiff("d", dtpStart.Value, StartDate) + 1)
                    Dim GageValue As Double = CDbl(TimeStepDR(1))
                    ' The step's model is rebuilt so that its value can be compared with the means
                    ' computed after the first pass.
                    CreateModelForDate(StartDate, GageValue)

                    If IsSelected(DurationCatagory.DD, DurationProduct.StDev) Then
                        CreateDDSquareDiff()
                        CreateDDSumSquareDiff()
                    End If
                    If IsSelected(DurationCatagory.MCDD, DurationProduct.StDev) Then
                        ' The MCDD count rasters are rebuilt step by step alongside the squared
                        ' differences. They are released only after CreateMCDDStdDev.
                        CreateMCDDTempCount()
                        CreateMCDDCount()
                        CreateMCDDSquareDiff()
                        CreateMCDDTmpSumSquareDiff()
                        CreateMCDDSumSquareDiff()
                    End If


                    PBValue(PB1, TimeStepIndex, _TimeStepDT.Rows.Count - 1, False, "")
                Next
                ' After the last step, the standard deviation is produced and the
                ' squared-difference rasters are released, since they are only used in this pass.
                If IsSelected(DurationCatagory.DD, DurationProduct.StDev) Then
                    CreateDDStdDev()
                    TestAddAtIndex("DD_StDev", _DDStdDev)
                    _DDSumSquareDiff = Nothing
                    _DDSumSquareDiffPrev = Nothing
                    _DDSquareDiff = Nothing
                End If

                If IsSelected(DurationCatagory.MCDD, DurationProduct.StDev) Then
                    CreateMCDDStdDev()
                    TestAddAtIndex("MCDD_StDev", _MCDDStdDev)
                    _MCDDTmpCount = Nothing
                    _MCDDTmpCountPrev = Nothing
                    _MCDDCountPrev = Nothing
                    _MCDDCount = Nothing
                    _MCDDSumSquareDiff = Nothing
                    _MCDDSumSquareDiffPrev = Nothing
                    _MCDDTmpSumSquareDiff = Nothing
                    _MCDDTmpSumSquareDiffPrev = Nothing
                    _MCDDSquareDiff = Nothing
                End If
                ModelCleanUp(True)
            End If
            TestSaveDT()
            AddLogText("SUCCESSFULLY STEPPED THROUGH DURATION", LogLabel.LabelNone, False, True, False, False)
        Catch ex As Exception
            LogException(ex)
        End Try
    End Sub

#End Region

    ''' <summary>
    ''' Enables or disables the value filter controls and the Max, Mean, Min, StDev and Sum rows of
    ''' both product grids, based on the continuous node of the model header.
    ''' </summary>
    Private Sub IsContinuous()
        Try
            ' If there is no header, the controls keep whatever state they already had.
            If _XMLHeaderNode Is Nothing Then Exit Sub
            Dim ModelNode As XmlNode = Nothing
            Dim AlgoNode As XmlNode = Nothing
            Dim ContinuousNode As XmlNode = Nothing
            ' A failed lookup of the model/algorithm/continuous path is treated like a missing
            ' node, and the method returns without touching the controls.
            Try
                ModelNode = GetXMLNodeByName(_XMLHeaderNode, "model")
                AlgoNode = GetXMLNodeByName(ModelNode, "algorithm")
                ContinuousNode = GetXMLNodeByName(AlgoNode, "continuous")
            Catch ex As Exception
                Exit Sub
            End Try
            If ContinuousNode Is Nothing Then Exit Sub
            ' Any value other than "true" (compared trimmed and case-insensitive) disables the
            ' value filters and the Mean to StDev product rows in both grids. Row 0 always stays
            ' enabled.
            If Not ContinuousNode.InnerText.ToLower.Trim = "true" Then
                gbxValueFilter.Enabled = False
                chkEnableFilter.Enabled = False
                gbxValueFilter1.Enabled = False
                gbxValueFilter2.Enabled = False
                cboFilter1.Enabled = False
                cboFilter2.Enabled = False
                tbxFilter1.Enabled = False
                tbxFilter2.Enabled = False
                radAND.Enabled = False
                radOR.Enabled = False
                EnableDVGRow(dgvDDProducts.Rows(DurationProduct.Max), False)
                EnableDVGRow(dgvDDProducts.Rows(DurationProduct.Mean), False)
                EnableDVGRow(dgvDDProducts.Rows(DurationProduct.Min), False)
                EnableDVGRow(dgvDDProducts.Rows(DurationProduct.StDev), False)
                EnableDVGRow(dgvDDProducts.Rows(DurationProduct.Sum), False)
                EnableDVGRow(dgvCMDDProducts.Rows(DurationProduct.Max), False)
                EnableDVGRow(dgvCMDDProducts.Rows(DurationProduct.Mean), False)
                EnableDVGRow(dgvCMDDProducts.Rows(DurationProduct.Min), False)
                EnableDVGRow(dgvCMDDProducts.Rows(DurationProduct.StDev), False)
                EnableDVGRow(dgvCMDDProducts.Rows(DurationProduct.Sum), False)
            Else
                gbxValueFilter.Enabled = True
                chkEnableFilter.Enabled = True
                gbxValueFilter1.Enabled = True
                gbxValueFilter2.Enabled = True
                cboFilter1.Enabled = True
                cboFilter2.Enabled = True
                tbxFilter1.Enabled = True
                tbxFilter2.Enabled = True
                radAND.Enabled = True
                radOR.Enabled = True
                EnableDVGRow(dgvDDProducts.Rows(DurationProduct.Max), True)
                EnableDVGRow(dgvDDProducts.Rows(DurationProduct.Mean), True)
                EnableDVGRow(dgvDDProducts.Rows(DurationProduct.Min), True)
                EnableDVGRow(dgvDDProducts.Rows(DurationProduct.StDev), True)
                EnableDVGRow(dgvDDProducts.Rows(DurationProduct.Sum), True)
                EnableDVGRow(dgvCMDDProducts.Rows(DurationProduct.Max), True)
                EnableDVGRow(dgvCMDDProducts.Rows(DurationProduct.Mean), True)
                EnableDVGRow(dgvCMDDProducts.Rows(DurationProduct.Min), True)
                EnableDVGRow(dgvCMDDProducts.Rows(DurationProduct.StDev), True)
                EnableDVGRow(dgvCMDDProducts.Rows(DurationProduct.Sum), True)

            End If
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' In multi-day mode, moves dtpEnd so that the span from dtpStart is a whole number of numDays
    ''' periods. Example: numDays 7 and a 30-day span give 30/7 = 4.29, which is 4 periods or 28
    ''' days, so the end becomes start plus 27 days.
    ''' </summary>
    Private Sub RecalculateStartOrEndDate(ByVal ChangeStartOrEnd As StartOrEnd)
        Try
            If Not radMultipulDays.Checked Then Exit Sub
            Dim StartDate, newEndDate As Date
            StartDate = dtpStart.Value
            Dim EndDate As Date = dtpEnd.Value
            ' SpanDays counts both ends, so equal start and end dates give 1.
            Dim SpanDays As Int32 = CInt(DateDiff("d", StartDate, EndDate) + 1)
            Dim PeriodDays As Int32 = Convert.ToInt32(numDays.Value)
            ' CInt rounds to the nearest integer, with halves going to even, so the end date can
            ' move later as well as earlier. 31 days with numDays 7 gives 4.43, which rounds to 4,
            ' for 28 days. 12 days gives 1.71, which rounds to 2, for 14 days. A span shorter than
            ' half a period still gets one period.
            Dim NumPeriods As Int32 = Math.Max(1, CInt(SpanDays / PeriodDays))
            Dim RoundedSpanDays As Int32 = PeriodDays * NumPeriods
            newEndDate = DateAdd(DateInterval.Day, RoundedSpanDays - 1, StartDate)
            ' If the snapped end falls past dtpEnd.MaxDate, one period is dropped. With 7-day
            ' periods, 28 days become 21 and the end becomes start plus 20 days.
            If DateTime.Compare(newEndDate, dtpEnd.MaxDate) > 0 And NumPeriods > 1 Then
                NumPeriods = NumPeriods - 1
                RoundedSpanDays = PeriodDays * NumPeriods
                newEndDate = DateAdd(DateInterval.Day, RoundedSpanDays - 1, StartDate)
            End If
            ' With one period left and the end still past MaxDate, the end is clamped to MaxDate
            ' and the period is shortened to fit. If MaxDate is six days after the start,
            ' RemainingDays is 7 and numDays becomes 7. If MaxDate is the start day, the form
            ' switches to single-day mode.
            If DateTime.Compare(newEndDate, dtpEnd.MaxDate) > 0 And NumPeriods = 1 Then
                newEndDate = dtpEnd.MaxDate
                dtpEnd.Value = newEndDate
                Dim RemainingDays As Int32 = CInt(DateDiff("d", StartDate, newEndDate) + 1)
                If RemainingDays <= 1 Then
                    radDay.Checked = True
                Else
                    numDays.Value = (RemainingDays)
                End If
                Exit Sub
            End If
            ' This is the same date computed above, or the date after one period was dropped.
            newEndDate = DateAdd(DateInterval.Day, RoundedSpanDays - 1, StartDate)
            dtpEnd.Value = newEndDate
        Catch ex As Exception
        End Try
    End Sub
#Region "Duration Products"
    ''' <summary>
    ''' Keeps a per-cell count of the steps in which the model had data. NOT IsNull gives 1 for a
    ''' data cell and 0 for NoData, so a cell with values only at steps 1 and 3 reads 1, 1, 2 after
    ''' three steps.
    ''' </summary>
    Private Sub CreateDDCount()
        Try
            AddLogText("Summing duration day count...", LogLabel.LabelNone, False, True, False, False)
            ' The Else branch binds _DDCountPrev as [OldCount], so it has to hold the count from
            ' the previous step when this runs.
            ModelPrep(_DDCountPrev, _DDCount, True)

            ' The first step has no earlier count to add to, so the count is just the 0/1 data
            ' flag.
            If _FirstPass Then
                ModelExecute("[NewCount] = NOT IsNull([ModelValue])", "NewCount", _DDCount)
            Else
                _RM.BindRaster(_DDCountPrev, "OldCount")
                ModelExecute("[NewInfo] = NOT IsNull([ModelValue])" & vbCrLf & _
                             "[NewCount] = [OldCount] + [NewInfo]", "NewCount", _DDCount)
            End If
            ModelCleanUp(False)
            AddLogText("...successfully summed duration day count", LogLabel.LabelNone, False, False, False, False)
        Catch ex As Exception
            LogException(ex)
        End Try
    End Sub
    ''' <summary>
    ''' Records, for each cell, the _Date of the first step in which the model had data. Con without
    ''' a false value gives NoData where there is no data, so cells that never get data stay NoData.
    ''' </summary>
    Private Sub CreateDDStartDate()
        Try
            AddLogText("Calculating duration day start date...", LogLabel.LabelNone, False, True, False, False)
            ModelPrep(_DDStartDatePrev, _DDStartDate, True)

            If _FirstPass Then
                ModelExecute("[NewStartDate] = Con(NOT IsNull([ModelValue]), " & CStr(_Date) & ")", "NewStartDate", _DDStartDate)
            Else
                _RM.BindRaster(_DDStartDatePrev, "OldStartDate")
                ' A start date is written only where this step has data and the old raster is
                ' still NoData. Everywhere else the old value, data or NoData, is carried over. A
                ' cell whose first data comes at _Date 5 reads NoData until then and 5 afterwards.
                ModelExecute("[NewInfo] = NOT IsNull([ModelValue])" & vbCrLf & _
                "[OldInfo] = NOT IsNull([OldStartDate])" & vbCrLf & _
                "[NewStartDate] = Con([NewInfo] AND NOT [OldInfo], " & CStr(_Date) & ", [OldStartDate])", "NewStartDate", _DDStartDate)
            End If
            ModelCleanUp(False)
            AddLogText("...successfully calculated duration day start date", LogLabel.LabelNone, False, False, False, False)
        Catch ex As Exception
            LogException(ex)
        End Try
    End Sub
    ''' <summary>
    ''' Running per-cell sum of model values across steps. A NoData step keeps the total instead of
    ''' wiping it out.
    ''' </summary>
    Private Sub CreateDDSum()
        Try
            AddLogText("Calculating duration day sum...", LogLabel.LabelNone, False, True, False, False)
            ModelPrep(_DDSumPrev, _DDSum, True)
            If _FirstPass Then
                ' The first step's value seeds the sum, including NoData where the model has none.
                ModelExecute("[NewSum] = [ModelValue]", "NewSum", _DDSum)
            Else
                _RM.BindRaster(_DDSumPrev, "OldSum")
                ' The two Con steps cover every case: both present gives the sum, only a new value
                ' gives that value, only an old sum keeps it, and neither stays NoData. Values 3,
                ' NoData, 4 give 3, 3, 7.
                ModelExecute("[NewInfo] = NOT IsNull([ModelValue])" & vbCrLf & _
                             "[OldInfo] = NOT IsNull([OldSum])" & vbCrLf & _
                             "[Temp] = Con([NewInfo] AND NOT [OldInfo], [ModelValue], [ModelValue] + [OldSum])" & vbCrLf & _
                             "[NewSum] = Con([OldInfo] AND NOT [NewInfo], [OldSum], [Temp])", "NewSum", _DDSum)
            End If
            ModelCleanUp(False)
            AddLogText("...successfully calculated duration day sum", LogLabel.LabelNone, False, False, False, False)
        Catch ex As Exception
            LogException(ex)
        End Try
    End Sub
    ''' <summary>
    ''' Running per-cell minimum with the same NoData handling as the sum. Values 5, NoData, 2 give
    ''' 5, 5, 2.
    ''' </summary>
    Private Sub CreateDDMin()
        Try
            AddLogText("Calculating duration day min...", LogLabel.LabelNone, False, True, False, False)
            ModelPrep(_DDMinPrev, _DDMin, True)

            If _FirstPass Then
                ModelExecute("[NewMin] = [ModelValue]", "NewMin", _DDMin)
            Else
                _RM.BindRaster(_DDMinPrev, "OldMin")
                ModelExecute("[NewInfo] = NOT IsNull([ModelValue])" & vbCrLf & _
                             "[OldInfo] = NOT IsNull([OldMin])" & vbCrLf & _
                             "[Temp] = Con([NewInfo] AND NOT [OldInfo], [ModelValue], Min([ModelValue], [OldMin]))" & vbCrLf & _
                             "[NewMin] = Con([OldInfo] AND NOT [NewInfo], [OldMin], [Temp])", "NewMin", _DDMin)
            End If
            ModelCleanUp(False)
            AddLogText("...successfully calculated duration day min", LogLabel.LabelNone, False, False, False, False)
        Catch ex As Exception
            LogException(ex)
        End Try
    End Sub
    ''' <summary>
    ''' Running per-cell maximum with the same NoData handling. Values 2, 6, NoData give 2, 6, 6.
    ''' </summary>
    Private Sub CreateDDMax()
        Try

            AddLogText("Calculating duration day max...", LogLabel.LabelNone, False, True, False, False)
            ModelPrep(_DDMaxPrev, _DDMax, True)

            If _FirstPass Then
                ModelExecute("[NewMax] = [ModelValue]", "NewMax", _DDMax)
            Else
                _RM.BindRaster(_DDMaxPrev, "OldMax")
                ModelExecute("[NewInfo] = NOT IsNull([ModelValue])" & vbCrLf & _
                             "[OldInfo] = NOT IsNull([OldMax])" & vbCrLf & _
                             "[Temp] = Con([NewInfo] AND NOT [OldInfo], [ModelValue], Max([ModelValue], [OldMax]))" & vbCrLf & _
                             "[NewMax] = Con([OldInfo] AND NOT [NewInfo], [OldMax], [Temp])", "NewMax", _DDMax)
            End If
            ModelCleanUp(False)
            AddLogText("...successfully calculated duration day max", LogLabel.LabelNone, False, False, False, False)
        Catch ex As Exception
            LogException(ex)
        End Try
    End Sub
    ''' <summary>
    ''' Turns the final step count into duration days by multiplying it by _TimeStep. A count of 4
    ''' with _TimeStep 7 gives 28. It reads _DDCount, so it must run after the first pass, and
    ''' ModelPrep gets Nothing for the previous raster.
    ''' </summary>
    Private Sub CreateDD()
        Try
            AddLogText("Calculating duration day...", LogLabel.LabelNone, False, True, False, False)
            ModelPrep(Nothing, _DD, False)
            _RM.BindRaster(_DDCount, "DDCount")
            ModelExecute("[NewDD] = [DDCount] * " & CStr(_TimeStep), "NewDD", _DD)
            ModelCleanUp(False)
            AddLogText("...successfully calculated duration day", LogLabel.LabelNone, False, False, False, False)
        Catch ex As Exception
            LogException(ex)
        End Try
    End Sub
#End Region

End Class
