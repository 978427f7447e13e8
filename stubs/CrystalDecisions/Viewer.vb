' Stand-in for Crystal Reports (CrystalDecisions.Windows.Forms.CrystalReportViewer). It renders no
' report layout: it shows the formula texts the report was given above its data rows.
Imports System.Windows.Forms
Imports CrystalDecisions.CrystalReports.Engine

Namespace CrystalDecisions.Windows.Forms

    Public Class CrystalReportViewer
        Inherits UserControl

        Public ReadOnly Formulas As New TextBox With {.Dock = DockStyle.Top, .Multiline = True, .ReadOnly = True, .Height = 60}
        Public ReadOnly Rows As New DataGridView With {.Dock = DockStyle.Fill, .ReadOnly = True, .AllowUserToAddRows = False}
        Private m_source As Object

        Public Sub New()
            Controls.Add(Rows)
            Controls.Add(Formulas)
        End Sub

        Public Property ActiveViewIndex As Integer
        ''' <summary>
        ''' These selection formulas are only stored and never applied, while the Crystal Reports
        ''' viewer filters the shown records with them.
        ''' </summary>
        Public Property SelectionFormula As String
        Public Property ViewTimeSelectionFormula As String
        Public Property ShowRefreshButton As Boolean = True
        Public Property ShowCloseButton As Boolean = True
        Public Property ShowGroupTreeButton As Boolean = True

        Public Property ReportSource As Object
            Get
                Return m_source
            End Get
            Set(ByVal value As Object)
                m_source = value
                Dim report = TryCast(value, ReportDocument)
                If report Is Nothing Then Return
                Formulas.Lines = report.DataDefinition.FormulaFields.ConvertAll(Function(f) f.Name & ": " & f.Text).ToArray()
                Rows.DataSource = report.DataSource
            End Set
        End Property
    End Class

End Namespace
