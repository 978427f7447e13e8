''' <summary>
''' Lets a caller edit SQL text. Load copies sql into Editor, so sql must be set before the form is
''' shown. Only the OK button writes the edited text back into sql.
''' </summary>
Public Class frmEditWhere
    Private m_sql As String

    Public Property sql() As String
        Get
            Return m_sql
        End Get
        Set(ByVal value As String)
            m_sql = value
        End Set
    End Property

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        sql = Me.Editor.Text
        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub frmEditWhere_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Editor.Text = sql
    End Sub
End Class
