' Records test-point values into a table, writes a run log to the form's text box and a file,
' exports run metadata, and builds and runs map-algebra scripts on a raster model. GetModels loads
' each XML file in the model folder and lists those whose root element is model_description_file
' and which VerifyModel accepts; VerifyModel fills _ParameterInfoCollection with the parameter
' rasters. GetExpressions turns the header into _ModelExp and the filter controls into _FilterExp,
' which CreateModelForDate combines for each time step to produce _ModelValue. ModelPrep,
' ModelExecute and ModelCleanUp run further scripts over _ModelValue, each sequence on a new model
' object. File logging works only after LogFileOpen has set _LogFile.
Imports System.IO
Imports System.Data.OleDb

Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Catalog
Imports ESRI.ArcGIS.CatalogUI
Imports ESRI.ArcGIS.DataSourcesRaster
Imports ESRI.ArcGIS.DataSourcesFile
Imports ESRI.ArcGIS.DataSourcesGDB
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.GeoAnalyst
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Geometry


Partial Public Class frmBraviTor
    Inherits System.Windows.Forms.Form

#Region " Code to test "

    ''' <summary>
    ''' Appends one row to _TestDT: the date goes in column 0, the value in column 1, and the value
    ''' of Rs(C) at the test point in column C + 2. The table therefore needs at least Rs.Length + 2
    ''' columns in that order. Errors are swallowed, so a partly filled row can stay in the table.
    ''' </summary>
    Private Sub TestAddValueToDT(ByVal D As Object, ByVal V As Object, ByVal Rs() As IRaster)
        Try
            If Not _TestWriteTestData Then Exit Sub

            _TestDT.Rows.Add()

            Dim C As Integer

            Dim DR As System.Data.DataRow = _TestDT.Rows(_TestDT.Rows.Count - 1)

            ' A Nothing date or value leaves that cell unset rather than failing.
            If Not D Is Nothing Then DR.Item(0) = D
            If Not V Is Nothing Then DR.Item(1) = V

            If Not Rs Is Nothing Then
                Dim RV As Object
                Dim R As IRaster
                For C = 0 To Rs.Length - 1
                    R = Rs(C)

                    RV = TestRasterValueFromPoint(R)

                    If Not RV Is Nothing Then
                        DR.Item(C + 2) = RV
                    Else
                        ' A raster with no value at the point is marked with the text "Null", so
                        ' the cell is never left empty for a raster that was passed in.
                        DR.Item(C + 2) = "Null"
                    End If
                Next
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Writes the raster's test-point value into the named column of the last row, so a row must
    ''' already exist from TestAddValueToDT. An unknown column name makes IndexOf return -1, and
    ''' nothing is written.
    ''' </summary>
    Private Sub TestAddAtIndex(ByVal ColName As String, ByVal R As IRaster)
        Try
            If Not _TestWriteTestData Then Exit Sub

            Dim V As Object = TestRasterValueFromPoint(R)
            Dim I As Integer = _TestDT.Columns.IndexOf(ColName)

            If I >= 0 And I <= _TestDT.Columns.Count - 1 Then
                _TestDT.Rows(_TestDT.Rows.Count - 1).Item(I) = V
            End If
        Catch ex As Exception
        End Try
    End Sub

    Private Sub TestSaveDT()
        Try
            If Not _TestWriteTestData Then Exit Sub

            ' DataTable.WriteXml needs a table name, so it is set before writing.
            _TestDT.TableName = "Test Point"

            ' The file name carries the test coordinates, so each test point gets its own file and
            ' a rerun at the same point replaces it.
            _TestDT.WriteXml(_WorkingDir & "/Metadata/Test Point (X " & _TestX & " Y " & _TestY & ").xml")
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Runs once per time step. The test point and the table are created lazily on the first call,
    ''' and each call then adds one row.
    ''' </summary>
    Private Sub TestAddTimeStep(ByVal D As Date, ByVal V As Double)

        Try
            If Not _TestWriteTestData Then Exit Sub

            Dim Rs() As IRaster = {_ModelValue, _DDMean, _DDMin, _DDMax, _DDSum, _DDStdDev, _DDStartDate, _DD, _MCDDMean, _MCDDMin, _MCDDMax, _MCDDSum, _MCDDStdDev, _MCDDStartDate, _MCDDEventCount, _MCDD}

            ' The two arrays are parallel by position: ColNames(i) names the column for Rs(i).
            ' Adding a raster to one means adding its name at the same index in the other.
            Dim ColNames() As String = {"ModelValue", "DD_Mean", "DD_Min", "DD_Max", "DD_Sum", "DD_StDev", "DD_StDate", "DD", "MCDD_Mean", "MCDD_Min", "MCDD_Max", "MCDD_Sum", "MCDD_StDev", "MCDD_StDate", "MCDD_Event", "MCDD"}

            If _TestPoint Is Nothing Then TestPoint()
            If _TestDT Is Nothing Then TestDT(Rs, ColNames)
            TestAddValueToDT(D, V, Rs)
        Catch ex As Exception
        End Try
    End Sub

#End Region

#Region " Log: Display in GUI and to File "

    ''' <summary>
    ''' Steps run in a fixed order: indent, duplicate check, clear, label prefix, blank line.
    ''' Example: Text "x" with Label = LabelError and Indent = True becomes _Indent &amp; "ERROR:  "
    ''' &amp; _Indent &amp; "x". The same text goes to the text box and to the log file.
    ''' </summary>
    Private Sub AddLogText(ByVal Text As String, Optional ByVal Label As LogLabel = LogLabel.LabelNone, Optional ByVal Clear As Boolean = False, Optional ByVal AddBlankLine As Boolean = False, Optional ByVal CheckContains As Boolean = False, Optional ByVal Indent As Boolean = False)

        Try

            If Indent Then
                Text = _Indent & Text
            End If

            ' The duplicate check compares the indented text before any label prefix is added, and
            ' it runs before Clear, so it searches the log as it was.
            If CheckContains And tbxLog.Text.Contains(Text) Then Exit Sub

            If Clear Then
                tbxLog.Clear()
            End If

            If Label = LogLabel.LabelError Then
                Text = _Indent & "ERROR:  " & Text
            ElseIf Label = LogLabel.LabelWarning Then
                Text = _Indent & "WARNING:  " & Text
            End If

            If AddBlankLine Then
                Text = vbCrLf & Text
            End If

            ' The box gets an explicit CRLF, while WriteLine in LogFileAppend adds the file's own
            ' line ending.
            tbxLog.AppendText(Text & vbCrLf)

            LogFileAppend(Text)

            ' Processes pending window messages so the log repaints during long runs; other UI
            ' events can also run here.
            Application.DoEvents()


        Catch ex As Exception

        End Try

    End Sub

    Private Sub LogFileOpen()
        Try
            ' Opens in append mode, so Log.txt accumulates over runs. If opening fails, _LogFile
            ' keeps its earlier value, and LogFileAppend writes nothing while it is Nothing.
            _LogFile = My.Computer.FileSystem.OpenTextFileWriter(_WorkingDir & "/Metadata/Log.txt", True)
        Catch ex As Exception
        End Try
    End Sub

    Private Sub LogFileAppend(ByVal Line As String)
        Try
            If Not _LogFile Is Nothing Then
                _LogFile.WriteLine(Line)

                ' Flushing after every line keeps the file complete up to the last message even if
                ' LogFileClose is never reached.
                _LogFile.Flush()
            End If

        Catch ex As Exception
        End Try
    End Sub

    Private Sub LogFileClose()
        Try
            _LogFile.Close()
        Catch ex As Exception
        End Try
    End Sub

#End Region

#Region " Other Export "

    ''' <summary>
    ''' Appends to Settings.txt, so repeated runs in one working directory stack their settings. The
    ''' filter expression is written under the same checked-and-enabled condition that
    ''' GetExpressions uses to build it. On failure the writer is closed so the file is not left
    ''' open.
    ''' </summary>
    Private Sub ExportSettings()
        Dim F As StreamWriter = Nothing
        Try
            F = My.Computer.FileSystem.OpenTextFileWriter(_WorkingDir & "/Metadata/Settings.txt", True)

            Dim N As System.Xml.XmlNode = GetXMLNodeByName(_XMLHeaderNode, "title")

            ' If the header has no title element, N is Nothing and this line throws; the Catch
            ' then logs an export error.
            F.WriteLine("Model: " & N.InnerText)

            F.WriteLine("")

            F.WriteLine("Filter: " & chkEnableFilter.Checked)

            If chkEnableFilter.Checked And chkEnableFilter.Enabled Then
                F.WriteLine("Filter expression: " & _FilterExp)
            End If

            F.WriteLine("Model expression(s): " & _ModelExp)

            F.WriteLine("")
            F.WriteLine("Database: " & cboDatabases.Text)
            F.WriteLine("Date Range: " & dtpStart.Value & " - " & dtpEnd.Value)

            If radDay.Checked Then
                F.WriteLine("Time Step: 1 day")
            Else
                F.WriteLine("Time Step: " & numDays.Value & " days")
            End If

            F.Close()
            F = Nothing

        Catch ex As Exception
            If Not F Is Nothing Then F.Close()
            AddLogText("Exporting settings", LogLabel.LabelError)
            LogException(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Wraps _TimeStepDT in a named DataSet so the XML root is TimeStepValues. The field is cleared
    ''' only after a successful write; a second call then passes Nothing to Tables.Add, which throws
    ''' and is logged.
    ''' </summary>
    Private Sub ExportDateValueTable()
        Try
            Dim DS As New System.Data.DataSet
            DS.Tables.Add(_TimeStepDT)
            DS.DataSetName = "TimeStepValues"
            DS.WriteXml(_WorkingDir & "/Metadata/Time Step Values.xml")
            _TimeStepDT = Nothing
        Catch ex As Exception
            AddLogText("Exporting time step values", LogLabel.LabelError)
        End Try
    End Sub

    Private Sub ExportModelHeaderFile()
        Try
            ' The file is named after the first checked model, so with nothing checked the lookup
            ' throws and an error is logged.
            _XMLHeaderFile.Save(_WorkingDir & "/Metadata/" & cbxModels.CheckedItems(0) & ".xml")
        Catch ex As Exception
            AddLogText("Exporting model description file", LogLabel.LabelError)
        End Try
    End Sub

    ''' <summary>
    ''' Each export has its own error handling, so a failure in one does not stop the ones after it.
    ''' </summary>
    Private Sub ExportMetaData()
        Try
            ExportSettings()
            ExportDateValueTable()
            ExportModelHeaderFile()
        Catch ex As Exception
        End Try
    End Sub

#End Region

#Region " XML "

    Private Sub LogException(ByVal Excep As Exception)
        Try
            ' Writes only to the log file, not to the text box, so the GUI shows just the short
            ' AddLogText message while the file also gets the stack trace.
            LogFileAppend(vbCrLf & "ERROR: " & vbCrLf & _Indent & "StackTrace: " & Excep.StackTrace.ToString() & vbCrLf & vbCrLf & _Indent & "Message: " & Excep.Message & vbCrLf)
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Two-stage lookup among the document's direct children. It tries an exact name match first,
    ''' then a match ignoring case and surrounding spaces; the first match wins. Example: asking for
    ''' "Title" finds an element named "title". It does not search deeper. It returns Nothing when
    ''' there are no children, no match, or when Doc is Nothing.
    ''' </summary>
    Private Function GetXMLNodeByName(ByVal Doc As XML.XmlDocument, ByVal Name As String) As System.Xml.XmlNode
        Try
            Dim N As System.Xml.XmlNode = Nothing

            If Doc.HasChildNodes Then
                N = Doc.Item(Name)
                If N Is Nothing Then
                    Name = Name.ToLower().Trim()

                    Dim N2 As System.Xml.XmlNode

                    Dim I As Integer
                    For I = 0 To Doc.ChildNodes.Count - 1
                        N2 = Doc.ChildNodes(I)

                        If N2.Name.ToLower().Trim() = Name Then
                            N = N2
                            Exit For
                        End If
                    Next
                End If
            End If

            Return N

        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Same search over an element's direct children. A Nothing node is caught and gives Nothing,
    ''' so a chain of lookups passes Nothing along until some member access on it fails in the
    ''' caller.
    ''' </summary>
    Private Function GetXMLNodeByName(ByVal NodeToBeSearched As System.Xml.XmlNode, ByVal Name As String) As System.Xml.XmlNode
        Try
            Dim N As System.Xml.XmlNode = Nothing

            If NodeToBeSearched.HasChildNodes Then
                N = NodeToBeSearched.Item(Name)
                If N Is Nothing Then
                    Name = Name.ToLower().Trim()

                    Dim N2 As System.Xml.XmlNode

                    Dim I As Integer
                    For I = 0 To NodeToBeSearched.ChildNodes.Count - 1
                        N2 = NodeToBeSearched.ChildNodes(I)

                        If N2.Name.ToLower().Trim() = Name Then
                            N = N2
                            Exit For
                        End If
                    Next
                End If
            End If

            Return N

        Catch ex As Exception
            Return Nothing
        End Try
    End Function

#End Region

#Region " Algebra "

    ''' <summary>
    ''' Reads model/algorithm/expressions from the header. Each child's trimmed text becomes one
    ''' line of _ModelExp. Example: children "[A] = [x] * X" and "[ModelValue] = [A] + 1" give the
    ''' two lines joined by CRLF. If the expressions node is missing, ChildNodes throws and the
    ''' Catch logs an error.
    ''' </summary>
    Private Sub GetExpressions()
        Try
            lblMsg1.Text = "Setting expressions..."

            AddLogText("Setting expressions...", , , True)

            _ModelExp = ""
            _FilterExp = ""

            Dim MNode As System.Xml.XmlNode = GetXMLNodeByName(_XMLHeaderNode, "model")
            Dim AlgNode As System.Xml.XmlNode = GetXMLNodeByName(MNode, "algorithm")
            Dim ExpNode As System.Xml.XmlNode = GetXMLNodeByName(AlgNode, "expressions")

            Dim SubNode As System.Xml.XmlNode
            Dim S As String

            Dim I2 As Integer

            For I2 = 0 To ExpNode.ChildNodes.Count - 1
                SubNode = ExpNode.ChildNodes(I2)

                S = SubNode.InnerText.Trim()

                If I2 = 0 Then
                    _ModelExp = S
                Else
                    _ModelExp += vbCrLf & S
                End If
            Next

            _ModelExp = _ModelExp.Trim
            ' CRLFs become "; " so a multi-line script fits on one log line.
            AddLogText("Model expression(s): " & _ModelExp.Replace(vbCrLf, ";  "), LogLabel.LabelNone, , , , True)

            If chkEnableFilter.Checked And chkEnableFilter.Enabled Then
                ' An "=" operator becomes "==", because in map algebra a single "=" assigns. With
                ' ">" and "5" and no second condition, the result is
                ' "[FilteredValues] = Con([ModelValue] > 5, [ModelValue])". Cells that fail the
                ' condition become NoData.
                _FilterExp = "[FilteredValues] = Con([ModelValue] " & If(cboFilter1.Text = "=", "==", cboFilter1.Text) & " " & tbxFilter1.Text

                ' Index 0 of the second operator list means no second condition. Example with AND:
                ' "[FilteredValues] = Con([ModelValue] > 5 AND [ModelValue] < 10, [ModelValue])".
                ' The text box values are inserted as typed.
                If cboFilter2.SelectedIndex > 0 Then
                    If radAND.Checked Then
                        _FilterExp += " AND [ModelValue] " & If(cboFilter2.Text = "=", "==", cboFilter2.Text) & " " & tbxFilter2.Text
                    Else
                        _FilterExp += " OR [ModelValue] " & If(cboFilter2.Text = "=", "==", cboFilter2.Text) & " " & tbxFilter2.Text
                    End If
                End If

                _FilterExp += ", [ModelValue])"

                AddLogText("Filter expression: " & _FilterExp.Replace(vbCrLf, ";  "), LogLabel.LabelNone, , , , True)
            Else
                _FilterExp = ""
            End If

            ' From here on, an empty _FilterExp means no filter. CreateModelForDate relies on this
            ' both to append the filter line and to choose which raster to read back.
            _FilterExp = _FilterExp.Trim

            AddLogText("...successfully set expressions")

        Catch ex As Exception
            AddLogText("Setting expressions", LogLabel.LabelError, , , , True)
            _FilterExp = ""
        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds the model list from the folder's XML files. Files are visited from last to first,
    ''' so the list is in reverse of GetFiles order, and the first entry is then selected. Because
    ''' VerifyModel resets _ParameterInfoCollection on each call, the collection afterwards reflects
    ''' the last model file checked.
    ''' </summary>
    Private Sub GetModels()
        Try
            cbxModels.Items.Clear()

            If tbxModelDir.Text <> "" Then
                If Directory.Exists(tbxModelDir.Text) Then
                    Dim DI As New DirectoryInfo(tbxModelDir.Text)
                    Dim Files() As FileInfo = DI.GetFiles("*.xml")

                    If Files.Length > 0 Then
                        Dim I As Integer = 0
                        Dim IsModel As Boolean = False
                        Dim Verified As Boolean

                        For I = Files.Length - 1 To 0 Step -1
                            Dim N As System.Xml.XmlNode = Nothing
                            IsModel = False

                            Try
                                Dim Doc As New System.Xml.XmlDocument()
                                ' With no resolver, loading does not fetch external resources such
                                ' as DTDs referenced by the file.
                                Doc.XmlResolver = Nothing
                                Doc.Load(Files(I).FullName)

                                ' Checks the document's root element by name, ignoring case. Files
                                ' that fail to parse or have another root are skipped without a
                                ' message.
                                N = GetXMLNodeByName(Doc, "model_description_file")

                                If Not N Is Nothing Then IsModel = True
                            Catch ex As Exception
                            End Try

                            If IsModel Then
                                Verified = VerifyModel(N)

                                ' Replace removes every ".xml" in the name, not only the
                                ' extension, and it matches lower case only.
                                If Verified Then cbxModels.Items.Add(Files(I).Name.Replace(".xml", ""))
                            End If
                        Next
                    End If

                    If cbxModels.Items.Count > 0 Then cbxModels.SetSelected(0, True)
                End If
            End If
        Catch ex As Exception
        End Try
    End Sub

    Private Sub CreateModelForDate(ByVal D As Date, ByVal V As Double)
        Try
            AddLogText("Creating raster model for date, " & D & "...", , , True)

            ' Every capital "X" that stands alone outside square brackets is replaced with the
            ' time-step value, written with a decimal point whatever the culture. For example,
            ' V = 2.5 turns "[ModelValue] = [aX] * X" into "[ModelValue] = [aX] * 2.5".
            Dim Exp As String = System.Text.RegularExpressions.Regex.Replace(_ModelExp, "\[[^\]]*\]|\bX\b", Function(M) If(M.Value = "X", V.ToString(System.Globalization.CultureInfo.InvariantCulture), M.Value))

            _ModelValue = Nothing

            ' Each time step gets a new model object. _RAE refers to the same object through its
            ' environment interface, so the calls below configure the model that runs the script.
            _RM = New RasterModelClass()
            _RAE = _RM

            BindModelParameters()
            RAEPrep()

            ' The filter is appended as the last line, so it runs after the model lines and reads
            ' the [ModelValue] they produce.
            If _FilterExp <> "" Then
                Exp += vbCrLf & _FilterExp
            End If

            _RM.Script = Exp

            ' A failure here cleans up the model and returns, leaving _ModelValue as Nothing.
            Try
                AddLogText("Executing map algebra expression(s): " & Exp.Replace(vbCrLf, ";  "), , , , , True)
                _RM.Execute()
            Catch ex As Exception
                AddLogText("Could execute expression (" & Exp.Replace(vbCrLf, ";  ") & ")", LogLabel.LabelError, , , , True)
                LogException(ex)
                ModelCleanUp()
                Exit Sub
            End Try

            Dim RasterName As String = ""

            ' With a filter, the filtered raster is the result; otherwise [ModelValue] is.
            If _FilterExp <> "" Then
                RasterName = "FilteredValues"
            Else
                RasterName = "ModelValue"
            End If

            Try
                _ModelValue = _RM.BoundRaster(RasterName)
            Catch ex As Exception
                AddLogText("Could retrieve bound raster (" & RasterName & ")", LogLabel.LabelError, , , , True)
                LogException(ex)
                ModelCleanUp()
                Exit Sub
            End Try

            'Release Locks.

            Try
                ' Splitting on CR leaves an LF at the start of later lines, and Trim removes it.
                ' The text before the first "=" in each line, without brackets, is that line's
                ' output symbol. Example: "[ModelValue] = [aX] * 2.5" gives "ModelValue". Failures
                ' here are only logged, so cleanup still runs.
                Dim SS() As String = Exp.Split(vbCr)
                Dim I As Integer = 0

                If SS.Length > 0 Then
                    For I = 0 To SS.Length - 1
                        Dim SSS() As String = SS(I).Split("=")
                        Dim Symbol As String = SSS(0).Trim().Replace("[", "").Replace("]", "")

                        _RM.UnbindSymbol(Symbol)
                    Next
                End If
            Catch ex As Exception
                LogException(ex)
            End Try

            ' _ModelValue keeps the raster returned by BoundRaster after the model is released.
            ModelCleanUp()

            AddLogText("...successfully created raster model for date, " & D, , , , , True)

        Catch ex As Exception
            LogException(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Moves R into PrevR (unless told not to), clears R, creates a new model and binds _ModelValue
    ''' as [ModelValue] for scripts run through ModelExecute. With CopyCurrentRToPrevR = False,
    ''' PrevR is untouched but R is still cleared.
    ''' </summary>
    Private Sub ModelPrep(ByRef PrevR As IRaster, ByRef R As IRaster, Optional ByVal CopyCurrentRToPrevR As Boolean = True)
        Try
            If CopyCurrentRToPrevR Then
                PrevR = R
            End If

            R = Nothing

            'Model.

            _RM = New RasterModelClass()
            _RAE = _RM

            RAEPrep()

            _RM.BindRaster(_ModelValue, "ModelValue")
        Catch ex As Exception
            LogException(ex)
        End Try
    End Sub

    ''' <summary>
    ''' The unbind error is ignored, because the symbol may already be unbound (as after
    ''' CreateModelForDate) or _RM may be Nothing. Both model references are then dropped and the
    ''' temporary rasters are deleted.
    ''' </summary>
    Private Sub ModelCleanUp(Optional ByVal SupressMessages As Boolean = False)
        Try
            Try
                _RM.UnbindSymbol("ModelValue")
            Catch ex As Exception
            End Try

            _RM = Nothing
            _RAE = Nothing

            DeleteTempRasters(SupressMessages)

        Catch ex As Exception
            LogException(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Needs _RM set by ModelPrep. The Script assignment sits outside the Try, so a Nothing model
    ''' throws to the caller. On any failure, including a missing output symbol, OutPutRaster keeps
    ''' its previous value, which is Nothing after ModelPrep.
    ''' </summary>
    Private Sub ModelExecute(ByVal Expression As String, ByVal OutRasterName As String, ByRef OutPutRaster As IRaster)
        _RM.Script = Expression

        Try
            AddLogText("Executing map algebra expression(s): " & Expression.Replace(vbCrLf, ";  "), , , , , True)
            _RM.Execute()

            OutPutRaster = _RM.BoundRaster(OutRasterName)
        Catch ex As Exception
            AddLogText("Could not execute expression (" & Expression.Replace(vbCrLf, ";  ") & ")", LogLabel.LabelError, , , , True)
            LogException(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Each child of model/algorithm/parameters must give a workspace from location, a raster from
    ''' dataset_name, and a non-empty symbol that is unique ignoring case. Each entry is stored as
    ''' {workspace path, dataset name, trimmed symbol, raster}, keyed by the lower-cased symbol.
    ''' With no parameters node the model passes with an empty collection.
    ''' </summary>
    Private Function VerifyModel(ByVal HeaderN As System.Xml.XmlNode) As Boolean
        Try
            lblMsg1.Text = "Verify model..."
            AddLogText("Verify model...", , , True)

            Dim Verified As Boolean = True

            _ParameterInfoCollection = New Collection()

            Dim MNode As System.Xml.XmlNode = GetXMLNodeByName(HeaderN, "model")
            Dim AlgNode As System.Xml.XmlNode = GetXMLNodeByName(MNode, "algorithm")
            Dim ParamNode As System.Xml.XmlNode = GetXMLNodeByName(AlgNode, "parameters")

            Dim SubNode As System.Xml.XmlNode

            Dim ParamInfo() As Object

            Dim WSN As System.Xml.XmlNode
            Dim DSN As System.Xml.XmlNode
            Dim SymN As System.Xml.XmlNode

            Dim WS As String
            Dim DS As String
            Dim Sym As String

            Dim I2 As Integer

            Dim W As IWorkspace
            Dim R As IRaster

            If Not ParamNode Is Nothing Then
                If ParamNode.HasChildNodes Then
                    For I2 = 0 To ParamNode.ChildNodes.Count - 1
                        SubNode = ParamNode.ChildNodes(I2)

                        ' A parameter without location, dataset_name or symbol gives a Nothing
                        ' node whose InnerText throws; the outer Catch then returns False and
                        ' leaves the collection partly filled.
                        WSN = GetXMLNodeByName(SubNode, "location")
                        WS = RelativeToAbsolutePath(WSN.InnerText.Trim, True, True)
                        W = GetWorkSpace(WS)

                        AddLogText("Verify workspace,  " & WS, , , , True, True)

                        ' A missing workspace or raster ends the loop at once and sets the
                        ' collection to Nothing.
                        If W Is Nothing Then
                            AddLogText("Could not verify workspace,  " & WS, LogLabel.LabelError, , , True)
                            _ParameterInfoCollection = Nothing
                            Verified = False
                            Exit For
                        End If

                        DSN = GetXMLNodeByName(SubNode, "dataset_name")
                        DS = DSN.InnerText

                        AddLogText("Verify raster,  " & DS, , , , , True)

                        R = GetRaster(W, DS)

                        If R Is Nothing Then
                            AddLogText("Could not verify raster,  " & DS, LogLabel.LabelError, , , , True)
                            _ParameterInfoCollection = Nothing
                            Verified = False
                            Exit For
                        End If

                        SymN = GetXMLNodeByName(SubNode, "symbol")
                        Sym = SymN.InnerText.ToLower().Trim()

                        ParamInfo = New Object() {WS, DS, SymN.InnerText.Trim(), R}

                        AddLogText("Verify raster symbol,  " & SymN.InnerText.Trim(), , , , , True)

                        ' Keys are lower-cased, so "Temp" and "temp" collide. An empty symbol is
                        ' reported as not unique too. This branch does not leave the loop, and a
                        ' following parameter's Contains call on the Nothing collection throws
                        ' into the outer Catch, which returns False.
                        If Not _ParameterInfoCollection.Contains(Sym) And Sym.Length > 0 Then
                            _ParameterInfoCollection.Add(ParamInfo, Sym)
                        Else
                            AddLogText("Raster symbol is not unique,  " & SymN.InnerText.Trim(), LogLabel.LabelError, , , , True)
                            _ParameterInfoCollection = Nothing
                            Verified = False
                        End If
                    Next
                End If
            End If

            If Verified Then
                AddLogText("...verification was successful")
            Else
                AddLogText("Verifying model", LogLabel.LabelError)
            End If

            lblMsg1.Text = ""

            Return Verified

        Catch ex As Exception
            AddLogText("Verifying model", LogLabel.LabelError)
            LogException(ex)
            Return False
        End Try
    End Function

#End Region

End Class
