' Stand-in for ArcObjects' Spatial Analyst map algebra (ArcGIS can't be had here): a raster model
' that runs a script of "[Out] = expression" lines cell by cell over the bound rasters, on the grid
' of the extent raster, and writes each result as a dataset in the output workspace.

Imports ESRI.ArcGIS.DataSourcesRaster
Imports ESRI.ArcGIS.Geodatabase

Namespace ESRI.ArcGIS.GeoAnalyst
    Public Enum esriRasterEnvSettingEnum
        esriRasterEnvValue
    End Enum

    Public Interface IRasterModel
        Property Script As String
        Sub BindRaster(ByVal Raster As IRaster, ByVal Symbol As String)
        Sub UnbindSymbol(ByVal Symbol As String)
        Function BoundRaster(ByVal Symbol As String) As IRaster
        Sub Execute()
    End Interface

    Public Interface IRasterAnalysisEnvironment
        Property OutWorkspace As IWorkspace
        Property Mask As IGeoDataset
        Sub SetExtent(ByVal EnvType As esriRasterEnvSettingEnum, Optional ByVal Extent As Object = Nothing, Optional ByVal SnapRaster As Object = Nothing)
        Sub SetCellSize(ByVal EnvType As esriRasterEnvSettingEnum, Optional ByVal CellSize As Object = Nothing)
    End Interface

    Public Class RasterModelClass
        Implements IRasterModel, IRasterAnalysisEnvironment

        Private ReadOnly _Bound As New Dictionary(Of String, IRaster)(StringComparer.OrdinalIgnoreCase)
        Private _Extent As Raster

        Public Property Script As String Implements IRasterModel.Script
        Public Property OutWorkspace As IWorkspace Implements IRasterAnalysisEnvironment.OutWorkspace
        Public Property Mask As IGeoDataset Implements IRasterAnalysisEnvironment.Mask

        ''' <summary>
        ''' EnvType and SnapRaster are ignored, and Extent must be a Raster of this stub, whose grid
        ''' then fixes the shape of every result; ArcObjects also accepts an envelope here and
        ''' aligns the output to the snap raster.
        ''' </summary>
        Public Sub SetExtent(ByVal EnvType As esriRasterEnvSettingEnum, Optional ByVal Extent As Object = Nothing, Optional ByVal SnapRaster As Object = Nothing) Implements IRasterAnalysisEnvironment.SetExtent
            _Extent = CType(Extent, Raster)
        End Sub

        ''' <summary>
        ''' Results always take the cells of the extent raster.
        ''' </summary>
        Public Sub SetCellSize(ByVal EnvType As esriRasterEnvSettingEnum, Optional ByVal CellSize As Object = Nothing) Implements IRasterAnalysisEnvironment.SetCellSize
        End Sub

        Public Sub BindRaster(ByVal Raster As IRaster, ByVal Symbol As String) Implements IRasterModel.BindRaster
            If Raster Is Nothing Then Throw New ArgumentNullException("Raster")
            _Bound(Symbol) = Raster
        End Sub

        Public Sub UnbindSymbol(ByVal Symbol As String) Implements IRasterModel.UnbindSymbol
            _Bound.Remove(Symbol)
        End Sub

        Public Function BoundRaster(ByVal Symbol As String) As IRaster Implements IRasterModel.BoundRaster
            Dim R As IRaster = Nothing
            If Not _Bound.TryGetValue(Symbol, R) Then Throw New KeyNotFoundException("Unbound symbol: " & Symbol)
            Return R
        End Function

        Public Sub Execute() Implements IRasterModel.Execute
            ' Here Execute throws until SetExtent has been called, whereas Spatial Analyst falls
            ' back to a default extent taken from the inputs.
            If _Extent Is Nothing Then Throw New InvalidOperationException("No analysis extent is set.")
            For Each Line As String In Script.Split(New Char() {ControlChars.Cr, ControlChars.Lf})
                If Line.Trim() = "" Then Continue For
                Dim Parsed As New MapAlgebraLine(Line, _Extent.Values.Length, Function(Symbol) Cells(CType(BoundRaster(Symbol), Raster)))
                Dim Values As Double() = Parsed.Result
                If Mask IsNot Nothing Then
                    Dim MaskCells As Double() = Cells(CType(Mask, Raster))
                    For I As Integer = 0 To Values.Length - 1
                        If Double.IsNaN(MaskCells(I)) Then Values(I) = Double.NaN
                    Next
                End If
                Dim Result As New Raster(_Extent, Values)
                If OutWorkspace IsNot Nothing Then Result.Dataset = CType(Result.SaveAs(UniqueName(Parsed.Target), OutWorkspace, ""), RasterDataset)
                _Bound(Parsed.Target) = Result
            Next
        End Sub

        Private Function Cells(ByVal R As Raster) As Double()
            ' Here every bound raster and the mask must have exactly the extent's column and row
            ' counts, whereas Spatial Analyst resamples or clips inputs to the analysis window.
            If R.NCols <> _Extent.NCols OrElse R.NRows <> _Extent.NRows Then Throw New InvalidOperationException("A raster does not match the extent's grid.")
            Return CType(R.Values.Clone(), Double())
        End Function

        Private Function UniqueName(ByVal Symbol As String) As String
            Dim N As Integer = 1
            Do While File.Exists(OutWorkspace.PathName & Symbol.ToLower() & "_" & N)
                N += 1
            Loop
            Return Symbol.ToLower() & "_" & N
        End Function
    End Class

    ''' <summary>
    ''' Parses one "[Out] = expression" line and evaluates the expression over whole grids. From the
    ''' loosest: OR, AND, NOT, comparisons (== &gt; &gt;= &lt; &lt;= &lt;&gt;), + -, * /, unary minus.
    ''' True is 1 and false 0. NoData (NaN) in an operand gives NoData, except in IsNull and in the
    ''' branch that Con doesn't take.
    ''' </summary>
    Friend Class MapAlgebraLine
        Private Shared ReadOnly TokenPattern As New Regex("\s*(\[[^\]]*\]|(?:\d+\.?\d*|\.\d+)(?:[eE][+-]?\d+)?|[A-Za-z_]\w*|==|>=|<=|<>|[-+*/(),<>=])")

        Private ReadOnly _Tokens As New List(Of String)
        Private ReadOnly _Count As Integer
        Private ReadOnly _Cells As Func(Of String, Double())
        Private _Pos As Integer

        Public ReadOnly Target As String
        Public ReadOnly Result As Double()

        Public Sub New(ByVal Line As String, ByVal Count As Integer, ByVal Cells As Func(Of String, Double()))
            Dim At As Integer = 0
            For Each M As Match In TokenPattern.Matches(Line)
                If M.Index <> At Then Exit For
                _Tokens.Add(M.Groups(1).Value)
                At += M.Length
            Next
            If Line.Substring(At).Trim() <> "" Then Throw New FormatException("Cannot read '" & Line.Substring(At).Trim() & "' in: " & Line)
            _Count = Count
            _Cells = Cells
            Dim First As String = Take()
            If Not First.StartsWith("[") OrElse Take() <> "=" Then Throw New FormatException("Expected [Symbol] = expression: " & Line)
            Target = First.Trim("["c, "]"c).Trim()
            Result = ParseOr()
            If _Pos < _Tokens.Count Then Throw New FormatException("Unexpected '" & _Tokens(_Pos) & "' in: " & Line)
        End Sub

        Private Function Peek() As String
            Return If(_Pos < _Tokens.Count, _Tokens(_Pos), "")
        End Function

        Private Function Take() As String
            If _Pos >= _Tokens.Count Then Throw New FormatException("Unexpected end of expression.")
            _Pos += 1
            Return _Tokens(_Pos - 1)
        End Function

        Private Sub Expect(ByVal Token As String)
            If Take() <> Token Then Throw New FormatException("Expected '" & Token & "'.")
        End Sub

        Private Function IsWord(ByVal Word As String) As Boolean
            Return String.Equals(Peek(), Word, StringComparison.OrdinalIgnoreCase)
        End Function

        Private Function ParseOr() As Double()
            Dim L As Double() = ParseAnd()
            While IsWord("OR")
                Take()
                L = Combine(L, ParseAnd(), Function(A, B) Bool(A <> 0 OrElse B <> 0))
            End While
            Return L
        End Function

        Private Function ParseAnd() As Double()
            Dim L As Double() = ParseNot()
            While IsWord("AND")
                Take()
                L = Combine(L, ParseNot(), Function(A, B) Bool(A <> 0 AndAlso B <> 0))
            End While
            Return L
        End Function

        Private Function ParseNot() As Double()
            If Not IsWord("NOT") Then Return ParseCompare()
            Take()
            Return Combine(ParseNot(), Nothing, Function(A, B) Bool(A = 0))
        End Function

        Private Function ParseCompare() As Double()
            Dim L As Double() = ParseAdd()
            Do
                Select Case Peek()
                    Case "==" : Take() : L = Combine(L, ParseAdd(), Function(A, B) Bool(A = B))
                    Case "<>" : Take() : L = Combine(L, ParseAdd(), Function(A, B) Bool(A <> B))
                    Case ">" : Take() : L = Combine(L, ParseAdd(), Function(A, B) Bool(A > B))
                    Case ">=" : Take() : L = Combine(L, ParseAdd(), Function(A, B) Bool(A >= B))
                    Case "<" : Take() : L = Combine(L, ParseAdd(), Function(A, B) Bool(A < B))
                    Case "<=" : Take() : L = Combine(L, ParseAdd(), Function(A, B) Bool(A <= B))
                    Case Else : Return L
                End Select
            Loop
        End Function

        Private Function ParseAdd() As Double()
            Dim L As Double() = ParseMultiply()
            Do
                Select Case Peek()
                    Case "+" : Take() : L = Combine(L, ParseMultiply(), Function(A, B) A + B)
                    Case "-" : Take() : L = Combine(L, ParseMultiply(), Function(A, B) A - B)
                    Case Else : Return L
                End Select
            Loop
        End Function

        Private Function ParseMultiply() As Double()
            Dim L As Double() = ParseUnary()
            Do
                Select Case Peek()
                    Case "*" : Take() : L = Combine(L, ParseUnary(), Function(A, B) A * B)
                    ' All arithmetic here is in Double, so 7 / 2 gives 3.5 even when both operands
                    ' hold integers, whereas Spatial Analyst gives an integer result when both
                    ' inputs are integer rasters.
                    Case "/" : Take() : L = Combine(L, ParseUnary(), Function(A, B) A / B)
                    Case Else : Return L
                End Select
            Loop
        End Function

        Private Function ParseUnary() As Double()
            If Peek() <> "-" Then Return ParsePrimary()
            Take()
            Return Combine(ParseUnary(), Nothing, Function(A, B) -A)
        End Function

        Private Function ParsePrimary() As Double()
            Dim T As String = Take()
            If T = "(" Then
                Dim Inner As Double() = ParseOr()
                Expect(")")
                Return Inner
            ElseIf T.StartsWith("[") Then
                Return _Cells(T.Trim("["c, "]"c).Trim())
            ElseIf Char.IsDigit(T(0)) OrElse T(0) = "."c Then
                Return Enumerable.Repeat(Double.Parse(T, CultureInfo.InvariantCulture), _Count).ToArray()
            ElseIf Not Char.IsLetter(T(0)) AndAlso T(0) <> "_"c Then
                Throw New FormatException("Unexpected '" & T & "'.")
            End If
            Expect("(")
            Dim Args As New List(Of Double())
            Args.Add(ParseOr())
            While Peek() = ","
                Take()
                Args.Add(ParseOr())
            End While
            Expect(")")
            Select Case T.ToLower() & "/" & Args.Count
                Case "con/2", "con/3" : Return Con(Args(0), Args(1), If(Args.Count = 3, Args(2), Nothing))
                Case "isnull/1" : Return IsNull(Args(0))
                Case "min/2" : Return Combine(Args(0), Args(1), AddressOf Math.Min)
                Case "max/2" : Return Combine(Args(0), Args(1), AddressOf Math.Max)
                Case "pow/2" : Return Combine(Args(0), Args(1), AddressOf Math.Pow)
                ' Only Con, IsNull, Min, Max and Pow, with these argument counts, are known here;
                ' any other name throws, whereas ArcGIS map algebra offers many more functions.
                Case Else : Throw New FormatException("Unknown function: " & T & " with " & Args.Count & " arguments.")
            End Select
        End Function

        Private Shared Function Bool(ByVal Value As Boolean) As Double
            Return If(Value, 1.0, 0.0)
        End Function

        ''' <summary>
        ''' Applies F cell by cell. B may be Nothing for a one-operand F. A result that is not a
        ''' finite number, as from a division by zero, is NoData.
        ''' </summary>
        Private Function Combine(ByVal A As Double(), ByVal B As Double(), ByVal F As Func(Of Double, Double, Double)) As Double()
            Dim R(_Count - 1) As Double
            For I As Integer = 0 To _Count - 1
                Dim BI As Double = If(B Is Nothing, 0.0, B(I))
                If Double.IsNaN(A(I)) OrElse Double.IsNaN(BI) Then
                    R(I) = Double.NaN
                Else
                    R(I) = F(A(I), BI)
                    If Double.IsInfinity(R(I)) Then R(I) = Double.NaN
                End If
            Next
            Return R
        End Function

        Private Function Con(ByVal Condition As Double(), ByVal WhenTrue As Double(), ByVal WhenFalse As Double()) As Double()
            Dim R(_Count - 1) As Double
            For I As Integer = 0 To _Count - 1
                If Double.IsNaN(Condition(I)) Then
                    R(I) = Double.NaN
                ElseIf Condition(I) <> 0 Then
                    R(I) = WhenTrue(I)
                Else
                    R(I) = If(WhenFalse Is Nothing, Double.NaN, WhenFalse(I))
                End If
            Next
            Return R
        End Function

        Private Function IsNull(ByVal A As Double()) As Double()
            Dim R(_Count - 1) As Double
            For I As Integer = 0 To _Count - 1
                R(I) = Bool(Double.IsNaN(A(I)))
            Next
            Return R
        End Function
    End Class
End Namespace
