' When test-data writing is enabled, these helpers record a test location, prepare a table with
' one column per raster, and sample rasters at that location. TestPoint must run first, because it
' stores the pixel column and row that TestRasterValueFromPoint reads.
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.DataSourcesRaster
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.DataSourcesGDB
Partial Public Class frmBraviTor
    Inherits System.Windows.Forms.Form


    Private Sub TestPoint()
        Try
            If Not _TestWriteTestData Then Exit Sub
            _TestPoint = New ESRI.ArcGIS.Geometry.Point
            _TestPoint.X = _TestX
            _TestPoint.Y = _TestY
            ' Element 3 of the second parameter entry supplies the raster whose grid and spatial
            ' reference define the test point.
            Dim ParamInfo() As Object = _ParameterInfoCollection(1)
            Dim R As IRaster
            R = ParamInfo(3)
            Dim IR2 As IRaster2 = R
            ' Map coordinates become cell indices on this raster's grid, and those indices are
            ' later applied unchanged to other rasters.
            _TestR2X = IR2.ToPixelColumn(_TestX)
            _TestR2Y = IR2.ToPixelRow(_TestY)
            Dim pGDS As IGeoDataset = R
            Dim SR As ISpatialReference = pGDS.SpatialReference
            _TestPoint.SpatialReference = SR
        Catch ex As Exception

        End Try

    End Sub
    Private Sub TestDT(ByVal Rs() As IRaster, ByVal RNames() As String)
        Try
            If Not _TestWriteTestData Then Exit Sub
            _TestDT = New DataTable
            _TestDT.Columns.Add("Day")
            _TestDT.Columns.Add("Value")
            Dim I As Integer = 0
            ' Each raster name gets its own column after Day and Value.
            For I = 0 To RNames.Length - 1
                _TestDT.Columns.Add(RNames(I))
            Next
        Catch ex As Exception

        End Try

    End Sub
    Private Function TestRasterValueFromPoint(ByVal R As IRaster)
        Try
            If Not _TestWriteTestData Then Return Nothing
            Dim IR2 As IRaster2 = R

            ' Band 0 is sampled at the cached indices, and any failure returns Nothing.
            Return IR2.GetPixelValue(0, _TestR2X, _TestR2Y)
        Catch ex As Exception
            Return Nothing
        End Try

    End Function

End Class
