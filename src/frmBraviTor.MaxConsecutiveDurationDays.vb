' Builds per-cell raster statistics with map-algebra expressions, one pass at a time, for two
' measures. The first is all duration days: a mean and standard deviation built from a count, a
' sum and summed squared differences. The second is the longest run of consecutive passes with
' data in a cell, tracked as its length, start date, event count, min, max, sum, mean and spread.
' Every Create method runs ModelPrep, binds its inputs through _RM, evaluates one expression into
' its output raster and calls ModelCleanUp, logging errors rather than rethrowing them. Running
' rasters pair a current field with a Prev field and branch on _FirstPass, and helpers at the end
' manage the scratch and working folders and expand relative paths.
Option Strict Off
Option Explicit On

Imports System.IO
Imports System.Data.OleDb
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.DataSourcesGDB
Imports ESRI.ArcGIS.DataSourcesRaster
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Carto

Partial Public Class frmBraviTor
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Divides the summed values by the count cell by cell. Con with no false branch leaves NoData
    ''' where Count is 0 or less, so a cell that never had data gets no mean instead of a division
    ''' by zero. Example: Sum 12 and Count 3 give 4.
    ''' </summary>
    Private Sub CreateDDMean()
        Try
            AddLogText("Calculating duration day mean...", LogLabel.LabelNone, False, True, False, False)
            ' One-shot results such as this mean pass Nothing and False to ModelPrep, while
            ' running totals pass their Prev raster and True.
            ModelPrep(Nothing, _DDMean, False)
            _RM.BindRaster(_DDCount, "Count")
            _RM.BindRaster(_DDSum, "Sum")
            ModelExecute("[NewMean] = Con([Count] > 0, [Sum] / [Count])", "NewMean", _DDMean)
            ModelCleanUp(False)
            AddLogText("...successfully calculated duration day mean", LogLabel.LabelNone, False, False, False, False)
        Catch ex As Exception
            ' The error is logged and not rethrown.
            LogException(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Squares the gap between the stored mean and [ModelValue], which the expression reads without
    ''' a BindRaster call here; _DDMean must already hold a mean when this runs. Example: mean 3 and
    ''' value 5 give (3 - 5)^2 = 4.
    ''' </summary>
    Private Sub CreateDDSquareDiff()
        Try
            AddLogText("Calculating duration day squared differences...", LogLabel.LabelNone, False, True, False, False)
            ModelPrep(Nothing, _DDSquareDiff, False)
            _RM.BindRaster(_DDMean, "Mean")
            ModelExecute("[Dif] = [Mean] - [ModelValue]" & vbCrLf & _
                         "[NewDifSquared] = Pow([Dif], 2)", "NewDifSquared", _DDSquareDiff)
            ModelCleanUp(False)
            AddLogText("...successfully calculated duration day difference of squares", LogLabel.LabelNone, False, False, False, False)
        Catch ex As Exception
            LogException(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Adds this pass's squared differences into the running total while keeping whichever side has
    ''' data.
    ''' </summary>
    Private Sub CreateDDSumSquareDiff()
        Try
            AddLogText("Calculating duration day sum of squared differences...", LogLabel.LabelNone, False, True, False, False)
            ModelPrep(_DDSumSquareDiffPrev, _DDSumSquareDiff, True)
            If _FirstPass Then
                ' On the first pass the total is the squared-difference raster itself: the field
                ' is pointed at the same object rather than evaluated.
                _DDSumSquareDiff = _DDSquareDiff
            Else
                _RM.BindRaster(_DDSumSquareDiffPrev, "SSD")
                _RM.BindRaster(_DDSquareDiff, "SD")
                ' Only SD gives SD, only SSD keeps SSD, both give SD + SSD, and neither stays
                ' NoData, so a pass without data never erases the total.
                ModelExecute("[NewInfo] = NOT IsNull([SD])" & vbCrLf & _
                             "[OldInfo] = NOT IsNull([SSD])" & vbCrLf & _
                             "[Temp] = Con([NewInfo] AND NOT [OldInfo], [SD], [SD] + [SSD])" & vbCrLf & _
                             "[NewSSD] = Con([OldInfo] AND NOT [NewInfo], [SSD], [Temp])", "NewSSD", _DDSumSquareDiff)
            End If
            ModelCleanUp(False)
            AddLogText("...successfully calculated duration day sum of squared differences", LogLabel.LabelNone, False, False, False, False)
        Catch ex As Exception
            LogException(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Takes the square root of SSD / Count, dividing by the count rather than by count minus one.
    ''' A single sample gives 0, and a Count of 0 or less gives NoData because the inner Con has no
    ''' false branch. Example: values 2 and 4 have mean 3, SSD 1 + 1 = 2, 2 / 2 = 1, root 1.
    ''' </summary>
    Private Sub CreateDDStdDev()
        Try
            AddLogText("Calculating duration day standard deviation...", LogLabel.LabelNone, False, True, False, False)
            ModelPrep(Nothing, _DDStdDev, False)
            _RM.BindRaster(_DDCount, "Count")
            _RM.BindRaster(_DDSumSquareDiff, "SSD")
            ModelExecute("[Temp] = Con([Count] == 1, 0, Con([Count] > 1, [SSD] / [Count])) " & vbCrLf & _
                         "[NewStdDev] = Pow([Temp], 0.5)", "NewStdDev", _DDStdDev)
            ModelCleanUp(False)
            AddLogText("...successfully calculated duration day standard deviation", LogLabel.LabelNone, False, False, False, False)
        Catch ex As Exception
            LogException(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Tracks the length of the current run of passes with data in each cell: it adds 1 where
    ''' [ModelValue] has data and resets to 0 where it is NoData. Example: data, data, NoData, data
    ''' gives 1, 2, 0, 1.
    ''' </summary>
    Private Sub CreateMCDDTempCount()
        Try
            AddLogText("Summing max consecutive duration day temp count...", LogLabel.LabelNone, False, True, False, False)
            ModelPrep(_MCDDTmpCountPrev, _MCDDTmpCount, True)
            If _FirstPass Then
                ' NOT IsNull turns the first pass straight into 1 where there is data and 0 where
                ' there is none, so later passes add 1 to a value rather than to NoData.
                ModelExecute("[NewTmpCount] = NOT IsNull([ModelValue])", "NewTmpCount", _MCDDTmpCount)
            Else
                _RM.BindRaster(_MCDDTmpCountPrev, "OldTmpCount")
                ModelExecute("[NewInfo] = NOT IsNull([ModelValue])" & vbCrLf & _
                             "[NewTmpCount] = Con([NewInfo], [OldTmpCount] + 1, 0)", "NewTmpCount", _MCDDTmpCount)
            End If
            ModelCleanUp(False)
            AddLogText("...successfully summed max consecutive duration day temp count", LogLabel.LabelNone, False, False, False, False)
        Catch ex As Exception
            LogException(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Keeps the longest run seen so far as the larger of the current run and the previous best;
    ''' with the runs 1, 2, 0, 1 above it reads 1, 2, 2, 2. It needs this pass's _MCDDTmpCount, so
    ''' CreateMCDDTempCount must run first.
    ''' </summary>
    Private Sub CreateMCDDCount()
        Try
            AddLogText("Calculating max consecutive duration day count...", LogLabel.LabelNone, False, True, False, False)
            ModelPrep(_MCDDCountPrev, _MCDDCount, True)
            _RM.BindRaster(_MCDDTmpCount, "TmpCount")
            If _FirstPass Then
                ModelExecute("[NewCount] = [TmpCount]", "NewCount", _MCDDCount)
            Else
                _RM.BindRaster(_MCDDCountPrev, "OldCount")
                ModelExecute("[NewCount] = MAX([TmpCount], [OldCount])", "NewCount", _MCDDCount)
            End If
            ModelCleanUp(False)
            AddLogText("...successfully calculated max consecutive duration day count", LogLabel.LabelNone, False, False, False, False)
        Catch ex As Exception
            LogException(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Records _Date when a run begins and carries the earlier start date forward otherwise. _Date
    ''' is pasted into the expression text, so its string form must read as a value in the
    ''' expression.
    ''' </summary>
    Private Sub CreateMCDDTmpStartDate()
        Try
            AddLogText("Calculating max consecutive duration day temp start date...", LogLabel.LabelNone, False, True, False, False)
            ModelPrep(_MCDDTmpStartDatePrev, _MCDDTmpStartDate, True)
            If _FirstPass Then
                ' Con with no false branch leaves NoData as the start date where the first pass
                ' has no data.
                ModelExecute("[NewTmpStartDate] = Con(NOT IsNull([ModelValue]), " & _Date & ")", "NewTmpStartDate", _MCDDTmpStartDate)
            Else
                _RM.BindRaster(_MCDDTmpStartDatePrev, "OldTmpStartDate")
                _RM.BindRaster(_MCDDTmpCountPrev, "OldTmpCount")
                _RM.BindRaster(_MCDDTmpCount, "TmpCount")
                ' A run begins where this pass's count is above 0 and the previous pass's count
                ' was 0, so both _MCDDTmpCount for this pass and _MCDDTmpCountPrev holding the
                ' last one are needed.
                ModelExecute("[NewTmpStartDate] = Con(([TmpCount] > 0) AND ([OldTmpCount] == 0), " & _Date & _
                             ", [OldTmpStartDate])", "NewTmpStartDate", _MCDDTmpStartDate)
            End If
            ModelCleanUp(False)
            AddLogText("...successfully calculated max consecutive duration day temp start date", LogLabel.LabelNone, False, False, False, False)
        Catch ex As Exception
            LogException(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Takes the running start date wherever the current run has reached the best length, else
    ''' keeps the previous best start.
    ''' </summary>
    Private Sub CreateMCDDStartDate()
        Try
            AddLogText("Calculating max consecutive duration day start date...", LogLabel.LabelNone, False, True, False, False)
            ModelPrep(_MCDDStartDatePrev, _MCDDStartDate, True)
            If _FirstPass Then
                ModelExecute("[NewStartDate] = Con(NOT IsNull([ModelValue]), " & _Date & ")", "NewStartDate", _MCDDStartDate)
            Else
                _RM.BindRaster(_MCDDStartDatePrev, "OldStartDate")
                _RM.BindRaster(_MCDDTmpStartDate, "TmpStartDate")
                _RM.BindRaster(_MCDDCount, "Count")
                _RM.BindRaster(_MCDDTmpCount, "TmpCount")
                ' Count already includes this pass, so TmpCount >= Count holds only while the
                ' current run is as long as the longest, and ties go to the later run. Example:
                ' runs 1, 2, 0, 1, 2 switch to the second run's start on the last pass.
                ModelExecute("[NewStartDate] = Con([TmpCount] >= [Count], [TmpStartDate], [OldStartDate])", "NewStartDate", _MCDDStartDate)
            End If
            ModelCleanUp(False)
            AddLogText("...successfully calculated max consecutive duration day start date", LogLabel.LabelNone, False, False, False, False)
        Catch ex As Exception
            LogException(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Keeps the smallest value of the current run.
    ''' </summary>
    Private Sub CreateMCDDTmpMin()
        Try
            AddLogText("Calculating max consecutive duration day temp min...", LogLabel.LabelNone, False, True, False, False)
            ModelPrep(_MCDDTmpMinPrev, _MCDDTmpMin, True)
            If _FirstPass Then
                ModelExecute("[NewTmpMin] = [ModelValue]", "NewTmpMin", _MCDDTmpMin)
            Else
                _RM.BindRaster(_MCDDTmpMinPrev, "OldTmpMin")
                ' Where a pass has no data, MIN with a NoData input yields NoData, so the next
                ' pass with data finds OldInfo false and starts the minimum again from
                ' [ModelValue]; this is what ties the minimum to one run.
                ModelExecute("[NewInfo] = NOT IsNull([ModelValue])" & vbCrLf & _
                             "[OldInfo] = NOT IsNull([OldTmpMin])" & vbCrLf & _
                             "[NewMin] = Con([NewInfo] AND NOT [OldInfo], [ModelValue], MIN([ModelValue], [OldTmpMin]))", "NewMin", _MCDDTmpMin)
            End If
            ModelCleanUp(False)
            AddLogText("...successfully calculated max consecutive duration day temp min", LogLabel.LabelNone, False, False, False, False)
        Catch ex As Exception
            LogException(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Copies the current run's minimum where that run is the longest, by the same TmpCount &gt;=
    ''' Count rule as CreateMCDDStartDate, and keeps the earlier best minimum elsewhere; it must
    ''' follow CreateMCDDCount and CreateMCDDTmpMin in each pass.
    ''' </summary>
    Private Sub CreateMCDDMin()
        Try
            AddLogText("Calculating max consecutive duration day min...", LogLabel.LabelNone, False, True, False, False)
            ModelPrep(_MCDDMinPrev, _MCDDMin, True)
            If _FirstPass Then
                ModelExecute("[NewMin] = [ModelValue]", "NewMin", _MCDDMin)
            Else
                _RM.BindRaster(_MCDDTmpCount, "TmpCount")
                _RM.BindRaster(_MCDDCount, "Count")
                _RM.BindRaster(_MCDDTmpMin, "TmpMin")
                _RM.BindRaster(_MCDDMinPrev, "OldMin")
                ModelExecute("[NewMin] = Con([TmpCount] >= [Count], [TmpMin], [OldMin])", "NewMin", _MCDDMin)
            End If
            ModelCleanUp(False)
            AddLogText("...successfully calculated max consecutive duration day min", LogLabel.LabelNone, False, False, False, False)
        Catch ex As Exception
            LogException(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Mirrors CreateMCDDTmpMin with MAX: the largest value of the current run, restarted from
    ''' [ModelValue] after a NoData pass clears it. Example: 3, 7, NoData, 5 gives 3, 7, NoData, 5.
    ''' </summary>
    Private Sub CreateMCDDTmpMax()
        Try
            AddLogText("Calculating max consecutive duration day temp max...", LogLabel.LabelNone, False, True, False, False)
            ModelPrep(_MCDDTmpMaxPrev, _MCDDTmpMax, True)
            If _FirstPass Then
                ModelExecute("[NewTmpMax] = [ModelValue]", "NewTmpMax", _MCDDTmpMax)
            Else
                _RM.BindRaster(_MCDDTmpMaxPrev, "OldTmpMax")
                ModelExecute("[NewInfo] = NOT IsNull([ModelValue])" & vbCrLf & _
                             "[OldInfo] = NOT IsNull([OldTmpMax])" & vbCrLf & _
                             "[NewMax] = Con([NewInfo] AND NOT [OldInfo], [ModelValue], MAX([ModelValue], [OldTmpMax]))", "NewMax", _MCDDTmpMax)
            End If
            ModelCleanUp(False)
            AddLogText("...successfully calculated max consecutive duration day temp max", LogLabel.LabelNone, False, False, False, False)
        Catch ex As Exception
            LogException(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Keeps the maximum of the longest run by the TmpCount &gt;= Count rule, so CreateMCDDCount
    ''' and CreateMCDDTmpMax must already have run this pass.
    ''' </summary>
    Private Sub CreateMCDDMax()
        Try
            AddLogText("Calculating max consecutive duration day max...", LogLabel.LabelNone, False, True, False, False)
            ModelPrep(_MCDDMaxPrev, _MCDDMax, True)
            If _FirstPass Then
                ModelExecute("[NewMax] = [ModelValue]", "NewMax", _MCDDMax)
            Else
                _RM.BindRaster(_MCDDTmpCount, "TmpCount")
                _RM.BindRaster(_MCDDCount, "Count")
                _RM.BindRaster(_MCDDTmpMax, "TmpMax")
                _RM.BindRaster(_MCDDMaxPrev, "OldMax")
                ModelExecute("[NewMax] = Con([TmpCount] >= [Count], [TmpMax], [OldMax])", "NewMax", _MCDDMax)
            End If
            ModelCleanUp(False)
            AddLogText("...successfully calculated max consecutive duration day max", LogLabel.LabelNone, False, False, False, False)
        Catch ex As Exception
            LogException(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Averages the values of the longest run: its sum over its length, NoData where Count is not
    ''' positive. Example: a best run of 3 passes summing 12 has mean 4.
    ''' </summary>
    Private Sub CreateMCDDMean()
        Try
            AddLogText("Calculating max consecutive duration day mean...", LogLabel.LabelNone, False, True, False, False)
            ModelPrep(Nothing, _MCDDMean, False)
            _RM.BindRaster(_MCDDCount, "Count")
            _RM.BindRaster(_MCDDSum, "Sum")
            ModelExecute("[NewMean] = Con([Count] > 0, [Sum] / [Count])", "NewMean", _MCDDMean)
            ModelCleanUp(False)
            AddLogText("...successfully calculated max consecutive duration day mean", LogLabel.LabelNone, False, False, False, False)
        Catch ex As Exception
            LogException(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Counts how many runs have started in each cell: it adds 1 where this pass has data and the
    ''' previous pass's run length was 0. Example: data, data, NoData, data gives 1, 1, 1, 2.
    ''' </summary>
    Private Sub CreateMCDDEventCount()
        Try
            AddLogText("Calculating max consecutive duration day event count...", LogLabel.LabelNone, False, True, False, False)
            ModelPrep(_MCDDEventCountPrev, _MCDDEventCount, True)
            If _FirstPass Then
                ModelExecute("[NewEventCount] = NOT IsNull([ModelValue])", "NewEventCount", _MCDDEventCount)
            Else
                _RM.BindRaster(_MCDDEventCountPrev, "OldEventCount")
                ' _MCDDTmpCountPrev is read as the previous pass's run length, the same field
                ' CreateMCDDTmpStartDate compares against.
                _RM.BindRaster(_MCDDTmpCountPrev, "OldTmpCount")
                ModelExecute("[NewInfo] = NOT IsNull([ModelValue])" & vbCrLf & _
                             "[NewEventCount] = Con(([OldTmpCount] == 0) AND ([NewInfo]), [OldEventCount] + 1, [OldEventCount])", "NewEventCount", _MCDDEventCount)
            End If
            ModelCleanUp(False)
            AddLogText("...successfully calculated max consecutive duration day event count", LogLabel.LabelNone, False, False, False, False)
        Catch ex As Exception
            LogException(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Running sum of the current run, restarted the same way as CreateMCDDTmpMin: a NoData pass
    ''' turns the sum to NoData and the next value starts it again. Example: 2, 4, NoData, 5 gives
    ''' 2, 6, NoData, 5.
    ''' </summary>
    Private Sub CreateMCDDTmpSum()
        Try
            AddLogText("Calculating max consecutive duration day temp sum...", LogLabel.LabelNone, False, True, False, False)
            ModelPrep(_MCDDTmpSumPrev, _MCDDTmpSum, True)
            If _FirstPass Then
                ModelExecute("[NewTmpSum] = [ModelValue]", "NewTmpSum", _MCDDTmpSum)
            Else
                _RM.BindRaster(_MCDDTmpSumPrev, "OldTmpSum")
                ModelExecute("[NewInfo] = NOT IsNull([ModelValue])" & vbCrLf & _
                             "[OldInfo] = NOT IsNull([OldTmpSum])" & vbCrLf & _
                             "[NewSum] = Con([NewInfo] AND NOT [OldInfo], [ModelValue], [ModelValue] + [OldTmpSum])", "NewSum", _MCDDTmpSum)
            End If
            ModelCleanUp(False)
            AddLogText("...successfully calculated max consecutive duration day temp sum", LogLabel.LabelNone, False, False, False, False)
        Catch ex As Exception
            LogException(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Keeps the sum of the longest run by the TmpCount &gt;= Count rule; CreateMCDDMean divides
    ''' this by _MCDDCount.
    ''' </summary>
    Private Sub CreateMCDDSum()
        Try
            AddLogText("Calculating max consecutive duration day sum...", LogLabel.LabelNone, False, True, False, False)
            ModelPrep(_MCDDSumPrev, _MCDDSum, True)
            If _FirstPass Then
                ModelExecute("[NewSum] = [ModelValue]", "NewSum", _MCDDSum)
            Else
                _RM.BindRaster(_MCDDTmpCount, "TmpCount")
                _RM.BindRaster(_MCDDCount, "Count")
                _RM.BindRaster(_MCDDTmpSum, "TmpSum")
                _RM.BindRaster(_MCDDSumPrev, "OldSum")
                ModelExecute("[NewSum] = Con([TmpCount] >= [Count], [TmpSum], [OldSum])", "NewSum", _MCDDSum)
            End If
            ModelCleanUp(False)
            AddLogText("...successfully calculated max consecutive duration day sum", LogLabel.LabelNone, False, False, False, False)
        Catch ex As Exception
            LogException(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Turns the longest run from a count of passes into a duration by multiplying by _TimeStep,
    ''' whose text is pasted into the expression. Example: a best run of 3 passes with a time step
    ''' of 2 gives 6.
    ''' </summary>
    Private Sub CreateMCDD()
        Try
            AddLogText("Calculating max consecutive duration days...", LogLabel.LabelNone, False, True, False, False)
            ModelPrep(Nothing, _MCDD, False)
            _RM.BindRaster(_MCDDCount, "MCDDCount")
            ModelExecute("[NewMCDD] = [MCDDCount] * " & _TimeStep, "NewMCDD", _MCDD)
            ModelCleanUp(False)
            AddLogText("...successfully calculated consecutive duration days", LogLabel.LabelNone, False, False, False, False)
        Catch ex As Exception
            LogException(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Squares the difference between _MCDDMean and [ModelValue] for this pass; the run and
    ''' best-run sums of squared differences build on it.
    ''' </summary>
    Private Sub CreateMCDDSquareDiff()
        Try
            AddLogText("Calculating max consecutive duration days squared differences...", LogLabel.LabelNone, False, True, False, False)
            ModelPrep(Nothing, _MCDDSquareDiff, False)
            _RM.BindRaster(_MCDDMean, "Mean")
            ModelExecute("[Diff] = [Mean] - [ModelValue]" & vbCrLf & _
                         "[NewSquaredDiff] = Pow([Diff], 2)", "NewSquaredDiff", _MCDDSquareDiff)
            ModelCleanUp(False)
            AddLogText("...successfully calculated max consecutive duration days difference of squares", LogLabel.LabelNone, False, False, False, False)
        Catch ex As Exception
            LogException(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Accumulates squared differences over the current run.
    ''' </summary>
    Private Sub CreateMCDDTmpSumSquareDiff()
        Try
            AddLogText("Calculating max consecutive duration days temp sum of squared differences...", LogLabel.LabelNone, False, True, False, False)
            ModelPrep(_MCDDTmpSumSquareDiffPrev, _MCDDTmpSumSquareDiff, True)
            If _FirstPass Then
                ' The first pass computes the square directly from _MCDDMean instead of reading
                ' _MCDDSquareDiff; later passes need CreateMCDDSquareDiff to have run first.
                _RM.BindRaster(_MCDDMean, "Mean")
                ModelExecute("[Diff] = [Mean] - [ModelValue]" & vbCrLf & _
                             "[NewTmpSumSquaredDiff] = Pow([Diff], 2)", "NewTmpSumSquaredDiff", _
                             _MCDDTmpSumSquareDiff)
            Else
                _RM.BindRaster(_MCDDTmpCount, "TmpCount")
                _RM.BindRaster(_MCDDCount, "Count")
                _RM.BindRaster(_MCDDSquareDiff, "SquareDiff")
                _RM.BindRaster(_MCDDTmpSumSquareDiffPrev, "OldTmpSumSquareDiff")
                ' Unlike CreateDDSumSquareDiff there is no branch for old data without new data,
                ' so a NoData pass gives NoData and the next value restarts the sum.
                ModelExecute("[NewInfo] = NOT IsNull([SquareDiff])" & vbCrLf & _
                             "[OldInfo] = NOT IsNull([OldTmpSumSquareDiff])" & vbCrLf & _
                             "[NewTmpSumSquaredDiff] = Con([NewInfo] AND NOT [OldInfo], [SquareDiff], [SquareDiff] + [OldTmpSumSquareDiff])", "NewTmpSumSquaredDiff", _
                             _MCDDTmpSumSquareDiff)
            End If
            ModelCleanUp(False)
            AddLogText("...successfully calculated max consecutive duration days temp sum of difference of squares", LogLabel.LabelNone, False, False, False, False)
        Catch ex As Exception
            LogException(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Keeps the squared-difference total of the longest run by the same TmpCount &gt;= Count rule,
    ''' taking the plain square on the first pass.
    ''' </summary>
    Private Sub CreateMCDDSumSquareDiff()
        Try
            AddLogText("Calculating max consecutive duration days sum of squared differences...", LogLabel.LabelNone, False, True, False, False)
            ModelPrep(_MCDDSumSquareDiffPrev, _MCDDSumSquareDiff, True)
            If _FirstPass Then
                _RM.BindRaster(_MCDDSquareDiff, "SquareDiff")
                ModelExecute("[NewSumSquareDiff] = [SquareDiff]", "NewSumSquareDiff", _MCDDSumSquareDiff)
            Else
                _RM.BindRaster(_MCDDTmpCount, "TmpCount")
                _RM.BindRaster(_MCDDCount, "Count")
                _RM.BindRaster(_MCDDSumSquareDiffPrev, "OldSumSquareDiff")
                _RM.BindRaster(_MCDDTmpSumSquareDiff, "TmpSumSquareDiff")
                ModelExecute("[NewSumSquareDiff] = Con([TmpCount] >= [Count], [TmpSumSquareDiff], [OldSumSquareDiff])", "NewSumSquareDiff", _
                             _MCDDSumSquareDiff)
            End If
            ModelCleanUp(False)
            AddLogText("...successfully calculated max consecutive duration days sum of difference of squares", LogLabel.LabelNone, False, False, False, False)
        Catch ex As Exception
            LogException(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Same formula as CreateDDStdDev, applied to the longest run: the root of SSD / Count, 0 for
    ''' one pass and NoData for none.
    ''' </summary>
    Private Sub CreateMCDDStdDev()
        Try
            AddLogText("Calculating max consecutive duration days standard deviation...", LogLabel.LabelNone, False, True, False, False)
            ModelPrep(Nothing, _MCDDStdDev, False)
            _RM.BindRaster(_MCDDCount, "Count")
            _RM.BindRaster(_MCDDSumSquareDiff, "SSD")
            ModelExecute("[Temp] = Con([Count] == 1, 0, Con([Count] > 1, [SSD] / [Count]))" & vbCrLf & _
                         "[NewStdDev] = Pow([Temp], 0.5)", "NewStdDev", _MCDDStdDev)
            ModelCleanUp(False)
            AddLogText("...successfully calculated max consecutive duration days standard deviation", LogLabel.LabelNone, False, False, False, False)
        Catch ex As Exception
            LogException(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Clears _ScratchDir in three stages and ignores every failure: each file in Rasters, then
    ''' each subfolder there, then the whole scratch folder recursively.
    ''' </summary>
    Private Sub DeleteScratchDir()
        Try
            ' If Rasters does not exist, GetDirectories throws and the outer Catch ends the method
            ' before the final delete.
            Dim dirs() As String = Directory.GetDirectories(_ScratchDir & "/Rasters")
            Dim files() As String = Directory.GetFiles(_ScratchDir & "/Rasters")
            Dim i As Integer = 0
            If files.Length > 0 Then
                For i = 0 To files.Length - 1
                    Try
                        File.Delete(files(i))
                    Catch ex As Exception

                    End Try
                Next
            End If
            If dirs.Length > 0 Then
                For i = 0 To dirs.Length - 1
                    Try
                        ' Directory.Delete without the recursive flag removes only empty folders;
                        ' ones that still hold content are left to the recursive delete below.
                        Directory.Delete(dirs(i))
                    Catch ex As Exception

                    End Try
                Next
            End If
            If System.IO.Directory.Exists(_ScratchDir) Then Directory.Delete(_ScratchDir, True)
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Returns an empty string for blank input, for a path that fails the optional existence check,
    ''' and for any exception, including Nothing passed in. Only paths beginning with .\ or ./ are
    ''' joined to the model folder in tbxModelDir; others such as ..\Data or C:\Data pass through
    ''' unchanged.
    ''' </summary>
    Private Function RelativeToAbsolutePath(ByVal RelativePath As String, ByVal CheckExists As Boolean, ByVal IsDirectory As Boolean) As String
        Try
            RelativeToAbsolutePath = ""
            If Not RelativePath.Trim = "" Then
                RelativeToAbsolutePath = RelativePath
                If RelativeToAbsolutePath.StartsWith(".\") Or RelativeToAbsolutePath.StartsWith("./") Then
                    ' TrimStart removes every leading dot and keeps the separator, so "Model" with
                    ' "./Data" gives "Model/Data".
                    RelativeToAbsolutePath = tbxModelDir.Text & RelativeToAbsolutePath.TrimStart("."c)
                End If
                If CheckExists Then
                    ' IsDirectory picks Directory.Exists or File.Exists, so a folder path checked
                    ' as a file comes back empty.
                    If IsDirectory Then
                        If Not System.IO.Directory.Exists(RelativeToAbsolutePath) Then RelativeToAbsolutePath = ""
                    Else
                        If Not System.IO.File.Exists(RelativeToAbsolutePath) Then RelativeToAbsolutePath = ""
                    End If
                End If
            End If
        Catch ex As Exception
            RelativeToAbsolutePath = ""
        End Try

    End Function

    ''' <summary>
    ''' Creates the output folder named in tbxDir with Rasters and Metadata subfolders.
    ''' </summary>
    Private Sub CreateWorkingDir()
        Try
            ' _WorkingDir is set before the folders are created, so it keeps the text even when
            ' creation fails. The failure is shown in the log box, as the log file can't be opened.
            _WorkingDir = tbxDir.Text
            ' CreateDirectory also builds missing parent folders and does nothing if the folder
            ' already exists, so calling this again leaves existing folders in place.
            System.IO.Directory.CreateDirectory(_WorkingDir)
            System.IO.Directory.CreateDirectory(_WorkingDir & "/Rasters")
            System.IO.Directory.CreateDirectory(_WorkingDir & "/Metadata")
        Catch ex As Exception
            AddLogText("Creating output directory: " & _WorkingDir, LogLabel.LabelError)
        End Try
    End Sub

End Class
