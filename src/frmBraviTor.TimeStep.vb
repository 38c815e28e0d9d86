' Collapses the Almanac table of dated values into one averaged row per fixed-length window of
' days, running from the start picker's date until a window starts past the end picker's date.
' ApplyTimeStep reads each window through the shared _SQLCeCommand and data adapter, writes each
' average into a Temp table, then drops and recreates Almanac, copies Temp into it and reloads the
' result into _TimeStepDT. CreateSQLParameters caches the @D and @V parameters of that same
' command, which ApplyTimeStep's INSERT fills in at each step. The GetTSQLDate overloads render
' dates as quoted literals that are spliced into the window queries.
Option Explicit On

Imports System.Data
Imports System.Data.SqlServerCe
Imports System.Drawing.Drawing2D
Imports System.Drawing.Drawing2D.Matrix
Imports System.Math

Partial Public Class frmBraviTor
    Inherits System.Windows.Forms.Form

#Region "Members"

#End Region 'Members

#Region "Functions"

#Region "User defined"

    ''' <summary>
    ''' Looks each name up on the shared command and reuses an existing parameter rather than adding
    ''' a second one, so it can run more than once; any exception is swallowed, leaving the fields
    ''' as they were.
    ''' </summary>
    Private Sub CreateSQLParameters()
        Try
            If Not _SQLCeCommand.Parameters.Contains("@D") Then
                _SqlCeParameterD = _SQLCeCommand.Parameters.Add("@D", SqlDbType.DateTime)
            Else
                _SqlCeParameterD = _SQLCeCommand.Parameters(_SQLCeCommand.Parameters.IndexOf("@D"))
            End If
            If Not _SQLCeCommand.Parameters.Contains("@V") Then
                _SqlCeParameterV = _SQLCeCommand.Parameters.Add("@V", SqlDbType.Float)
            Else
                _SqlCeParameterV = _SQLCeCommand.Parameters(_SQLCeCommand.Parameters.IndexOf("@V"))
            End If
        Catch ex As Exception
        End Try
    End Sub 'CreateSQLParameters

    Private Function GetTSQLDate(ByVal DateType As StartOrEnd) As String
        Try
            Dim Result As String = ""
            If DateType = StartOrEnd.StartDate Then
                ' The parts are not zero-padded, so 5 March 2021 becomes '2021-3-5' with the
                ' single quotes included; the time of day is dropped.
                Result = Chr(39) & CStr(DatePart(DateInterval.Year, dtpStart.Value)) & "-" & CStr(DatePart(DateInterval.Month, dtpStart.Value)) & "-" & CStr(DatePart(DateInterval.Day, dtpStart.Value)) & Chr(39)
            Else
                Result = Chr(39) & CStr(DatePart(DateInterval.Year, dtpEnd.Value)) & "-" & CStr(DatePart(DateInterval.Month, dtpEnd.Value)) & "-" & CStr(DatePart(DateInterval.Day, dtpEnd.Value)) & Chr(39)
            End If
            Return Result
        Catch ex As Exception
            Return ""
        End Try
    End Function 'GetTSQLDate ... Start or end str

    ''' <summary>
    ''' Same format as the other overload, used by ApplyTimeStep for each window's bounds.
    ''' </summary>
    Private Function GetTSQLDate(ByVal D As DateTime) As String
        Try
            Return Chr(39) & CStr(DatePart(DateInterval.Year, D)) & "-" & CStr(DatePart(DateInterval.Month, D)) & "-" & CStr(DatePart(DateInterval.Day, D)) & Chr(39)
        Catch ex As Exception
            Return ""
        End Try
    End Function 'GetTSQLDate ... D

    Private Sub ApplyTimeStep()
        Try
            lblMsg1.Text = "Applying time step…"
            AddLogText("Applying time step…", LogLabel.LabelNone, False, True, False, False)

            ' n is the number of days added to a window's start to get its inclusive end: with
            ' _TimeStep = 7 and a start of 1 Jan, the first window covers 1 Jan to 7 Jan.
            Dim n As Integer = _TimeStep - 1
            Dim DT0 As DateTime = dtpStart.Value 'start date 
            Dim DT1 As DateTime = DateAdd(DateInterval.Day, n, DT0)

            Dim ID As Integer = 0 'row ID

            Dim DT As New DataTable
            _SQLCeDataAdapter = New SqlCeDataAdapter
            _SQLCeDataAdapter.SelectCommand = _SQLCeCommand
            'Execute SQL Command
            _SQLCeCommand.CommandText = "SELECT D, V FROM Almanac ORDER BY D"
            AddLogText("Executing command text,  " & _SQLCeCommand.CommandText, LogLabel.LabelNone, False, False, False, True)
            Try
                _SQLCeDataAdapter.Fill(DT)
            Catch ex As Exception
                AddLogText("Executing command text", LogLabel.LabelError, False, False, False, True)
                AddLogText("Applying time step", LogLabel.LabelError, False, False, False, False)
                Exit Sub
            End Try
            ' The full table is read only to check that it has rows; DT is replaced below, so an
            ' empty Almanac stops the method here before Temp is created.
            If DT.Rows.Count = 0 Then
                AddLogText("Almanac is empty", LogLabel.LabelError, False, False, False, True)
                AddLogText("Applying time step", LogLabel.LabelError, False, False, False, False)
                Exit Sub
            End If

            DT = New DataTable
            'Create temp table used for the transform
            _SQLCeCommand.CommandText = "CREATE TABLE [Temp]([D] [datetime] NOT NULL, [V] [float] NOT NULL, UNIQUE ([D]))"
            AddLogText("Executing command text,  " & _SQLCeCommand.CommandText, LogLabel.LabelNone, False, False, False, True)
            ' Temp must not already exist, since the CREATE fails otherwise and the method stops
            ' with Almanac untouched.
            Try
                _SQLCeCommand.ExecuteNonQuery()
            Catch ex As Exception
                AddLogText("Executing command text", LogLabel.LabelError, False, False, False, True)
                AddLogText("Applying time step", LogLabel.LabelError, False, False, False, False)
                Exit Sub
            End Try

            AddLogText("Begin summarization on " & CStr(n + 1) & " day intervals", LogLabel.LabelNone, False, False, False, True)

            ' Window bounds are compared as date-only literals, so the time of day in DT0 and DT1
            ' plays no part in which rows match.
            _SQLCeCommand.CommandText = "SELECT D, V FROM Almanac WHERE D >= " & GetTSQLDate(DT0) & " AND D <= " & GetTSQLDate(DT1) & " ORDER BY D"
            Try
                _SQLCeDataAdapter.Fill(DT)
            Catch ex As Exception
                AddLogText("Applying time step", LogLabel.LabelError, False, False, False, False)
                Exit Sub
            End Try

            ' Sum and Count are Objects starting as Nothing, so a window with no numeric value can
            ' be told apart from one whose values sum to zero; under late binding, Nothing + 1
            ' gives 1 on the first numeric row.
            Dim Sum As Object = Nothing
            Dim Count As Object = Nothing
            Dim LastSum As Object = Nothing
            Dim LastCount As Object = Nothing

            ' Inclusive day count used as the progress maximum: 1 Jan to 31 Jan gives 31.
            Dim NDays As Integer = DateDiff(DateInterval.Day, dtpStart.Value, dtpEnd.Value) + 1
            Do
                LastSum = Sum
                LastCount = Count
                Sum = Nothing
                Count = Nothing
                If DT.Rows.Count > 0 Then
                    ' Only values that are present, not DBNull and numeric count toward the
                    ' window's average; all others are skipped.
                    For ID = 0 To DT.Rows.Count - 1
                        Dim V As Object = DT.Rows(ID)("V")
                        If Not V Is Nothing Then
                            If Not IsDBNull(V) Then
                                If IsNumeric(V) Then
                                    Count += 1
                                    Sum += V
                                End If
                            End If
                        End If
                    Next
                End If

                _SQLCeCommand.CommandText = "INSERT INTO Temp([D], [V]) VALUES (@D, @V)"
                ' Each output row is dated at its window's start, so Temp's UNIQUE date column
                ' gets one row per window.
                _SqlCeParameterD.Value = DT0
                _SqlCeParameterV.Value = Nothing
                ' The step's own average wins; with no numeric value in the window it repeats the
                ' previous step's average. LastSum and LastCount are only one step old, so a second
                ' empty step in a row has no average and gets no row.
                If Not Sum Is Nothing And Count > 0 Then
                    _SqlCeParameterV.Value = Sum / Count
                ElseIf Not LastSum Is Nothing And LastCount > 0 Then
                    _SqlCeParameterV.Value = LastSum / LastCount
                End If
                If Not _SqlCeParameterV.Value Is Nothing Then
                    Try
                        ' A failed insert is swallowed, so that window simply has no row and the
                        ' loop carries on.
                        _SQLCeCommand.ExecuteNonQuery()
                    Catch ex As Exception
                    End Try
                End If

                ' Windows are back to back without overlap: with a 7 day step from 1 Jan, the next
                ' window starts 8 Jan, and the progress value t becomes 7 of 31.
                DT0 = DateAdd(DateInterval.Day, 1, DT1)
                Dim t As Integer = CInt(DateDiff(DateInterval.Day, dtpStart.Value, DT0))
                PBValue(PB1, t, NDays, False, "")
                DT1 = DateAdd(DateInterval.Day, n, DT0)

                DT = New DataTable
                ' The last window can run past the end date: with a 7 day step over 1 to 31 Jan,
                ' windows start on 1, 8, 15, 22 and 29 Jan, and the last one reads rows up to 4
                ' Feb before DT0 moves to 5 Feb and the loop ends.
                _SQLCeCommand.CommandText = "SELECT D, V FROM Almanac WHERE D >= " & GetTSQLDate(DT0) & " AND D <= " & GetTSQLDate(DT1) & " ORDER BY D"
                Try
                    _SQLCeDataAdapter.Fill(DT)
                Catch ex As Exception
                    AddLogText("Applying time step", LogLabel.LabelError, False, False, False, False)
                    Exit Sub
                End Try
            Loop While DT0 <= dtpEnd.Value
            AddLogText("Completed summarization intervals", LogLabel.LabelNone, False, False, False, True)

            DT = Nothing

            'Remove the original table
            Try
                ' From here Almanac is rebuilt from Temp alone, so rows outside the stepped
                ' windows are not kept. The order drop, create, copy, drop Temp must hold, because
                ' Temp has the only copy of the averages until the copy finishes.
                _SQLCeCommand.CommandText = "DROP TABLE Almanac"
                AddLogText("Executing command text,  " & _SQLCeCommand.CommandText, LogLabel.LabelNone, False, False, False, True)
                _SQLCeCommand.ExecuteNonQuery()
            Catch ex As Exception
                AddLogText("Executing command text", LogLabel.LabelError, False, False, False, True)
                AddLogText("Applying time step", LogLabel.LabelError, False, False, False, False)
                Exit Sub
            End Try

            'Create primary table
            Try
                ' The recreated table has the same columns and types as Temp, so the copy below
                ' maps column for column.
                _SQLCeCommand.CommandText = "CREATE TABLE [Almanac]([D] [datetime] NOT NULL, [V] [float] NOT NULL, UNIQUE ([D]))"
                AddLogText("Executing command text,  " & _SQLCeCommand.CommandText, LogLabel.LabelNone, False, False, False, True)
                _SQLCeCommand.ExecuteNonQuery()
            Catch ex As Exception
                AddLogText("Executing command text", LogLabel.LabelError, False, False, False, True)
                AddLogText("Applying time step", LogLabel.LabelError, False, False, False, False)
                Exit Sub
            End Try

            Try
                _SQLCeCommand.CommandText = "INSERT INTO Almanac (Almanac.D, Almanac.V) SELECT Temp.D, Temp.V FROM Temp ORDER BY Temp.D"
                AddLogText("Executing command text,  " & _SQLCeCommand.CommandText, LogLabel.LabelNone, False, False, False, True)
                _SQLCeCommand.ExecuteNonQuery()
            Catch ex As Exception
                AddLogText("Executing command text", LogLabel.LabelError, False, False, False, True)
                AddLogText("Applying time step", LogLabel.LabelError, False, False, False, False)
                Exit Sub
            End Try

            'Drop "Temp" table 
            Try
                _SQLCeCommand.CommandText = "DROP TABLE Temp"
                AddLogText("Executing command text,  " & _SQLCeCommand.CommandText, LogLabel.LabelNone, False, False, False, True)
                _SQLCeCommand.ExecuteNonQuery()
            Catch ex As Exception
                AddLogText("Executing command text", LogLabel.LabelError, False, False, False, True)
                AddLogText("Applying time step", LogLabel.LabelError, False, False, False, False)
                Exit Sub
            End Try

            'Get results
            _SQLCeCommand.CommandText = "SELECT D, V FROM Almanac ORDER BY D"
            AddLogText("Executing command text,  " & _SQLCeCommand.CommandText, LogLabel.LabelNone, False, False, False, True)
            ' _TimeStepDT is given a fresh table, so rows from an earlier run are never mixed into
            ' this result.
            _TimeStepDT = New DataTable
            Try
                _SQLCeDataAdapter.Fill(_TimeStepDT)
            Catch ex As Exception
                AddLogText("Executing command text", LogLabel.LabelError, False, False, False, True)
                AddLogText("Applying time step", LogLabel.LabelError, False, False, False, False)
                Exit Sub
            End Try

            AddLogText("...successfully applied time step", LogLabel.LabelNone, False, False, False, False)
        Catch ex As Exception
            ' Only exceptions that no inner block caught reach here and have their details logged;
            ' the inner blocks log just a label and return.
            AddLogText("Applying time step", LogLabel.LabelError, False, False, False, False)
            LogException(ex)
        End Try
    End Sub 'ApplyTimeStep

#End Region 'User defined

#End Region 'Functions

End Class
