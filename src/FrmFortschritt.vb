''' <summary>
''' Form class whose Load handler is empty, so loading adds no steps here.
''' </summary>
Public Class FrmFortschritt

    Private Sub FrmFortschritt_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

    End Sub
End Class
