Partial Public Class frmFoxTable
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Shows the rows of the database XML file in the grid.
    ''' </summary>
    Public Sub New(ByVal DatabaseFile As String)
        InitializeComponent()
        Try
            Dim DS As New DataSet
            DS.ReadXml(DatabaseFile)
            DGV.DataSource = DS.Tables(0)
            Me.Text = System.IO.Path.GetFileName(DatabaseFile)
        Catch ex As Exception
        End Try
    End Sub

End Class
