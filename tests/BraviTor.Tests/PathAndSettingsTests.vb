''' <summary>
''' Folders whose names hold capital letters, a database given as "./Gauge", the filter's
''' operators, and the choices kept from one start to the next.
''' </summary>
Public Class PathAndSettingsTests
    Implements IDisposable

    ''' <summary>
    ''' Each test gets its own instance of this class, so each test works in a fresh temporary
    ''' folder that Dispose deletes.
    ''' </summary>
    Private ReadOnly Data As New TestFolder()

    Public Sub New()
        ' The depth grid is 2 by 2 with cells 1, 2, NoData and 4, and the gauge gives X = 2, 3 and
        ' 0.5 on three days. The model Missing uses the symbol flow, and no grid of that name is
        ' written.
        Data.WriteGrid("depth", 2, 1, 2, Double.NaN, 4)
        Data.WriteModel("Inundation", "[ModelValue] = [depth] * X - 2", True, "depth")
        Data.WriteModel("Other", "[ModelValue] = [depth] * X", True, "depth")
        Data.WriteModel("Missing", "[ModelValue] = [flow] * X", True, "flow")
        Data.WriteDatabase("2011-05-01T00:00:00=2", "2011-05-02T00:00:00=3", "2011-05-03T00:00:00=0.5")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Data.Dispose()
    End Sub

    <Fact>
    Public Sub ModelsAndDatabaseInFoldersWithCapitalsAreListedAndLoaded()
        RunTool(Sub(F)
                    OpenModel(F, Data, "Inundation")
                    ' Missing is expected to be absent from the list. The items are sorted before
                    ' the check because the order in which they are listed is not part of it.
                    Assert.Equal({"Inundation", "Other"}, Find(Of CheckedListBox)(F, "cbxModels").Items.Cast(Of String).OrderBy(Function(M) M))
                    Assert.True(Find(Of Button)(F, "btnHeader").Enabled)
                    Assert.Equal({"Gauge"}, Find(Of ComboBox)(F, "cboDatabases").Items.Cast(Of String))
                    ' The start and end pickers are expected to take the first and last dates of
                    ' the gauge database.
                    Assert.Equal(#5/1/2011#, Find(Of DateTimePicker)(F, "dtpStart").Value)
                    Assert.Equal(#5/3/2011#, Find(Of DateTimePicker)(F, "dtpEnd").Value)
                End Sub)
    End Sub

    ''' <summary>
    ''' A listed model whose file can no longer be read keeps nothing of the model chosen before it.
    ''' </summary>
    <Fact>
    Public Sub ModelWhoseFileCannotBeLoadedOffersNoDatabase()
        RunTool(Sub(F)
                    OpenModel(F, Data, "Inundation")
                    ' A root element with no end tag makes Other.xml unreadable after it has
                    ' already been listed.
                    File.WriteAllText(Path.Combine(Data.ModelDir, "Other.xml"), "<model_description_file>")
                    OpenModel(F, Data, "Other")
                    ' The Gauge database that was offered for Inundation must not stay in the
                    ' list.
                    Assert.Empty(Find(Of ComboBox)(F, "cboDatabases").Items)
                    Assert.Contains("ERROR:  Cannot load the header file: Other.xml", Find(Of TextBox)(F, "tbxLog").Text)
                End Sub)
    End Sub

    ''' <summary>
    ''' "=" with 4 and a blank second operator: only cell 1 (depth 2) reaches 4, on days 1 and 2.
    ''' </summary>
    <Fact>
    Public Sub EqualsFilterAndBlankSecondOperatorRun()
        Dim Output As String = Nothing
        RunTool(Sub(F)
                    OpenModel(F, Data, "Inundation")
                    ' Index 4 of cboFilter1 is the == operator, as the logged filter expression
                    ' shows.
                    Find(Of ComboBox)(F, "cboFilter1").SelectedIndex = 4
                    Find(Of TextBox)(F, "tbxFilter1").Text = "4"
                    Find(Of ComboBox)(F, "cboFilter2").SelectedIndex = 0
                    Check(F, "dgvDDProducts", 0)
                    Output = RunOK(F, Data)
                End Sub)
        Dim Log As String = File.ReadAllText(Path.Combine(Output, "Metadata", "Log.txt"))
        Assert.Contains("Filter expression: [FilteredValues] = Con([ModelValue] == 4, [ModelValue])", Log)
        Assert.DoesNotContain("ERROR", Log)
        ' With depth * X - 2, cell 0 gives 0, 1, -1.5, cell 1 gives 2, 4, -1 and cell 3 gives 6,
        ' 10, 0. Only cell 1 on day 2 equals 4, so DD is 1 for cell 1 and 0 for cells 0 and 3.
        Assert.Equal({0, 1, Double.NaN, 0}, TestFolder.ReadGrid(Path.Combine(Output, "Rasters", "DD.img")))
    End Sub

    <Fact>
    Public Sub ChoicesAreBackAtTheNextStart()
        RunTool(Sub(F)
                    OpenModel(F, Data, "Inundation")
                    Find(Of ComboBox)(F, "cboFilter1").SelectedIndex = 2
                    Find(Of TextBox)(F, "tbxFilter1").Text = "7"
                    Find(Of ComboBox)(F, "cboFilter2").SelectedIndex = 3
                    Find(Of TextBox)(F, "tbxFilter2").Text = "1"
                    Find(Of RadioButton)(F, "radOR").Checked = True
                    Find(Of RadioButton)(F, "radMultipulDays").Checked = True
                    Find(Of NumericUpDown)(F, "numDays").Value = 3
                    Check(F, "dgvDDProducts", 6)
                    Check(F, "dgvCMDDProducts", 7)
                    Find(Of CheckBox)(F, "chkModelParameters").Checked = True
                End Sub)
        ' Reload discards the settings held in memory and reads the stored ones. The second start
        ' therefore sees only what the tool saved when the driver closed the first form.
        Settings().Reload()
        RunAgain(Sub(F)
                     Assert.Equal(Data.ModelDir, Find(Of TextBox)(F, "tbxModelDir").Text)
                     Assert.Equal({"Inundation"}, Find(Of CheckedListBox)(F, "cbxModels").CheckedItems.Cast(Of String))
                     Assert.Equal("Gauge", Find(Of ComboBox)(F, "cboDatabases").Text)
                     Assert.Equal(2, Find(Of ComboBox)(F, "cboFilter1").SelectedIndex)
                     Assert.Equal("7", Find(Of TextBox)(F, "tbxFilter1").Text)
                     Assert.Equal(3, Find(Of ComboBox)(F, "cboFilter2").SelectedIndex)
                     Assert.Equal("1", Find(Of TextBox)(F, "tbxFilter2").Text)
                     ' radOR was chosen in the first run, so radAND must come back unchecked.
                     Assert.False(Find(Of RadioButton)(F, "radAND").Checked)
                     Assert.True(Find(Of RadioButton)(F, "radMultipulDays").Checked)
                     ' 3D is a Decimal literal, which is the type of NumericUpDown.Value.
                     Assert.Equal(3D, Find(Of NumericUpDown)(F, "numDays").Value)
                     ' Only row 6 was checked in the first run, so each of the other six rows must
                     ' come back False.
                     Assert.Equal({False, False, False, False, False, False, True}, Find(Of DataGridView)(F, "dgvDDProducts").Rows.Cast(Of DataGridViewRow).Select(Function(R) CBool(R.Cells(0).Value)))
                     Assert.True(CBool(Find(Of DataGridView)(F, "dgvCMDDProducts").Rows(7).Cells(0).Value))
                     Assert.True(Find(Of CheckBox)(F, "chkModelParameters").Checked)
                 End Sub)
    End Sub
End Class
