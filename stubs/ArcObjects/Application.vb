' Stand-in for ArcObjects (ArcGIS can't be had here): the application, its document and map, the
' command base class and the geometry that frmBraviTor and its command use. Only the members the
' project calls; each holds what it is given.

Namespace ESRI.ArcGIS.Framework
    Public Interface IApplication
        ReadOnly Property Document As Object
    End Interface
End Namespace

Namespace ESRI.ArcGIS.ArcMapUI
    Public Interface IMxDocument
        ReadOnly Property FocusMap As ESRI.ArcGIS.Carto.IMap
    End Interface

    Public Class MxDocument
        Implements IMxDocument

        Public ReadOnly Property FocusMap As ESRI.ArcGIS.Carto.IMap = New ESRI.ArcGIS.Carto.Map() Implements IMxDocument.FocusMap
    End Class
End Namespace

Namespace ESRI.ArcGIS.Carto
    Public Interface IMap
        Sub AddLayer(ByVal Layer As Object)
    End Interface

    Public Class Map
        Implements IMap

        Public ReadOnly Layers As New List(Of Object)

        Public Sub AddLayer(ByVal Layer As Object) Implements IMap.AddLayer
            Layers.Add(Layer)
        End Sub
    End Class

    Public Interface IRasterLayer
        Property Name As String
        Sub CreateFromRaster(ByVal Raster As ESRI.ArcGIS.Geodatabase.IRaster)
    End Interface

    Public Class RasterLayer
        Implements IRasterLayer

        Public Property Name As String Implements IRasterLayer.Name
        Public Raster As ESRI.ArcGIS.Geodatabase.IRaster

        Public Sub CreateFromRaster(ByVal Raster As ESRI.ArcGIS.Geodatabase.IRaster) Implements IRasterLayer.CreateFromRaster
            Me.Raster = Raster
        End Sub
    End Class
End Namespace

Namespace ESRI.ArcGIS.Geometry
    Public Interface ISpatialReference
    End Interface

    Public Interface IPoint
        Property X As Double
        Property Y As Double
        Property SpatialReference As ISpatialReference
    End Interface

    Public Class Point
        Implements IPoint

        Public Property X As Double Implements IPoint.X
        Public Property Y As Double Implements IPoint.Y
        Public Property SpatialReference As ISpatialReference Implements IPoint.SpatialReference
    End Class
End Namespace

Namespace ESRI.ArcGIS.ADF.BaseClasses
    ''' <summary>
    ''' The host creates the command, calls OnCreate with itself as the hook, then OnClick each time
    ''' the command is clicked.
    ''' </summary>
    Public MustInherit Class BaseCommand
        Public MustOverride Sub OnCreate(ByVal hook As Object)
        Public MustOverride Sub OnClick()
    End Class
End Namespace
