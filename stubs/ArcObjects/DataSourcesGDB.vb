' Stand-in for ArcObjects (ArcGIS can't be had here): file and personal geodatabase workspaces,
' read here as folders of ASCII grid files like RasterWorkspace, but reached through
' IRasterWorkspaceEx.

Imports ESRI.ArcGIS.DataSourcesRaster
Imports ESRI.ArcGIS.Geodatabase

Namespace ESRI.ArcGIS.DataSourcesGDB
    Public Class FileGDBWorkspaceFactory
        Implements IWorkspaceFactory2

        Public Function OpenFromFile(ByVal FileName As String, ByVal hWnd As Integer) As IWorkspace Implements IWorkspaceFactory2.OpenFromFile
            Return New GeodatabaseWorkspace(FileName)
        End Function
    End Class

    Public Class AccessWorkspaceFactory
        Implements IWorkspaceFactory2

        Public Function OpenFromFile(ByVal FileName As String, ByVal hWnd As Integer) As IWorkspace Implements IWorkspaceFactory2.OpenFromFile
            Return New GeodatabaseWorkspace(FileName)
        End Function
    End Class

    Public Class GeodatabaseWorkspace
        Inherits FolderWorkspace
        Implements IRasterWorkspaceEx

        Public Sub New(ByVal Folder As String)
            MyBase.New(Folder)
        End Sub

        Public Function OpenRasterDataset(ByVal Name As String) As IRasterDataset Implements IRasterWorkspaceEx.OpenRasterDataset
            Return Open(Name)
        End Function
    End Class
End Namespace
