<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Drives the tool as a user does: the ArcMap stand-in opens frmBraviTor modally, and a timer inside
''' each modal loop works the controls of the form that it waits for, then closes that form.
''' </summary>
Friend Module Driver
    Private _Failure As Exception

    ''' <summary>
    ''' Starts the tool through stubs/ArcMap with the settings at their defaults, runs Drive on the
    ''' form, and rethrows what failed in it.
    ''' </summary>
    Public Sub RunTool(ByVal Drive As Action(Of frmBraviTor))
        Dim Saved As ApplicationSettingsBase = Settings()
        For Each P As SettingsProperty In Saved.Properties
            Saved(P.Name) = ComponentModel.TypeDescriptor.GetConverter(P.PropertyType).ConvertFromInvariantString(CStr(P.DefaultValue))
        Next
        RunAgain(Drive)
    End Sub

    ''' <summary>
    ''' Starts the tool again with the settings that were saved last.
    ''' </summary>
    Public Sub RunAgain(ByVal Drive As Action(Of frmBraviTor))
        _Failure = Nothing
        WhenShown("frmBraviTor", Sub(F) Drive(CType(F, frmBraviTor)))
        ArcMap.Main()
        If _Failure IsNot Nothing Then ExceptionDispatchInfo.Capture(_Failure).Throw()
    End Sub

    Public Sub WhenShown(ByVal FormName As String, ByVal Action As Action(Of Form))
        Dim T As New Timer With {.Interval = 20}
        AddHandler T.Tick, Sub()
                               Dim F As Form = Application.OpenForms(FormName)
                               If F Is Nothing OrElse Not F.Visible Then Return
                               ' The form's Load logs through Application.DoEvents, which runs this
                               ' tick too soon: wait until Load has returned.
                               If New StackTrace().GetFrames().Any(Function(Frame) Frame.GetMethod().Name = "OnLoad") Then Return
                               T.Stop()
                               Try
                                   Action(F)
                               Catch ex As Exception
                                   If _Failure Is Nothing Then _Failure = ex
                               End Try
                               F.Close()
                           End Sub
        T.Start()
    End Sub

    ''' <summary>
    ''' The tool's My.Settings, as saved and loaded between starts.
    ''' </summary>
    Public Function Settings() As ApplicationSettingsBase
        Dim T As Type = GetType(frmBraviTor).Assembly.GetType("BraviTor.My.MySettings")
        Return CType(T.GetProperty("Default", BindingFlags.Public Or BindingFlags.Static).GetValue(Nothing), ApplicationSettingsBase)
    End Function

    Public Function Find(Of T As Control)(ByVal F As Form, ByVal Name As String) As T
        Return CType(F.Controls.Find(Name, True)(0), T)
    End Function

    ''' <summary>
    ''' Points the form at the model folder and picks the model, as LoadSettings does.
    ''' </summary>
    Public Sub OpenModel(ByVal F As Form, ByVal Data As TestFolder, ByVal Model As String)
        Find(Of TextBox)(F, "tbxModelDir").Text = Data.ModelDir
        Dim Models As CheckedListBox = Find(Of CheckedListBox)(F, "cbxModels")
        Dim I As Integer = Models.Items.IndexOf(Model)
        Models.SetItemChecked(I, True)
        If Models.SelectedIndex = I Then Models.SelectedIndex = -1
        Models.SelectedIndex = I
    End Sub

    Public Sub Check(ByVal F As Form, ByVal Grid As String, ByVal ParamArray Rows() As Integer)
        For Each R As Integer In Rows
            Find(Of DataGridView)(F, Grid).Rows(R).Cells(0).Value = True
        Next
    End Sub

    ''' <summary>
    ''' Goes to the Output/Log tab, names the output folder and presses OK. Returns that folder.
    ''' </summary>
    Public Function RunOK(ByVal F As Form, ByVal Data As TestFolder) As String
        Find(Of TabControl)(F, "TC").SelectedIndex = 3
        Dim Output As String = Path.Combine(Data.OutDir, "CIT_" & Directory.GetDirectories(Data.OutDir).Length + 1)
        Find(Of TextBox)(F, "tbxDir").Text = Output
        Dim OK As Button = Find(Of Button)(F, "btnOK")
        Assert.True(OK.Enabled, "OK is not enabled")
        OK.PerformClick()
        Return Output
    End Function

    ''' <summary>
    ''' Presses Ctrl+T, types X and Y into the test point dialog and presses Button there.
    ''' </summary>
    Public Sub EnterTestPoint(ByVal F As Form, ByVal X As String, ByVal Y As String, Optional ByVal Button As String = "btnOK")
        WhenShown("frmTestPoint", Sub(T)
                                      Find(Of TextBox)(T, "tbxX").Text = X
                                      Find(Of TextBox)(T, "tbxY").Text = Y
                                      Find(Of Button)(T, Button).PerformClick()
                                  End Sub)
        GetType(Control).GetMethod("OnKeyDown", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(F, New Object() {New KeyEventArgs(Keys.Control Or Keys.T)})
    End Sub
End Module
