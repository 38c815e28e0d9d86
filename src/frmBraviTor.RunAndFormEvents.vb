' Runs the analysis and handles the form's other events. btnOK_Click calls a fixed sequence of
' steps: working folder and log, model header check, expressions, time step, scratch folder, SQL
' parameters, import and averaging of daily values, and the time step. Only when the time-step
' table has rows does it go on to the duration pass, products and metadata. Every exit path calls
' ResetClassVariables, which releases the COM objects held in fields and closes the SQL CE
' connection so the next run starts fresh. The remaining handlers manage folder pickers, saved
' settings, filter controls, the multi-day option and a Ctrl+T test-point dialog.
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.Carto
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports System.Data.SqlServerCe
Imports System.IO
Imports System.Data
Imports System.Runtime.InteropServices

Partial Public Class frmBraviTor
    Inherits System.Windows.Forms.Form

#Region "Class Variables"
    ''' <summary>
    ''' Frees the per-run state so a later click of OK starts clean. Each field is first released as
    ''' a COM object and then set to Nothing, so no later code can reach an object that has already
    ''' been released. Using a released runtime callable wrapper raises InvalidComObjectException.
    ''' </summary>
    Private Sub ResetClassVariables()
        ' The outer Try swallows any failure in the connection and clearing steps below. When that
        ' happens, the assignments after the failing line are skipped without any report.
        Try
            ' Each release has its own Try because Marshal.ReleaseComObject throws on Nothing or
            ' on an object that is not a COM object. This way a field that was never set in a
            ' failed or partial run does not stop the others from being released.
            Try
                Marshal.ReleaseComObject(_RM)
            Catch ex As Exception
            End Try
            Try
                Marshal.ReleaseComObject(_RAE)
            Catch ex As Exception
            End Try
            Try
                Marshal.ReleaseComObject(_ModelValue)
            Catch ex As Exception
            End Try
            Try
                Marshal.ReleaseComObject(_DDStartDate)
            Catch ex As Exception
            End Try
            Try
                Marshal.ReleaseComObject(_DDStartDatePrev)
            Catch ex As Exception
            End Try
            Try
                Marshal.ReleaseComObject(_DDCount)
            Catch ex As Exception
            End Try
            Try
                Marshal.ReleaseComObject(_DDCountPrev)
            Catch ex As Exception
            End Try
            Try
                Marshal.ReleaseComObject(_DD)
            Catch ex As Exception
            End Try
            Try
                Marshal.ReleaseComObject(_DDSum)
            Catch ex As Exception
            End Try
            Try
                Marshal.ReleaseComObject(_DDSumPrev)
            Catch ex As Exception
            End Try
            Try
                Marshal.ReleaseComObject(_DDMean)
            Catch ex As Exception
            End Try
            Try
                Marshal.ReleaseComObject(_DDMin)
            Catch ex As Exception
            End Try
            Try
                Marshal.ReleaseComObject(_DDMinPrev)
            Catch ex As Exception
            End Try
            Try
                Marshal.ReleaseComObject(_DDMax)
            Catch ex As Exception
            End Try
            Try
                Marshal.ReleaseComObject(_DDMaxPrev)
            Catch ex As Exception
            End Try
            Try
                Marshal.ReleaseComObject(_DDSquareDiff)
            Catch ex As Exception
            End Try
            Try
                Marshal.ReleaseComObject(_DDSumSquareDiff)
            Catch ex As Exception
            End Try
            Try
                Marshal.ReleaseComObject(_DDSumSquareDiffPrev)
            Catch ex As Exception
            End Try
            Try
                Marshal.ReleaseComObject(_DDStdDev)
            Catch ex As Exception
            End Try
            Try
                Marshal.ReleaseComObject(_MCDDTmpCount)
            Catch ex As Exception
            End Try
            Try
                Marshal.ReleaseComObject(_MCDDTmpCountPrev)
            Catch ex As Exception
            End Try
            Try
                Marshal.ReleaseComObject(_MCDDCount)
            Catch ex As Exception
            End Try
            Try
                Marshal.ReleaseComObject(_MCDDCountPrev)
            Catch ex As Exception
            End Try
            Try
                Marshal.ReleaseComObject(_MCDD)
            Catch ex As Exception
            End Try
            Try
                Marshal.ReleaseComObject(_MCDDTmpStartDate)
            Catch ex As Exception
            End Try
            Try
                Marshal.ReleaseComObject(_MCDDTmpStartDatePrev)
            Catch ex As Exception
            End Try
            Try
                Marshal.ReleaseComObject(_MCDDStartDatePrev)
            Catch ex As Exception
            End Try
            Try
                Marshal.ReleaseComObject(_MCDDStartDate)
            Catch ex As Exception
            End Try
            Try
                Marshal.ReleaseComObject(_MCDDEventCount)
            Catch ex As Exception
            End Try
            Try
                Marshal.ReleaseComObject(_MCDDEventCountPrev)
            Catch ex As Exception
            End Try
            Try
                Marshal.ReleaseComObject(_MCDDTmpSum)
            Catch ex As Exception
            End Try
            Try
                Marshal.ReleaseComObject(_MCDDTmpSumPrev)
            Catch ex As Exception
            End Try
            Try
                Marshal.ReleaseComObject(_MCDDSumPrev)
            Catch ex As Exception
            End Try
            Try
                Marshal.ReleaseComObject(_MCDDSum)
            Catch ex As Exception
            End Try
            Try
                Marshal.ReleaseComObject(_MCDDMean)
            Catch ex As Exception
            End Try
            Try
                Marshal.ReleaseComObject(_MCDDTmpMin)
            Catch ex As Exception
            End Try
            Try
                Marshal.ReleaseComObject(_MCDDTmpMinPrev)
            Catch ex As Exception
            End Try
            Try
                Marshal.ReleaseComObject(_MCDDMin)
            Catch ex As Exception
            End Try
            Try
                Marshal.ReleaseComObject(_MCDDMinPrev)
            Catch ex As Exception
            End Try
            Try
                Marshal.ReleaseComObject(_MCDDTmpMax)
            Catch ex As Exception
            End Try
            Try
                Marshal.ReleaseComObject(_MCDDTmpMaxPrev)
            Catch ex As Exception
            End Try
            Try
                Marshal.ReleaseComObject(_MCDDMax)
            Catch ex As Exception
            End Try
            Try
                Marshal.ReleaseComObject(_MCDDMaxPrev)
            Catch ex As Exception
            End Try
            Try
                Marshal.ReleaseComObject(_MCDDSquareDiff)
            Catch ex As Exception
            End Try
            Try
                Marshal.ReleaseComObject(_MCDDTmpSumSquareDiff)
            Catch ex As Exception
            End Try
            Try
                Marshal.ReleaseComObject(_MCDDTmpSumSquareDiffPrev)
            Catch ex As Exception
            End Try
            Try
                Marshal.ReleaseComObject(_MCDDSumSquareDiff)
            Catch ex As Exception
            End Try
            Try
                Marshal.ReleaseComObject(_MCDDSumSquareDiffPrev)
            Catch ex As Exception
            End Try
            Try
                Marshal.ReleaseComObject(_MCDDStdDev)
            Catch ex As Exception
            End Try

            ' The connection is closed only when it is not already closed, so calling this twice,
            ' or after a run that never opened it, does not close it again.
            If Not _SQLCeConnection.State = ConnectionState.Closed Then
                _SQLCeConnection.Close()
            End If

            _SQLCeCommand = Nothing
            _SQLCeEngine = Nothing
            _SQLCeCommand = Nothing
            _SQLCeConnection = Nothing
            _SQLCeDataAdapter = Nothing
            _SqlCeParameterD = Nothing
            _SqlCeParameterV = Nothing
            ' The fields are cleared only after every release attempt above has run. A field that
            ' failed to release is still dropped, so the next run does not pick up an object from
            ' this one.
            _RM = Nothing
            _RAE = Nothing
            _ModelValue = Nothing
            _DDStartDate = Nothing
            _DDStartDatePrev = Nothing
            _DDCount = Nothing
            _DDCountPrev = Nothing
            _DD = Nothing
            _DDSum = Nothing
            _DDSumPrev = Nothing
            _DDMean = Nothing
            _DDMin = Nothing
            _DDMinPrev = Nothing
            _DDMax = Nothing
            _DDMaxPrev = Nothing
            _DDSquareDiff = Nothing
            _DDSumSquareDiff = Nothing
            _DDSumSquareDiffPrev = Nothing
            _DDStdDev = Nothing
            _MCDDTmpCount = Nothing
            _MCDDTmpCountPrev = Nothing
            _MCDDCount = Nothing
            _MCDDCountPrev = Nothing
            _MCDD = Nothing
            _MCDDTmpStartDate = Nothing
            _MCDDTmpStartDatePrev = Nothing
            _MCDDStartDatePrev = Nothing
            _MCDDStartDate = Nothing
            _MCDDEventCount = Nothing
            _MCDDEventCountPrev = Nothing
            _MCDDTmpSum = Nothing
            _MCDDTmpSumPrev = Nothing
            _MCDDSumPrev = Nothing
            _MCDDSum = Nothing
            _MCDDMean = Nothing
            _MCDDTmpMin = Nothing
            _MCDDTmpMinPrev = Nothing
            _MCDDMin = Nothing
            _MCDDMinPrev = Nothing
            _MCDDTmpMax = Nothing
            _MCDDTmpMaxPrev = Nothing
            _MCDDMax = Nothing
            _MCDDMaxPrev = Nothing
            _MCDDSquareDiff = Nothing
            _MCDDTmpSumSquareDiff = Nothing
            _MCDDTmpSumSquareDiffPrev = Nothing
            _MCDDSumSquareDiff = Nothing
            _MCDDSumSquareDiffPrev = Nothing
            _MCDDStdDev = Nothing
        Catch ex As Exception
        End Try
    End Sub
#End Region

#Region "GUI"
    ''' <summary>
    ''' The buttons stay disabled for the whole run so a second click cannot start an overlapping
    ''' analysis. However the run ends, the tabs, Browse and OK are given back afterwards.
    ''' </summary>
    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        Try
            btnOK.Enabled = False
            btnBrowse.Enabled = False
            ' This flag stays True for the whole run. Finally always resets it, including after an
            ' error or an early exit.
            _LockTC = True
            ' This start time is read again at the end of the run, where GetElapsedTime turns it
            ' into the elapsed-time line in the log.
            _StartDT = Now

            CreateWorkingDir()
            ' The log is opened before any step runs, so AddLogText and the Catch block's
            ' LogFileAppend always have an open log to write to.
            LogFileOpen()
            AddLogText("START:  " & FormatDateTime(Now, vbShortDate) & "  " & FormatDateTime(Now, vbLongTime) & vbNewLine, LogLabel.LabelNone, False, False, False, False)

            ' If the header check fails, the run stops before the scratch folder is created. That
            ' is why this branch resets state and closes the log but has no scratch folder to
            ' delete.
            If VerifyModel(_XMLHeaderNode) Then
                ' The order matters: each step prepares fields or tables that a later step reads,
                ' ending with ApplyTimeStep filling _TimeStepDT, which is tested just below.
                GetExpressions()
                SetTimeStep()
                CreateScratchDir()
                CreateSQLParameters()
                ImportDV()
                AvergeDailyValues()
                ApplyTimeStep()
                ' When the time-step table has no rows there is nothing for StepThroughDuration to
                ' walk, so products and metadata are skipped and the run is logged as an error.
                If _TimeStepDT.Rows.Count > 0 Then
                    StepThroughDuration()
                    SaveProducts()
                    ExportMetaData()
                Else
                    AddLogText("Almanac is empty, exiting...", LogLabel.LabelError, False, True, False, False)
                    ResetClassVariables()
                    LogFileClose()
                    ' Exit Sub inside Try still runs Finally, so Browse, the tabs and OK are
                    ' restored on this path too.
                    Exit Sub
                End If
            Else
                AddLogText("In model header file...", LogLabel.LabelError, False, True, False, False)
                ResetClassVariables()
                LogFileClose()
                Exit Sub
            End If

            ' ResetClassVariables closes the SQL CE connection before DeleteScratchDir runs, so
            ' the folder is removed only after the connection to it is closed.
            ResetClassVariables()
            DeleteScratchDir()
            AddLogText("ANALYSIS COMPLETE", LogLabel.LabelNone, False, True, False, False)
            AddLogText(GetElapsedTime(_StartDT, Now), LogLabel.LabelNone, False, True, False, False)

            ' This clears the progress bar and message. btnOK and btnBrowse are re-enabled in
            ' Finally.
            PB1.Value = 0
            lblMsg1.Text = ""
            LogFileClose()
        Catch ex As Exception
            ' An exception anywhere above appends the stack trace and message to the log, then
            ' releases the run's objects and scratch folder and closes the log. No dialog is shown.
            LogFileAppend(vbNewLine & "ERROR: " & vbNewLine & _
                          _Indent & "StackTrace: " & ex.StackTrace.ToString() & vbNewLine & vbNewLine & _
                          _Indent & "Message: " & ex.Message & vbNewLine)
            ' This cleanup repeats the success path's release and delete. Both run whether the
            ' failure came before or after the scratch folder existed.
            ResetClassVariables()
            DeleteScratchDir()
            LogFileClose()
        Finally
            ' Browse is enabled here without a condition, but btnOK is not set directly; its state
            ' is left to IsOK.
            _LockTC = False
            btnBrowse.Enabled = True
            IsOK()
        End Try
    End Sub

    ''' <summary>
    ''' Lets the user choose where the output goes; the chosen folder is passed through UniqueDir
    ''' with "CIT_" before it is shown in tbxDir.
    ''' </summary>
    Private Sub btnBrowse_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBrowse.Click
        Try
            Dim result As System.Windows.Forms.DialogResult

            FBD.Description = "Select output directory."
            ' The previous output folder is offered as the starting point only if it still exists
            ' on disk. Otherwise the dialog opens at its own default.
            If tbxDir.Text <> "" Then
                If System.IO.Directory.Exists(tbxDir.Text) = True Then
                    FBD.SelectedPath = tbxDir.Text
                    FBD.RootFolder = Environment.SpecialFolder.MyComputer
                End If
            End If
            result = FBD.ShowDialog

            If result = Windows.Forms.DialogResult.OK Then
                tbxDir.Text = UniqueDir(FBD.SelectedPath, "CIT_", False)
            Else
                ' Cancelling clears the output folder rather than keeping the old value, so a
                ' folder must be picked again before the next run.
                tbxDir.Text = ""
            End If
        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Settings are saved on every close. Any error while saving is swallowed, so closing the form
    ''' is never blocked.
    ''' </summary>
    Private Sub frmFoxDuration_FormClosing(ByVal sender As Object, _
    ByVal e As System.Windows.Forms.FormClosingEventArgs) _
    Handles Me.FormClosing
        Try
            SaveSettings()
        Catch ex As Exception
        End Try
    End Sub

    Private Sub frmBraviTor_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        Try
            ' Comparing Modifiers to Keys.Control means only Ctrl+T opens the test-point dialog.
            ' Ctrl+Shift+T or Ctrl+Alt+T do nothing.
            If e.KeyCode = Keys.T AndAlso e.Modifiers = Keys.Control Then
                Dim frmTestPoint As New frmTestPoint(Me)
                frmTestPoint.ShowDialog()
                ' The dialog receives this form. Afterwards, test data is written only when both
                ' _TestX and _TestY are non-zero. For example, X = 512 with Y = 0 turns test
                ' output off.
                If _TestX = 0 Or _TestY = 0 Then
                    _TestWriteTestData = False
                Else
                    _TestWriteTestData = True
                End If
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' The grids are loaded before the saved settings are applied. An error in either step is
    ''' swallowed, so the form still opens with whatever had loaded by then.
    ''' </summary>
    Private Sub frmFoxDuration_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            LoadDGVs()
            LoadSettings()
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Index 0 means no second filter. In that case AND/OR cannot be chosen and the second filter
    ''' text is cleared, so a stale value is not kept.
    ''' </summary>
    Private Sub cboFilter2_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboFilter2.SelectedIndexChanged
        Try
            ' For example, choosing index 2 enables both radAND and radOR, and returning to index
            ' 0 disables them again.
            radAND.Enabled = cboFilter2.SelectedIndex > 0
            radOR.Enabled = cboFilter2.SelectedIndex > 0
            If cboFilter2.SelectedIndex = 0 Then tbxFilter2.Text = ""
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' CheckedChanged fires on both checking and unchecking. The day count is enabled only while
    ''' multi-day is selected, and the end date is recalculated each time because it depends on this
    ''' choice.
    ''' </summary>
    Private Sub radMultipulDays_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles radMultipulDays.CheckedChanged
        Try
            lblDays.Enabled = radMultipulDays.Checked
            numDays.Enabled = radMultipulDays.Checked
            RecalculateStartOrEndDate(StartOrEnd.EndDate)
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Opens a modal view of the current header file (_XMLHeaderFile). Errors are swallowed, so a
    ''' bad header path only means nothing is shown.
    ''' </summary>
    Private Sub btnHeader_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnHeader.Click
        Try
            Dim frmHeader As New frmFoxHeader(_XMLHeaderFile)
            frmHeader.ShowDialog()
            If frmHeader.TV.Nodes.Count > 0 Then
                frmHeader.TV.SelectedNode = frmHeader.TV.TopNode
                frmHeader.TV.Refresh()
            End If
        Catch ex As Exception
        End Try
    End Sub

    Private Sub btnModelBrowse_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnModelBrowse.Click
        Try
            Dim result As System.Windows.Forms.DialogResult

            ' The current model folder is used as the dialog's start only when it still exists on
            ' disk.
            If tbxModelDir.Text <> "" Then
                If System.IO.Directory.Exists(tbxModelDir.Text) = True Then
                    FBD.SelectedPath = tbxModelDir.Text
                End If
            End If

            FBD.Description = "Select the folder containing model header file(s)"
            result = FBD.ShowDialog

            If result = Windows.Forms.DialogResult.OK Then
                tbxModelDir.Text = FBD.SelectedPath
            Else
                ' Cancelling clears the model folder. Because that changes the text,
                ' tbxModelDir_TextChanged runs and GetModels is called for an empty folder.
                tbxModelDir.Text = ""
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' GetModels runs on every change to the text, whether it comes from the browse dialog, from
    ''' cancelling, or from each keystroke typed into the box.
    ''' </summary>
    Private Sub tbxModelDir_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tbxModelDir.TextChanged
        Try
            GetModels()
        Catch ex As Exception
        End Try
    End Sub

#End Region

End Class
