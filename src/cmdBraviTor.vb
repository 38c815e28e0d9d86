Imports ESRI.ArcGIS.ADF.BaseClasses
Imports ESRI.ArcGIS.Framework

''' <summary>
''' The ArcMap command that opens the tool: OnCreate keeps the hook as the application, and
''' OnClick shows frmBraviTor for it.
''' </summary>
Public NotInheritable Class cmdBraviTor
    Inherits BaseCommand

    Private _App As IApplication

    Public Overrides Sub OnCreate(ByVal hook As Object)
        _App = CType(hook, IApplication)
    End Sub

    Public Overrides Sub OnClick()
        Using frm As New frmBraviTor(_App)
            frm.ShowDialog()
        End Using
    End Sub
End Class
