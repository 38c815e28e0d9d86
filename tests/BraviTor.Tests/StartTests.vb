''' <summary>
''' The command opens the tool, and the tool opens its dialogs.
''' </summary>
Public Class StartTests
    Implements IDisposable

    Private ReadOnly Data As New TestFolder()

    Public Sub New()
        ' These models have no parameters, and only their continuous flag differs.
        Data.WriteModel("Wet", "[ModelValue] = X", True)
        Data.WriteModel("Dry", "[ModelValue] = X", False)
        Data.WriteDatabase("2011-05-01T00:00:00=1.5", "2011-05-02T00:00:00=2.5")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Data.Dispose()
    End Sub

    <Fact>
    Public Sub CommandOpensTheToolWithItsProducts()
        RunTool(Sub(F)
                    Dim DD As DataGridView = Find(Of DataGridView)(F, "dgvDDProducts")
                    Dim MCDD As DataGridView = Find(Of DataGridView)(F, "dgvCMDDProducts")
                    ' Cells(1) holds the product name, and Cells(0) holds the check box.
                    Assert.Equal({"DD", "Mean", "Min", "Max", "Sum", "Standard Deviation", "Start Date"}, DD.Rows.Cast(Of DataGridViewRow).Select(Function(R) CStr(R.Cells(1).Value)))
                    Assert.Equal({"MCDD", "Mean", "Min", "Max", "Sum", "Standard Deviation", "Start Date", "Event Count"}, MCDD.Rows.Cast(Of DataGridViewRow).Select(Function(R) CStr(R.Cells(1).Value)))
                End Sub)
    End Sub

    <Fact>
    Public Sub ModelThatIsNotContinuousDisablesFilterAndRowsOneToFive()
        RunTool(Sub(F)
                    Dim DD As DataGridView = Find(Of DataGridView)(F, "dgvDDProducts")
                    Check(F, "dgvDDProducts", 0, 1, 5, 6)
                    OpenModel(F, Data, "Dry")
                    Assert.False(Find(Of CheckBox)(F, "chkEnableFilter").Enabled)
                    Assert.False(Find(Of GroupBox)(F, "gbxValueFilter").Enabled)
                    ' Rows 1-5 were checked before Dry was opened. They must come back unchecked
                    ' and read-only, while rows 0 and 6 stay editable and checked.
                    Assert.Equal({False, True, True, True, True, True, False}, DD.Rows.Cast(Of DataGridViewRow).Select(Function(R) R.Cells(0).ReadOnly))
                    Assert.Equal({True, False, False, False, False, False, True}, DD.Rows.Cast(Of DataGridViewRow).Select(Function(R) CBool(R.Cells(0).Value)))
                    Assert.True(Find(Of DataGridView)(F, "dgvCMDDProducts").Rows(5).Cells(0).ReadOnly)

                    ' Opening a continuous model afterwards must undo the locking.
                    OpenModel(F, Data, "Wet")
                    Assert.True(Find(Of CheckBox)(F, "chkEnableFilter").Enabled)
                    Assert.False(DD.Rows(3).Cells(0).ReadOnly)
                End Sub)
    End Sub

    <Fact>
    Public Sub HeaderDialogShowsTheModelAsATree()
        RunTool(Sub(F)
                    OpenModel(F, Data, "Wet")
                    Dim Nodes As New List(Of String)
                    WhenShown("frmFoxHeader", Sub(H)
                                                  Dim Root As TreeNode = Find(Of TreeView)(H, "TV").Nodes(0)
                                                  Nodes.Add(Root.Text)
                                                  Nodes.AddRange(Root.Nodes.Cast(Of TreeNode).Select(Function(N) N.Text))
                                                  ' Root.Nodes(1) is the model node, and its first
                                                  ' child holds continuous, expressions and
                                                  ' parameters. Leaf elements show as "name: value",
                                                  ' so the empty parameters element gives "parameters:
                                                  ' ".
                                                  Nodes.AddRange(Root.Nodes(1).Nodes(0).Nodes.Cast(Of TreeNode).Select(Function(N) N.Text))
                                              End Sub)
                    ' Nodes is filled only by the timer handler, which also closes the dialog, so
                    ' the handler is registered before the click.
                    Find(Of Button)(F, "btnHeader").PerformClick()
                    Assert.Equal({"model_description_file", "title: Wet", "model", "databases", "continuous: true", "expressions", "parameters: "}, Nodes)
                End Sub)
    End Sub

    <Fact>
    Public Sub TableDialogShowsTheDatabaseRows()
        RunTool(Sub(F)
                    OpenModel(F, Data, "Wet")
                    ' The database tab is selected first, as a user would do before pressing
                    ' btnViewDB.
                    Find(Of TabControl)(F, "TC").SelectedIndex = 1
                    Dim Values As New List(Of String)
                    WhenShown("frmFoxTable", Sub(T)
                                                 Dim Grid As DataGridView = Find(Of DataGridView)(T, "DGV")
                                                 ' The column is named after the Value element of
                                                 ' each Gauge reading.
                                                 Values.AddRange(Grid.Rows.Cast(Of DataGridViewRow).Select(Function(R) CStr(R.Cells("Value").Value)))
                                             End Sub)
                    Find(Of Button)(F, "btnViewDB").PerformClick()
                    Assert.Equal({"1.5", "2.5"}, Values)
                End Sub)
    End Sub

    <Fact>
    Public Sub TestPointDialogSetsXAndYOnOKOnly()
        RunTool(Sub(F)
                    EnterTestPoint(F, "10.5", "20.5")
                    ' _TestWriteTestData is expected to be set to True by OK.
                    Assert.Equal(10.5, F._TestX)
                    Assert.Equal(20.5, F._TestY)
                    Assert.True(F._TestWriteTestData)

                    ' The dialog is cancelled after 1 and 2 are typed, so the values from the
                    ' first OK must remain.
                    EnterTestPoint(F, "1", "2", "btnCancel")
                    Assert.Equal(10.5, F._TestX)
                End Sub)
    End Sub
End Class
