' Stand-in for ArcObjects (ArcGIS can't be had here): the geodatabase interfaces of workspaces,
' datasets and rasters, with only the members frmBraviTor calls.

Namespace ESRI.ArcGIS.Geodatabase
    Public Enum esriDatasetType
        esriDTRasterDataset
    End Enum

    Public Interface IWorkspace
        ReadOnly Property PathName As String
        Function Datasets(ByVal DatasetType As esriDatasetType) As IEnumDataset
    End Interface

    Public Interface IWorkspaceFactory2
        Function OpenFromFile(ByVal FileName As String, ByVal hWnd As Integer) As IWorkspace
    End Interface

    Public Interface IEnumDataset
        Function [Next]() As IDataset
    End Interface

    Public Interface IDataset
        ReadOnly Property Name As String
        ReadOnly Property Workspace As IWorkspace
        Function CanDelete() As Boolean
        Sub Delete()
    End Interface

    Public Interface IRasterWorkspaceEx
        Function OpenRasterDataset(ByVal Name As String) As IRasterDataset
    End Interface

    Public Interface IRasterDataset
        Function CreateDefaultRaster() As IRaster
    End Interface

    ''' <summary>
    ''' This stub declares no members, unlike the ArcObjects IRaster interface, which has members.
    ''' </summary>
    Public Interface IRaster
    End Interface

    Public Interface IRasterBand
    End Interface

    Public Interface IRasterBandCollection
        Function Item(ByVal Index As Integer) As IRasterBand
    End Interface

    Public Interface IGeoDataset
        ReadOnly Property SpatialReference As ESRI.ArcGIS.Geometry.ISpatialReference
    End Interface

    Public Interface ISaveAs
        Function SaveAs(ByVal Name As String, ByVal Workspace As IWorkspace, ByVal Format As String) As IDataset
    End Interface
End Namespace
