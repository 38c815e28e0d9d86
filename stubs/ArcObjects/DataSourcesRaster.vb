' Stand-in for ArcObjects (ArcGIS can't be had here): raster workspaces, datasets and rasters. A
' workspace is a folder, a raster dataset is an ESRI ASCII grid text file in it, named as given,
' and a raster is that grid read into memory.

Imports ESRI.ArcGIS.Geodatabase

Namespace ESRI.ArcGIS.DataSourcesRaster
    Public Interface IRasterWorkspace2
        Function OpenRasterDataset(ByVal Name As String) As IRasterDataset
    End Interface

    Public Interface IRasterDataset3
        Inherits IRasterDataset
    End Interface

    Public Interface IRaster2
        Function ToPixelColumn(ByVal MapX As Double) As Integer
        Function ToPixelRow(ByVal MapY As Double) As Integer
        Function GetPixelValue(ByVal Band As Integer, ByVal Column As Integer, ByVal Row As Integer) As Object
    End Interface

    Public Class RasterWorkspaceFactory
        Implements IWorkspaceFactory2

        Public Function OpenFromFile(ByVal FileName As String, ByVal hWnd As Integer) As IWorkspace Implements IWorkspaceFactory2.OpenFromFile
            Return New RasterWorkspace(FileName)
        End Function
    End Class

    ''' <summary>
    ''' A folder of raster datasets. Opening a folder that doesn't exist throws.
    ''' </summary>
    Public MustInherit Class FolderWorkspace
        Implements IWorkspace

        Private ReadOnly _PathName As String

        Protected Sub New(ByVal Folder As String)
            If Not Directory.Exists(Folder) Then Throw New DirectoryNotFoundException(Folder)
            _PathName = If(Folder.EndsWith("/") OrElse Folder.EndsWith("\"), Folder, Folder & "/")
        End Sub

        Public ReadOnly Property PathName As String Implements IWorkspace.PathName
            Get
                Return _PathName
            End Get
        End Property

        ''' <summary>
        ''' The DatasetType argument is ignored in this stub, and only files whose first line starts
        ''' with ncols are listed, unlike ArcObjects, which returns the workspace's datasets of the
        ''' requested type.
        ''' </summary>
        Public Function Datasets(ByVal DatasetType As esriDatasetType) As IEnumDataset Implements IWorkspace.Datasets
            Dim Found As New List(Of IDataset)
            For Each F As String In Directory.GetFiles(_PathName)
                If Raster.IsGrid(F) Then Found.Add(New RasterDataset(Me, Path.GetFileName(F)))
            Next
            Return New DatasetEnum(Found)
        End Function

        Protected Function Open(ByVal Name As String) As IRasterDataset
            If Not File.Exists(_PathName & Name) Then Throw New FileNotFoundException(Name)
            Return New RasterDataset(Me, Name)
        End Function
    End Class

    Public Class RasterWorkspace
        Inherits FolderWorkspace
        Implements IRasterWorkspace2

        Public Sub New(ByVal Folder As String)
            MyBase.New(Folder)
        End Sub

        Public Function OpenRasterDataset(ByVal Name As String) As IRasterDataset Implements IRasterWorkspace2.OpenRasterDataset
            Return Open(Name)
        End Function
    End Class

    Friend Class DatasetEnum
        Implements IEnumDataset

        Private ReadOnly _Items As Queue(Of IDataset)

        Public Sub New(ByVal Items As IEnumerable(Of IDataset))
            _Items = New Queue(Of IDataset)(Items)
        End Sub

        Public Function [Next]() As IDataset Implements IEnumDataset.Next
            Return If(_Items.Count > 0, _Items.Dequeue(), Nothing)
        End Function
    End Class

    ''' <summary>
    ''' A grid file in a workspace. It is also the band of the rasters made from it.
    ''' </summary>
    Public Class RasterDataset
        Implements IRasterDataset3, IDataset, IRasterBand

        Private ReadOnly _Workspace As IWorkspace
        Private ReadOnly _Name As String

        Public Sub New(ByVal Workspace As IWorkspace, ByVal Name As String)
            _Workspace = Workspace
            _Name = Name
        End Sub

        Public ReadOnly Property FileName As String
            Get
                Return _Workspace.PathName & _Name
            End Get
        End Property

        Public ReadOnly Property Name As String Implements IDataset.Name
            Get
                Return _Name
            End Get
        End Property

        Public ReadOnly Property Workspace As IWorkspace Implements IDataset.Workspace
            Get
                Return _Workspace
            End Get
        End Property

        Public Function CanDelete() As Boolean Implements IDataset.CanDelete
            Return True
        End Function

        Public Sub Delete() Implements IDataset.Delete
            File.Delete(FileName)
        End Sub

        Public Function CreateDefaultRaster() As IRaster Implements IRasterDataset.CreateDefaultRaster
            Return Raster.Read(Me)
        End Function
    End Class

    ''' <summary>
    ''' A one-band grid. NoData cells hold Double.NaN.
    ''' </summary>
    Public Class Raster
        Implements IRaster, IRaster2, IGeoDataset, IRasterBandCollection, ISaveAs

        Public ReadOnly NCols As Integer
        Public ReadOnly NRows As Integer
        Public ReadOnly XLLCorner As Double
        Public ReadOnly YLLCorner As Double
        Public ReadOnly CellSize As Double
        Public ReadOnly NoDataValue As Double
        Public ReadOnly Values As Double()
        Public Dataset As RasterDataset

        ''' <summary>
        ''' A grid with the geometry of Template and the given cell values.
        ''' </summary>
        Public Sub New(ByVal Template As Raster, ByVal Values As Double())
            Me.New(Template.NCols, Template.NRows, Template.XLLCorner, Template.YLLCorner, Template.CellSize, Template.NoDataValue, Values)
        End Sub

        Private Sub New(ByVal NCols As Integer, ByVal NRows As Integer, ByVal XLLCorner As Double, ByVal YLLCorner As Double, ByVal CellSize As Double, ByVal NoDataValue As Double, ByVal Values As Double())
            Me.NCols = NCols
            Me.NRows = NRows
            Me.XLLCorner = XLLCorner
            Me.YLLCorner = YLLCorner
            Me.CellSize = CellSize
            Me.NoDataValue = NoDataValue
            Me.Values = Values
        End Sub

        Friend Shared Function IsGrid(ByVal FileName As String) As Boolean
            Using R As New StreamReader(FileName)
                Dim First As String = R.ReadLine()
                Return First IsNot Nothing AndAlso First.TrimStart().StartsWith("ncols", StringComparison.OrdinalIgnoreCase)
            End Using
        End Function

        ''' <summary>
        ''' Reads the six header lines (ncols, nrows, xllcorner, yllcorner, cellsize, NODATA_value),
        ''' then the cells row by row from the top.
        ''' </summary>
        Friend Shared Function Read(ByVal Dataset As RasterDataset) As Raster
            Dim Tokens As String() = File.ReadAllText(Dataset.FileName).Split(New Char() {" "c, ControlChars.Tab, ControlChars.Cr, ControlChars.Lf}, StringSplitOptions.RemoveEmptyEntries)
            Dim Header As New Dictionary(Of String, Double)(StringComparer.OrdinalIgnoreCase)
            For I As Integer = 0 To 10 Step 2
                Header(Tokens(I)) = Double.Parse(Tokens(I + 1), CultureInfo.InvariantCulture)
            Next
            Dim Cells(CInt(Header("ncols") * Header("nrows")) - 1) As Double
            For I As Integer = 0 To Cells.Length - 1
                Cells(I) = Double.Parse(Tokens(12 + I), CultureInfo.InvariantCulture)
                If Cells(I) = Header("NODATA_value") Then Cells(I) = Double.NaN
            Next
            Dim R As New Raster(CInt(Header("ncols")), CInt(Header("nrows")), Header("xllcorner"), Header("yllcorner"), Header("cellsize"), Header("NODATA_value"), Cells)
            R.Dataset = Dataset
            Return R
        End Function

        ''' <summary>
        ''' Writes the grid as ASCII grid text under Name in the workspace folder, whatever the
        ''' format, and returns that dataset.
        ''' </summary>
        Public Function SaveAs(ByVal Name As String, ByVal Workspace As IWorkspace, ByVal Format As String) As IDataset Implements ISaveAs.SaveAs
            ' The Format argument is ignored in this stub, and the grid is always written as ASCII
            ' grid text, unlike ArcObjects, which writes the dataset in the format named by
            ' Format.
            Dim Saved As New RasterDataset(Workspace, Name)
            Using W As New StreamWriter(Saved.FileName)
                W.WriteLine("ncols " & NCols)
                W.WriteLine("nrows " & NRows)
                W.WriteLine("xllcorner " & XLLCorner.ToString("R", CultureInfo.InvariantCulture))
                W.WriteLine("yllcorner " & YLLCorner.ToString("R", CultureInfo.InvariantCulture))
                W.WriteLine("cellsize " & CellSize.ToString("R", CultureInfo.InvariantCulture))
                W.WriteLine("NODATA_value " & NoDataValue.ToString("R", CultureInfo.InvariantCulture))
                For Row As Integer = 0 To NRows - 1
                    Dim Line(NCols - 1) As String
                    For Col As Integer = 0 To NCols - 1
                        Dim V As Double = Values(Row * NCols + Col)
                        Line(Col) = If(Double.IsNaN(V), NoDataValue, V).ToString("R", CultureInfo.InvariantCulture)
                    Next
                    W.WriteLine(String.Join(" ", Line))
                Next
            End Using
            Return Saved
        End Function

        Public Function ToPixelColumn(ByVal MapX As Double) As Integer Implements IRaster2.ToPixelColumn
            Return CInt(Math.Floor((MapX - XLLCorner) / CellSize))
        End Function

        Public Function ToPixelRow(ByVal MapY As Double) As Integer Implements IRaster2.ToPixelRow
            Return CInt(Math.Floor((YLLCorner + NRows * CellSize - MapY) / CellSize))
        End Function

        ''' <summary>
        ''' Nothing where the cell is NoData; a cell outside the grid throws.
        ''' </summary>
        Public Function GetPixelValue(ByVal Band As Integer, ByVal Column As Integer, ByVal Row As Integer) As Object Implements IRaster2.GetPixelValue
            If Band <> 0 OrElse Column < 0 OrElse Column >= NCols OrElse Row < 0 OrElse Row >= NRows Then Throw New ArgumentOutOfRangeException("Column")
            Dim V As Double = Values(Row * NCols + Column)
            Return If(Double.IsNaN(V), Nothing, CObj(V))
        End Function

        Public ReadOnly Property SpatialReference As Geometry.ISpatialReference Implements IGeoDataset.SpatialReference
            Get
                ' This stub always returns Nothing, unlike ArcObjects, which returns the raster's
                ' spatial reference. Code that copies it onto a point therefore gets Nothing here.
                Return Nothing
            End Get
        End Property

        Public Function Item(ByVal Index As Integer) As IRasterBand Implements IRasterBandCollection.Item
            If Index <> 0 Then Throw New ArgumentOutOfRangeException("Index")
            Return Dataset
        End Function
    End Class
End Namespace
