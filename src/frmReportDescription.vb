''' <summary>
''' Form that closes itself when Button1 is clicked; its Load handler does no work.
''' </summary>
Public Class frmReportDescription

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        ' Ends the dialog and hands control back to whoever showed it.
        Me.Close()
    End Sub

    Private Sub frmReportDescription_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

    End Sub
End Class
