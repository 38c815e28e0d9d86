Partial Public Class frmFoxHeader
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Shows the model description file as a tree: one node per element, with the element's text on
    ''' the leaf nodes.
    ''' </summary>
    Public Sub New(ByVal HeaderFile As System.Xml.XmlDocument)
        InitializeComponent()
        Try
            AddNodes(TV.Nodes, HeaderFile)
            TV.ExpandAll()
        Catch ex As Exception
        End Try
    End Sub

    Private Sub AddNodes(ByVal Nodes As TreeNodeCollection, ByVal Parent As System.Xml.XmlNode)
        For Each N As System.Xml.XmlNode In Parent.ChildNodes
            If N.NodeType = System.Xml.XmlNodeType.Element Then
                If N.SelectNodes("*").Count = 0 Then
                    Nodes.Add(N.Name & ": " & N.InnerText.Trim())
                Else
                    AddNodes(Nodes.Add(N.Name).Nodes, N)
                End If
            End If
        Next
    End Sub

End Class
