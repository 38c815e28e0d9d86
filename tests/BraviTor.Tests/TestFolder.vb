''' <summary>
''' Test data in a new temporary folder: model description files in Models, their grids in
''' Models/Grids, the gauge database in Models/Gauge (given to the models as "./Gauge"), and Out for
''' the tool's output.
''' </summary>
Friend Class TestFolder
    Implements IDisposable

    Public ReadOnly Root As String = Path.Combine(Path.GetTempPath(), "BraviTor Tests", Guid.NewGuid().ToString("N"))

    Public ReadOnly Property ModelDir As String
        Get
            Return Path.Combine(Root, "Models")
        End Get
    End Property

    Public ReadOnly Property OutDir As String
        Get
            Return Path.Combine(Root, "Out")
        End Get
    End Property

    Public Sub New()
        Directory.CreateDirectory(Path.Combine(ModelDir, "Grids"))
        Directory.CreateDirectory(Path.Combine(ModelDir, "Gauge"))
        Directory.CreateDirectory(OutDir)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Directory.Delete(Root, True)
    End Sub

    ''' <summary>
    ''' A model whose parameters are grids of Models/Grids, each named as its symbol.
    ''' </summary>
    Public Sub WriteModel(ByVal Name As String, ByVal Expression As String, ByVal Continuous As Boolean, ByVal ParamArray Symbols() As String)
        Dim Model = <model_description_file>
                        <title><%= Name %></title>
                        <model>
                            <algorithm>
                                <continuous><%= Continuous.ToString().ToLower() %></continuous>
                                <expressions>
                                    <expression><%= Expression %></expression>
                                </expressions>
                                <parameters>
                                    <%= From S In Symbols Select <parameter>
                                                                     <location>./Grids</location>
                                                                     <dataset_name><%= S %></dataset_name>
                                                                     <symbol><%= S %></symbol>
                                                                 </parameter> %>
                                </parameters>
                            </algorithm>
                        </model>
                        <databases>
                            <database>
                                <location>./Gauge</location>
                                <file_name>Gauge.xml</file_name>
                            </database>
                        </databases>
                    </model_description_file>
        Model.Save(Path.Combine(ModelDir, Name & ".xml"))
    End Sub

    ''' <summary>
    ''' An ASCII grid of cells 1 unit wide with its lower left corner at 0, 0. NaN is NoData.
    ''' </summary>
    Public Sub WriteGrid(ByVal Name As String, ByVal NCols As Integer, ByVal ParamArray Cells() As Double)
        Dim Lines As New List(Of String) From {"ncols " & NCols, "nrows " & Cells.Length \ NCols, "xllcorner 0", "yllcorner 0", "cellsize 1", "NODATA_value -9999"}
        For Row As Integer = 0 To Cells.Length \ NCols - 1
            Lines.Add(String.Join(" ", Cells.Skip(Row * NCols).Take(NCols).Select(Function(C) If(Double.IsNaN(C), -9999, C).ToString(CultureInfo.InvariantCulture))))
        Next
        File.WriteAllLines(Path.Combine(ModelDir, "Grids", Name), Lines)
    End Sub

    ''' <summary>
    ''' The gauge database, Gauge.xml with Gauge.xsd beside it. Each reading is "time=value".
    ''' </summary>
    Public Sub WriteDatabase(ByVal ParamArray Readings() As String)
        Dim Data = <dataroot>
                       <%= From R In Readings Select <Gauge>
                                                         <Date><%= R.Split("="c)(0) %></Date>
                                                         <Value><%= R.Split("="c)(1) %></Value>
                                                     </Gauge> %>
                   </dataroot>
        Data.Save(Path.Combine(ModelDir, "Gauge", "Gauge.xml"))
        File.WriteAllText(Path.Combine(ModelDir, "Gauge", "Gauge.xsd"), "<xs:schema xmlns:xs=""http://www.w3.org/2001/XMLSchema""/>")
    End Sub

    ''' <summary>
    ''' The cells of a grid the tool wrote, with NaN for NoData.
    ''' </summary>
    Public Shared Function ReadGrid(ByVal FileName As String) As Double()
        Dim Tokens As String() = File.ReadAllText(FileName).Split(New Char() {" "c, ControlChars.Cr, ControlChars.Lf}, StringSplitOptions.RemoveEmptyEntries)
        Dim NoData As Double = Double.Parse(Tokens(11), CultureInfo.InvariantCulture)
        Return Tokens.Skip(12).Select(Function(T) Double.Parse(T, CultureInfo.InvariantCulture)).Select(Function(V) If(V = NoData, Double.NaN, V)).ToArray()
    End Function
End Class
