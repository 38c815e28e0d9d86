Partial Public Class frmTestPoint
    Inherits System.Windows.Forms.Form

    Private ReadOnly _Form As frmBraviTor

    ''' <summary>
    ''' Asks for the test point of Form. OK puts X and Y into the form's _TestX and _TestY; Cancel,
    ''' or a value that is not a number, leaves them as they were.
    ''' </summary>
    Public Sub New(ByVal Form As frmBraviTor)
        InitializeComponent()
        _Form = Form
        tbxX.Text = CStr(Form._TestX)
        tbxY.Text = CStr(Form._TestY)
    End Sub

    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        Try
            Dim X As Double = CDbl(tbxX.Text)
            Dim Y As Double = CDbl(tbxY.Text)
            _Form._TestX = X
            _Form._TestY = Y
        Catch ex As Exception
        End Try
    End Sub

End Class
