''' <summary>
''' OK runs of a model over two grids of 2 by 2 cells, depth (whose NoData cell masks every result)
''' and base, with the gauge values X of five days: 2, 3, 0.5, 3, 1. The model value is
''' depth * X - base, and the filter keeps values above 0, so the wet days (values) per cell are:
''' cell 0 (depth 1): day 2 (1), day 4 (1);
''' cell 1 (depth 2): day 1 (2), day 2 (4), day 4 (4);
''' cell 2: NoData;
''' cell 3 (depth 4): day 1 (6), day 2 (10), day 4 (10), day 5 (2).
''' The longest wet spell of cell 3 is a tie, days 1-2 and days 4-5, and the later one counts.
''' </summary>
Public Class RasterProductTests
    Implements IDisposable

    Private ReadOnly Data As New TestFolder()
    ''' <summary>
    ''' RunOK sets Output inside the drive action, and AssertGrid and Log read it after RunTool has
    ''' returned.
    ''' </summary>
    Private Output As String

    Public Sub New()
        Data.WriteGrid("depth", 2, 1, 2, Double.NaN, 4)
        Data.WriteGrid("base", 2, 2, 2, 2, 2)
        ' The expression writes [Base] while the grid and its symbol are base, so the expected
        ' grids hold only if that name is matched regardless of case.
        Data.WriteModel("Inundation", "[ModelValue] = [depth] * X - [Base]", True, "depth", "base")
        Data.WriteModel("Presence", "[ModelValue] = Con([depth] * X - [base] > 0, 1)", False, "depth", "base")
        Data.WriteModel("Broken", "[ModelValue] = [depth] * ", True, "depth", "base")
        Data.WriteDatabase("2011-05-01T00:00:00=2", "2011-05-02T00:00:00=3", "2011-05-03T00:00:00=0.5", "2011-05-04T00:00:00=3", "2011-05-05T00:00:00=1")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Data.Dispose()
    End Sub

    Private Sub AssertGrid(ByVal Name As String, ByVal ParamArray Expected() As Double)
        Dim Actual As Double() = TestFolder.ReadGrid(Path.Combine(Output, "Rasters", Name & ".img"))
        ' NaN survives rounding, and Double.Equals counts two NaNs as equal, so NoData cells
        ' compare. Rounding to 6 places absorbs floating error in values such as 10/3.
        Assert.Equal(Expected.Select(Function(V) Math.Round(V, 6)), Actual.Select(Function(V) Math.Round(V, 6)))
    End Sub

    Private Function Log() As String
        Return File.ReadAllText(Path.Combine(Output, "Metadata", "Log.txt"))
    End Function

    <Fact>
    Public Sub DailyRunBuildsEveryDDAndMCDDProduct()
        RunTool(Sub(F)
                    OpenModel(F, Data, "Inundation")
                    Check(F, "dgvDDProducts", 0, 1, 2, 3, 4, 5, 6)
                    Check(F, "dgvCMDDProducts", 0, 1, 2, 3, 4, 5, 6, 7)
                    Output = RunOK(F, Data)
                End Sub)
        Dim NoData As Double = Double.NaN
        AssertGrid("DD", 2, 3, NoData, 4)
        ' The means are taken over wet days only: cell 1 gives (2 + 4 + 4) / 3 = 10/3, and cell 3
        ' gives (6 + 10 + 10 + 2) / 4 = 7.
        AssertGrid("DD_Mean", 1, 10 / 3, NoData, 7)
        AssertGrid("DD_Min", 1, 2, NoData, 2)
        AssertGrid("DD_Max", 1, 4, NoData, 10)
        AssertGrid("DD_Sum", 2, 10, NoData, 28)
        ' These are population deviations. For cell 1 the squares about 10/3 sum to 24/9, and 24/9
        ' / 3 = 8/9. For cell 3 the squares about 7 are 1, 9, 9 and 25, and 44 / 4 = 11.
        AssertGrid("DD_StDev", 0, Math.Sqrt(8 / 9), NoData, Math.Sqrt(11))
        AssertGrid("DD_StDate", 2, 1, NoData, 1)
        AssertGrid("MCDD", 1, 2, NoData, 2)
        ' The later spell decides the tie: cell 3 gives (10 + 2) / 2 = 6, where the earlier spell
        ' would give 8. Cell 0 has two one-day spells, and the later one, day 4 with value 1,
        ' counts.
        AssertGrid("MCDD_Mean", 1, 3, NoData, 6)
        AssertGrid("MCDD_Min", 1, 2, NoData, 2)
        AssertGrid("MCDD_Max", 1, 4, NoData, 10)
        AssertGrid("MCDD_Sum", 1, 6, NoData, 12)
        AssertGrid("MCDD_StDev", 0, 1, NoData, 4)
        ' Cell 0 and cell 3 take day 4, the start of their later spell, and cell 1 takes day 1.
        AssertGrid("MCDD_StDate", 4, 1, NoData, 4)
        ' Cell 0 has spells on day 2 and day 4, cell 1 on days 1-2 and day 4, and cell 3 on days
        ' 1-2 and 4-5.
        AssertGrid("MCDD_EventCount", 2, 2, NoData, 2)
        Assert.DoesNotContain("ERROR", Log())
        Assert.Contains("SUCCESSFULLY STEPPED THROUGH DURATION", Log())
    End Sub

    <Fact>
    Public Sub FilterWithTwoConditionsKeepsOnlyValuesMeetingBoth()
        RunTool(Sub(F)
                    OpenModel(F, Data, "Inundation")
                    Find(Of ComboBox)(F, "cboFilter1").SelectedIndex = 0
                    Find(Of TextBox)(F, "tbxFilter1").Text = "0"
                    Find(Of ComboBox)(F, "cboFilter2").SelectedIndex = 3
                    Find(Of TextBox)(F, "tbxFilter2").Text = "5"
                    Find(Of RadioButton)(F, "radAND").Checked = True
                    Check(F, "dgvDDProducts", 0)
                    Output = RunOK(F, Data)
                End Sub)
        Assert.Contains("Filter expression: [FilteredValues] = Con([ModelValue] > 0 AND [ModelValue] < 5, [ModelValue])", Log())
        ' Keeping only values between 0 and 5 leaves cell 0 with 1 and 1, and cell 1 with 2, 4 and
        ' 4. Cell 3 keeps only day 5 (value 2).
        AssertGrid("DD", 2, 3, Double.NaN, 1)
    End Sub

    ''' <summary>
    ''' Two steps of two days (X 2.5, then 1.75); the model marks cells where depth * X - base > 0.
    ''' </summary>
    <Fact>
    Public Sub ModelThatIsNotContinuousOnTwoDayStepsWritesParametersAndSteps()
        RunTool(Sub(F)
                    OpenModel(F, Data, "Presence")
                    Find(Of NumericUpDown)(F, "numDays").Value = 2
                    Find(Of RadioButton)(F, "radMultipulDays").Checked = True
                    Check(F, "dgvDDProducts", 0)
                    Check(F, "dgvCMDDProducts", 0)
                    Find(Of CheckBox)(F, "chkModelParameters").Checked = True
                    Find(Of CheckBox)(F, "chkModelOutputForEachTimeStep").Checked = True
                    Output = RunOK(F, Data)
                End Sub)
        Assert.DoesNotContain("Filter expression", Log())
        ' With X = 2.5, cells 0, 1 and 3 give 0.5, 3 and 8. With X = 1.75 they give -0.25, 1.5 and
        ' 5. Each wet step counts as two days, so cell 0 gets 2 and cells 1 and 3 get 4. Cell 3
        ' would be wet at X = 1, so a count of 4 shows the fifth day forms no step.
        AssertGrid("DD", 2, 4, Double.NaN, 4)
        AssertGrid("MCDD", 2, 4, Double.NaN, 4)
        AssertGrid("depth", 1, 2, Double.NaN, 4)
        AssertGrid("base", 2, 2, 2, 2)
        ' Steps are named by their first day. Con without a false value leaves cell 0 as NoData in
        ' the second step.
        AssertGrid("Day_1", 1, 1, Double.NaN, 1)
        AssertGrid("Day_3", Double.NaN, 1, Double.NaN, 1)
    End Sub

    <Fact>
    Public Sub TestPointRecordsItsCellForEachStep()
        RunTool(Sub(F)
                    ' The test point is entered before the model is opened, and the dialog handler
                    ' is registered before Ctrl+T is sent.
                    EnterTestPoint(F, "1.5", "1.5")
                    OpenModel(F, Data, "Inundation")
                    Check(F, "dgvDDProducts", 0)
                    Output = RunOK(F, Data)
                End Sub)
        Dim Points As New DataSet
        ' The file name joins 1.5 through &, which formats it with the current culture.
        Points.ReadXml(Path.Combine(Output, "Metadata", "Test Point (X " & 1.5 & " Y " & 1.5 & ").xml"))
        Dim Rows As DataRow() = Points.Tables("Test Point").Select()
        ' The point (1.5, 1.5) lies in the top row and right column, which is cell 1 (depth 2).
        ' Its values are 2, 4, -1, 4 and 0, and the two that are not above 0 are filtered to Null.
        ' That cell counts 3 wet days.
        Assert.Equal({"2", "4", "Null", "4", "Null"}, Rows.Select(Function(R) CStr(R("ModelValue"))))
        Assert.Equal("3", CStr(Rows(4)("DD")))
    End Sub

    ''' <summary>
    ''' Only the X that stands alone takes the gauge value, and 0.5 stays 0.5 where the decimal
    ''' separator is a comma.
    ''' </summary>
    <Fact>
    Public Sub SymbolWithXAndCommaCultureRunAsWritten()
        Data.WriteGrid("baseX", 2, 2, 2, 2, 2)
        Data.WriteModel("InundationX", "[ModelValue] = [depth] * X - [baseX]", True, "depth", "baseX")
        Dim Culture As CultureInfo = Threading.Thread.CurrentThread.CurrentCulture
        ' Under de-DE, 0.5 formats as "0,5" unless the invariant culture is used.
        Threading.Thread.CurrentThread.CurrentCulture = New CultureInfo("de-DE")
        Try
            RunTool(Sub(F)
                        OpenModel(F, Data, "InundationX")
                        Check(F, "dgvDDProducts", 0)
                        Output = RunOK(F, Data)
                    End Sub)
        Finally
            ' The culture is restored even when the run fails, so later tests on this thread are
            ' not affected.
            Threading.Thread.CurrentThread.CurrentCulture = Culture
        End Try
        ' Day 3 has X = 0.5. The X inside baseX must stay as it is.
        Assert.Contains("[ModelValue] = [depth] * 0.5 - [baseX]", Log())
        AssertGrid("DD", 2, 3, Double.NaN, 4)
    End Sub

    <Fact>
    Public Sub ExpressionThatDoesNotParseIsLoggedAsAnError()
        RunTool(Sub(F)
                    OpenModel(F, Data, "Broken")
                    Check(F, "dgvDDProducts", 0)
                    Output = RunOK(F, Data)
                End Sub)
        Assert.Contains("ERROR:      Could execute expression ([ModelValue] = [depth] *;", Log())
    End Sub
End Class
