' Stand-in for ArcMap, the host program that loads the BraviTor command (ArcMap can't be had here
' and isn't rebuilt): it makes the application, whose document's focus map is an empty map,
' creates the command, and calls OnCreate and OnClick as ArcMap does when the command is clicked.

Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Framework

Public Module ArcMap
    Private Class ArcMapApplication
        Implements IApplication

        Public ReadOnly Property Document As Object = New MxDocument() Implements IApplication.Document
    End Class

    Public Sub Main()
        Dim Command As New BraviTor.cmdBraviTor()
        Command.OnCreate(New ArcMapApplication())
        Command.OnClick()
    End Sub
End Module
