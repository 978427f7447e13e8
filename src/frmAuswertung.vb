''' <summary>
''' Shows the rows of a report run as a read-only table, titled by the report's name.
''' </summary>
Public Class frmAuswertung

    Public Sub New(ByVal Auswertungsname As String, ByVal Auswertungsdaten As DataTable)

        ' Dieser Aufruf ist für den Windows Form-Designer erforderlich.
        InitializeComponent()

        Me.Text = Auswertungsname
        DataGridView1.DataSource = Auswertungsdaten

    End Sub

End Class
