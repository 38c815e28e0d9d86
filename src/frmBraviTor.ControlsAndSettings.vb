' Handles the form's control events and saves and restores the user's choices through My.Settings.
' Picking a model keeps only one model checked, loads its XML header from the model directory, and
' rebuilds the database list through GetDBs. Picking a database calls GetDB and enables the
' viewer, which opens frmFoxTable on the _DBFN entry at the same index. LoadDGVs must fill the two
' product grids before LoadSettings runs, because the saved checklists are matched to rows by
' position. Most handlers swallow their exceptions, so a failed step leaves the controls as they
' were.
Imports System.IO
Imports Microsoft.Win32
Imports System.Data.SqlServerCe
Imports System.Xml
Imports System.Data.OleDb

Partial Public Class frmBraviTor
    Inherits System.Windows.Forms.Form

    Private Sub cbxModels_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cbxModels.SelectedIndexChanged
        Try
            ' Clears the log and the previous header first, so a failed load below leaves no stale
            ' header behind.
            tbxLog.Clear()
            _XMLHeaderFile = Nothing
            _XMLHeaderNode = Nothing
            ' With several items, every box is unchecked and only the selected one is checked
            ' again, so CheckedItems(0) is the selected model; with A checked and B selected, A
            ' ends unchecked and B checked.
            If cbxModels.Items.Count > 1 Then
                Dim z As Int16 = 0
                For z = 0 To cbxModels.Items.Count - 1
                    cbxModels.SetItemChecked(z, False)
                Next z
                cbxModels.SetItemChecked(cbxModels.SelectedIndex, True)
            End If
            ' With nothing checked, the header button is disabled and the database list is left as
            ' it is.
            If cbxModels.CheckedItems.Count > 0 Then
                btnHeader.Enabled = True
                _XMLHeaderFile = New System.Xml.XmlDocument
                ' If Load throws, the Catch clears the previous model's database list and logs it.
                _XMLHeaderFile.Load(tbxModelDir.Text & "/" & cbxModels.CheckedItems(0) & ".xml")
                If _XMLHeaderFile.ChildNodes.Count > 0 Then
                    ' IsContinuous runs only when the named node is found; a missing node is only
                    ' logged.
                    _XMLHeaderNode = GetXMLNodeByName(_XMLHeaderFile, "model_description_file")
                    If _XMLHeaderNode Is Nothing Then
                        If cbxModels.SelectedIndex > -1 Then AddLogText("Cannot find duration_header node within the header file: " & cbxModels.CheckedItems(0) & ".xml", LogLabel.LabelError, False, False, False, False)
                    Else
                        IsContinuous()
                    End If
                Else
                    If cbxModels.SelectedIndex > -1 Then AddLogText("Header file is empty: " & cbxModels.CheckedItems(0) & ".xml", LogLabel.LabelError, False, False, False, False)
                End If
                ' The database list and its parallel arrays are reset and rebuilt even when the
                ' header node was missing.
                cboDatabases.Items.Clear()
                _DBFN = Nothing
                _DBDT = Nothing
                GetDBs()
            Else
                btnHeader.Enabled = False
            End If
        Catch ex As Exception
            ' Nothing is cleared or logged when no model is checked.
            If cbxModels.CheckedItems.Count > 0 Then
                cboDatabases.Items.Clear()
                _DBFN = Nothing
                _DBDT = Nothing
                AddLogText("Cannot load the header file: " & cbxModels.CheckedItems(0) & ".xml", LogLabel.LabelError)
            End If
        End Try
    End Sub

    Private Sub cboDatabases_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboDatabases.SelectedIndexChanged
        Try
            ' The view button is enabled before GetDB, so it stays enabled even if GetDB throws.
            If cboDatabases.SelectedIndex > -1 Then
                btnViewDB.Enabled = True
                GetDB(cboDatabases.SelectedIndex)
            Else
                btnViewDB.Enabled = False
            End If
        Catch ex As Exception
        End Try
    End Sub

    Private Sub btnViewDB_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnViewDB.Click
        Try
            ' Uses the combo index directly into _DBFN, so _DBFN must hold one entry per combo
            ' item, in the same order; `And` evaluates both tests.
            If cboDatabases.SelectedIndex > -1 And _DBFN Is Nothing = False Then
                Dim form As New frmFoxTable(_DBFN(cboDatabases.SelectedIndex))
                form.ShowDialog()
            End If
        Catch ex As Exception
        End Try
    End Sub

    Private Sub TC_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TC.SelectedIndexChanged
        Try
            ' Only switching to the tab at index 3 re-runs both checks.
            If TC.SelectedIndex = 3 Then
                IsContinuous()
                IsOK()
            End If
        Catch ex As Exception
        End Try
    End Sub

    Private Sub TC_Selecting(ByVal sender As System.Object, ByVal e As System.Windows.Forms.TabControlCancelEventArgs) Handles TC.Selecting
        Try
            ' While _LockTC is set, every attempt to change tabs is cancelled.
            If _LockTC = True Then e.Cancel = True
        Catch ex As Exception
        End Try
    End Sub

    Private Sub tbxDir_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tbxDir.TextChanged
        Try
            ' Re-runs IsOK on every keystroke in the output directory box.
            IsOK()
        Catch ex As Exception
        End Try
    End Sub

    Private Sub dtpEnd_CloseUp(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles dtpEnd.CloseUp
        Try
            ' Runs on CloseUp only; an end picked before the start is set equal to the start.
            If dtpEnd.Value < dtpStart.Value Then dtpEnd.Value = dtpStart.Value
            ' In multi-day mode the end date is recalculated from the new values; this handler,
            ' the day count and the start picker all recalculate the end, never the start.
            If radMultipulDays.Checked = True Then RecalculateStartOrEndDate(StartOrEnd.EndDate)
        Catch ex As Exception
        End Try
    End Sub

    Private Sub numDays_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles numDays.ValueChanged
        Try
            If radMultipulDays.Checked = True Then RecalculateStartOrEndDate(StartOrEnd.EndDate)
        Catch ex As Exception
        End Try
    End Sub

    Private Sub dtpStart_CloseUp(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles dtpStart.CloseUp
        Try
            ' Moving the start past the end drags the end forward with it, keeping start no later
            ' than end.
            If dtpStart.Value > dtpEnd.Value Then dtpEnd.Value = dtpStart.Value
            If radMultipulDays.Checked = True Then RecalculateStartOrEndDate(StartOrEnd.EndDate)
        Catch ex As Exception
        End Try
    End Sub

    Private Sub tbxFilter1_Leave(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tbxFilter1.Leave
        Try
            ' An empty filter is allowed; any other text VB's IsNumeric rejects is cleared when
            ' focus leaves.
            If tbxFilter1.Text = "" Then Exit Sub
            If IsNumeric(tbxFilter1.Text) = False Then tbxFilter1.Text = ""
        Catch ex As Exception
        End Try
    End Sub

    Private Sub tbxFilter2_Leave(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tbxFilter2.Leave
        Try
            ' Checked only when focus leaves, as for the first filter, so a partial entry such as
            ' a lone "-" survives while typing.
            If tbxFilter2.Text = "" Then Exit Sub
            If IsNumeric(tbxFilter2.Text) = False Then tbxFilter2.Text = ""
        Catch ex As Exception
        End Try
    End Sub


    Private Sub chkEnableFilter_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkEnableFilter.CheckedChanged
        Try
            ' The checkbox controls both value groups and the AND/OR choice together.
            gbxValueFilter1.Enabled = chkEnableFilter.Checked
            gbxValueFilter2.Enabled = chkEnableFilter.Checked
            radAND.Enabled = chkEnableFilter.Checked
            radOR.Enabled = chkEnableFilter.Checked
        Catch ex As Exception
        End Try
    End Sub

    Private Sub dgvDDProducts_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles dgvDDProducts.MouseLeave
        ' Ends a pending edit so a checkbox click reaches Cells(0).Value before SaveSettings reads
        ' it.
        Try : dgvDDProducts.EndEdit() : Catch : End Try
    End Sub
    Private Sub dgvCMDDProducts_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles dgvCMDDProducts.MouseLeave
        Try : dgvCMDDProducts.EndEdit() : Catch : End Try
    End Sub

    ''' <summary>
    ''' Each setting is applied in its own Try, so one bad value does not stop the rest from
    ''' loading.
    ''' </summary>
    Private Sub LoadSettings()
        Dim z As Integer = 0
        Try
            ' The directory is set before the model, because the model handler builds the header
            ' path from tbxModelDir.Text.
            If My.Settings.ModelDirectoryString <> "" Then
                Try : tbxModelDir.Text = My.Settings.ModelDirectoryString : Catch ex As Exception : End Try
            End If
            If My.Settings.ModelNameString <> "" Then
                Try
                    If cbxModels.Items.Count > 0 Then
                        For z = 0 To cbxModels.Items.Count - 1
                            ' Names match case-insensitively after trimming; setting SelectedIndex
                            ' fires the model handler, which reloads the header and rebuilds
                            ' cboDatabases before the database name is matched below.
                            If cbxModels.Items(z).ToString.ToLower.Trim = My.Settings.ModelNameString.ToLower.Trim Then
                                cbxModels.SetItemChecked(z, True)
                                cbxModels.SelectedIndex = z
                            Else
                                cbxModels.SetItemChecked(z, False)
                            End If
                        Next
                    End If
                Catch ex As Exception : End Try
            End If
            ' Both the text and its operator index must be present for a filter to be restored.
            If My.Settings.FilterValue1 <> "" And My.Settings.FilterLogic1Index > -1 Then
                Try
                    tbxFilter1.Text = My.Settings.FilterValue1
                    cboFilter1.SelectedIndex = My.Settings.FilterLogic1Index
                Catch ex As Exception : End Try
            End If
            Try : radAND.Checked = My.Settings.FilterAnd : Catch ex As Exception : End Try
            If My.Settings.FilterValue2 <> "" And My.Settings.FilterLogic2Index > -1 Then
                Try
                    tbxFilter2.Text = My.Settings.FilterValue2
                    cboFilter2.SelectedIndex = My.Settings.FilterLogic2Index
                Catch ex As Exception : End Try
            End If
            If My.Settings.DBString <> "" Then
                Try
                    If cboDatabases.Items.Count > 0 Then
                        For z = 0 To cboDatabases.Items.Count - 1
                            ' Matched case-insensitively against the combo text; if nothing
                            ' matches, the selection is left unchanged.
                            If cboDatabases.Items(z).ToString.ToLower = My.Settings.DBString.ToLower Then
                                cboDatabases.SelectedIndex = z
                                Exit For
                            End If
                        Next
                    End If
                Catch ex As Exception : End Try
            End If
            ' A saved date is applied only if it lies within the pickers' current range; the start
            ' is applied first, so the end test below compares against the restored start.
            If My.Settings.DBStartDate >= dtpStart.Value And My.Settings.DBStartDate <= dtpEnd.Value Then
                Try : dtpStart.Value = My.Settings.DBStartDate : Catch ex As Exception : End Try
            End If
            If My.Settings.DBEndDate >= dtpStart.Value And My.Settings.DBEndDate <= dtpEnd.Value Then
                Try : dtpEnd.Value = My.Settings.DBEndDate : Catch ex As Exception : End Try
            End If
            ' Values below zero are treated as unset; a value outside the control's
            ' Minimum/Maximum throws and is ignored.
            If My.Settings.Interval > -1 Then
                Try : numDays.Value = My.Settings.Interval : Catch ex As Exception : End Try
            End If
            ' The Daily flag picks one of the two mode buttons and clears the other.
            Try : radDay.Checked = My.Settings.Daily : radMultipulDays.Checked = Not My.Settings.Daily : Catch ex As Exception : End Try

            If My.Settings.DurationDaysCheckList <> "" Then
                Try
                    ' Any entry other than "false" (trimmed, any case) counts as checked, so
                    ' "True, False, True" checks rows 0 and 2 only; entries beyond the row count
                    ' are skipped.
                    Dim stringArray() As String = My.Settings.DurationDaysCheckList.Split(","c)
                    If stringArray.Length > 0 Then
                        For z = 0 To stringArray.Length - 1
                            If z <= dgvDDProducts.Rows.Count - 1 Then
                                Dim checked As Boolean = True
                                If stringArray(z).Trim.ToLower = "false" Then checked = False
                                dgvDDProducts.Rows(z).Cells(0).Value = checked
                                dgvDDProducts.RefreshEdit()
                            End If
                        Next
                    End If
                Catch ex As Exception : End Try
            End If
            If My.Settings.ConDurationDaysCheckList <> "" Then
                Try
                    ' Without a row-count check, an extra entry throws at Rows(z); the catch stops
                    ' the loop after the earlier rows are applied.
                    Dim stringArray() As String = My.Settings.ConDurationDaysCheckList.Split(","c)
                    If stringArray.Length > 0 Then
                        For z = 0 To stringArray.Length - 1
                            Dim checked As Boolean = True
                            If stringArray(z).Trim.ToLower = "false" Then checked = False
                            dgvCMDDProducts.Rows(z).Cells(0).Value = checked
                            dgvCMDDProducts.RefreshEdit()
                        Next
                    End If
                Catch ex As Exception : End Try
            End If
            If My.Settings.OutputDirectoryString <> "" Then
                Try
                    FBD.SelectedPath = My.Settings.OutputDirectoryString
                    ' tbxDir receives a directory UniqueDir builds from the saved base path and
                    ' the "CIT_" prefix, while FBD keeps the base path that SaveSettings stores.
                    tbxDir.Text = UniqueDir(FBD.SelectedPath, "CIT_", False)
                Catch ex As Exception : End Try
            End If
            Try : chkModelParameters.Checked = My.Settings.ModelParameters : Catch ex As Exception : End Try
            Try : chkModelOutputForEachTimeStep.Checked = My.Settings.TimeStep : Catch ex As Exception : End Try
            ' Outside any inner Try, so a failure here falls to the outer catch.
            chkEnableFilter.Checked = My.Settings.FilterEnabled
        Catch ex As Exception
        End Try
    End Sub

    Private Sub SaveSettings()
        Dim z As Integer = 0
        ' Any exception before Save skips it, and none of the values are written to disk.
        Try
            My.Settings.ModelDirectoryString = tbxModelDir.Text.Trim
            If cbxModels.CheckedItems.Count > 0 Then
                My.Settings.ModelNameString = cbxModels.CheckedItems(0).ToString.Trim
            Else
                My.Settings.ModelNameString = ""
            End If
            My.Settings.FilterValue1 = tbxFilter1.Text.Trim
            My.Settings.FilterLogic1Index = cboFilter1.SelectedIndex
            My.Settings.FilterAnd = radAND.Checked
            My.Settings.FilterValue2 = tbxFilter2.Text.Trim
            My.Settings.FilterLogic2Index = cboFilter2.SelectedIndex
            ' Saves the combo's text, which LoadSettings later matches against the rebuilt list.
            My.Settings.DBString = cboDatabases.Text.Trim
            My.Settings.DBStartDate = dtpStart.Value
            My.Settings.DBEndDate = dtpEnd.Value
            My.Settings.Interval = CInt(numDays.Value)
            My.Settings.Daily = radDay.Checked

            ' A disabled grid saves an empty string, so LoadSettings skips it and the rows keep
            ' LoadDGVs' unchecked defaults.
            If dgvDDProducts.Enabled = True Then
                Dim results As String = ""
                For z = 0 To dgvDDProducts.Rows.Count - 1
                    ' CBool of an empty cell gives False; entries are joined with ", " and
                    ' LoadSettings splits on the comma and trims.
                    If CBool(dgvDDProducts.Rows(z).Cells(0).Value) = True Then
                        If results = "" Then results &= "True" Else results &= ", True"
                    Else
                        If results = "" Then results &= "False" Else results &= ", False"
                    End If
                Next
                My.Settings.DurationDaysCheckList = results
            Else
                My.Settings.DurationDaysCheckList = ""
            End If

            If dgvCMDDProducts.Enabled = True Then
                Dim results As String = ""
                For z = 0 To dgvCMDDProducts.Rows.Count - 1
                    If CBool(dgvCMDDProducts.Rows(z).Cells(0).Value) = True Then
                        If results = "" Then results &= "True" Else results &= ", True"
                    Else
                        If results = "" Then results &= "False" Else results &= ", False"
                    End If
                Next
                My.Settings.ConDurationDaysCheckList = results
            Else
                My.Settings.ConDurationDaysCheckList = ""
            End If

            ' Stores the browser's base path, not the unique directory shown in tbxDir.
            My.Settings.OutputDirectoryString = FBD.SelectedPath
            My.Settings.FilterEnabled = chkEnableFilter.Checked
            My.Settings.ModelParameters = chkModelParameters.Checked
            My.Settings.TimeStep = chkModelOutputForEachTimeStep.Checked
            My.Settings.Save()
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Column 0 is the checkbox and column 1 the label; row order is the position the saved
    ''' checklist strings rely on, so reordering rows shifts saved selections, and each call appends
    ''' another full set of rows.
    ''' </summary>
    Private Sub LoadDGVs()
        Try
            dgvDDProducts.Rows.Add(False, "DD")
            dgvDDProducts.Rows.Add(False, "Mean")
            dgvDDProducts.Rows.Add(False, "Min")
            dgvDDProducts.Rows.Add(False, "Max")
            dgvDDProducts.Rows.Add(False, "Sum")
            dgvDDProducts.Rows.Add(False, "Standard Deviation")
            dgvDDProducts.Rows.Add(False, "Start Date")

            dgvCMDDProducts.Rows.Add(False, "MCDD")
            dgvCMDDProducts.Rows.Add(False, "Mean")
            dgvCMDDProducts.Rows.Add(False, "Min")
            dgvCMDDProducts.Rows.Add(False, "Max")
            dgvCMDDProducts.Rows.Add(False, "Sum")
            dgvCMDDProducts.Rows.Add(False, "Standard Deviation")
            dgvCMDDProducts.Rows.Add(False, "Start Date")
            dgvCMDDProducts.Rows.Add(False, "Event Count")

            Dim z As Integer = 0
            ' Both grids get a fixed row height of 19.
            For z = 0 To dgvDDProducts.Rows.Count - 1
                Dim row As DataGridViewRow = dgvDDProducts.Rows(z)
                row.Height = 19
            Next
            For z = 0 To dgvCMDDProducts.Rows.Count - 1
                Dim row As DataGridViewRow = dgvCMDDProducts.Rows(z)
                row.Height = 19
            Next
        Catch ex As Exception
        End Try
    End Sub
End Class
