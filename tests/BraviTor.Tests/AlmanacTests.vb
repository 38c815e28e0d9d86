''' <summary>
''' The gauge readings become one value per time step (Metadata/Time Step Values.xml) in OK runs of
''' a model without parameters.
''' </summary>
Public Class AlmanacTests
    Implements IDisposable

    ''' <summary>
    ''' Each test gets its own folder, which Dispose removes once the test has finished.
    ''' </summary>
    Private ReadOnly Data As New TestFolder()

    Public Sub New()
        ' Every test runs the same model, Gauge Only, with the script [ModelValue] = X.
        Data.WriteModel("Gauge Only", "[ModelValue] = X", True)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Data.Dispose()
    End Sub

    Private Function RunSteps(ByVal Setup As Action(Of Form)) As String
        Dim Output As String = Nothing
        ' Output stays Nothing unless this lambda has reached RunOK by the time RunTool returns.
        ' Setup runs after the model is opened and before the per-step output box is ticked and OK
        ' is pressed.
        RunTool(Sub(F)
                    OpenModel(F, Data, "Gauge Only")
                    Setup(F)
                    Find(Of CheckBox)(F, "chkModelOutputForEachTimeStep").Checked = True
                    Output = RunOK(F, Data)
                End Sub)
        Return Output
    End Function

    ''' <summary>
    ''' Each step as "yyyy-MM-dd HH:mm=value".
    ''' </summary>
    Private Function TimeSteps(ByVal Output As String) As IEnumerable(Of String)
        Dim Steps As New DataSet
        Steps.ReadXml(Path.Combine(Output, "Metadata", "Time Step Values.xml"))
        ' Rows keep their order in the file, and each D value is parsed and rewritten in a fixed
        ' format, so the assertions compare plain strings.
        Return Steps.Tables(0).Select().Select(Function(R) Date.Parse(CStr(R("D"))).ToString("yyyy-MM-dd HH:mm") & "=" & CStr(R("V")))
    End Function

    <Fact>
    Public Sub DailyStepsAverageEachDayWithinTheRange()
        Data.WriteDatabase("2011-05-01T00:00:00=1", "2011-05-02T00:00:00=5", "2011-05-03T06:00:00=2", "2011-05-03T18:00:00=4",
                           "2011-05-03T18:00:00=4", "2011-05-04T00:00:00=7", "2011-05-05T00:00:00=8")
        Dim Output As String = RunSteps(Sub(F)
                                            Find(Of DateTimePicker)(F, "dtpStart").Value = #5/2/2011#
                                            Find(Of DateTimePicker)(F, "dtpEnd").Value = #5/4/2011#
                                        End Sub)
        Assert.Equal({"2011-05-02 00:00=5", "2011-05-03 00:00=3", "2011-05-04 00:00=7"}, TimeSteps(Output))
        Dim Log As String = File.ReadAllText(Path.Combine(Output, "Metadata", "Log.txt"))
        Assert.Contains("WARNING:      Importing line: 5", Log)
        Assert.Contains("Database imported (1errors)", Log)
    End Sub

    ''' <summary>
    ''' Three steps of three days; the second has no readings and repeats the first.
    ''' </summary>
    <Fact>
    Public Sub ThreeDayStepsAverageEachWindowAndRepeatAnEmptyOne()
        Data.WriteDatabase("2011-06-01T00:00:00=1", "2011-06-02T00:00:00=2", "2011-06-03T00:00:00=3",
                           "2011-06-07T00:00:00=4", "2011-06-08T00:00:00=5", "2011-06-09T00:00:00=6")
        Dim Output As String = RunSteps(Sub(F)
                                            Find(Of NumericUpDown)(F, "numDays").Value = 3
                                            Find(Of RadioButton)(F, "radMultipulDays").Checked = True
                                        End Sub)
        ' The steps are 06-01 to 06-03 (1, 2, 3 average 2), 06-04 to 06-06 (no readings, so the
        ' previous 2 repeats) and 06-07 to 06-09 (4, 5, 6 average 5).
        Assert.Equal({"2011-06-01 00:00=2", "2011-06-04 00:00=2", "2011-06-07 00:00=5"}, TimeSteps(Output))
    End Sub

    ''' <summary>
    ''' A range of two days with a step of five still gets one whole step.
    ''' </summary>
    <Fact>
    Public Sub StepLongerThanTwiceTheRangeMakesOneWholeStep()
        Data.WriteDatabase("2011-06-01T00:00:00=1", "2011-06-02T00:00:00=2", "2011-06-03T00:00:00=3", "2011-06-07T00:00:00=4")
        Dim Output As String = RunSteps(Sub(F)
                                            Find(Of DateTimePicker)(F, "dtpStart").Value = #6/2/2011#
                                            Find(Of DateTimePicker)(F, "dtpEnd").Value = #6/3/2011#
                                            Find(Of NumericUpDown)(F, "numDays").Value = 5
                                            Find(Of RadioButton)(F, "radMultipulDays").Checked = True
                                            ' After multiple-day steps are chosen, the end has
                                            ' moved from 06-03 to 06-06, the start plus four days.
                                            ' The single five-day step therefore covers 06-02 to
                                            ' 06-06: readings 2 and 3 average 2.5, and 06-07 falls
                                            ' outside.
                                            Assert.Equal(#6/6/2011#, Find(Of DateTimePicker)(F, "dtpEnd").Value)
                                        End Sub)
        Assert.Equal({"2011-06-02 00:00=2.5"}, TimeSteps(Output))
    End Sub
End Class
