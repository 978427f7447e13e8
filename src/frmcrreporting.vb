Imports Reporting20.QUAVAREL.VV.DB
Imports Reporting20.QUAVAREL.VV.Utils
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared

Imports Reporting20.QUAVAREL.Auswertung

Public Class frmcrreporting

    Dim ds As DataTable
    Dim auswertungnr As Integer
    Dim dms As New MyDocMgmt
    Dim auswertung As New clsAuswertung
    Dim rptfilename As String
    Dim printparam As Boolean = True
    Dim StandardAuswertung As Boolean = True

    Dim CurrentUser As String = ""

    Public Sub New(ByRef ds As DataTable, ByVal Auswertungnr As Integer, ByRef auswertung As clsAuswertung, ByVal printparam As Boolean, Optional ByVal currentuser As String = "")

        ' Dieser Aufruf ist für den Windows Form-Designer erforderlich.
        InitializeComponent()

        ' InitializeComponent() wird unter Verwendung eines sonstigen Aufrufs zum Initialisieren hinzugefügt.
        Me.ds = ds
        Me.auswertungnr = Auswertungnr
        Me.auswertung = auswertung
        Me.printparam = printparam
        StandardAuswertung = True
        Me.CurrentUser = currentuser

    End Sub

    ''' <summary>
    ''' This constructor skips formula fields and @ parameters. auswertung stays the default
    ''' instance.
    ''' </summary>
    Public Sub New(ByRef ds As DataTable, ByVal Auswertungnr As Integer)

        ' Dieser Aufruf ist für den Windows Form-Designer erforderlich.
        InitializeComponent()

        ' InitializeComponent() wird unter Verwendung eines sonstigen Aufrufs zum Initialisieren hinzugefügt.
        Me.ds = ds
        Me.auswertungnr = Auswertungnr
        StandardAuswertung = False

    End Sub

    Private Sub frmcrreporting_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' DoEvents lets the wait cursor show before the blocking report load.
        Me.Cursor = Cursors.WaitCursor
        System.Windows.Forms.Application.DoEvents()

        rptfilename = dms.Get_RptDatei(auswertungnr, "")

        Dim report As New ReportDocument
        report.Load(rptfilename)

        If StandardAuswertung Then

            'Berücksichtigung der Printparameter

            Dim param As String
            ' A failure outside the per-field blocks ends the formula step, and the report still
            ' gets its data.
            Try

                'PrintParameter
                Dim formulaFields As FormulaFieldDefinitions = report.DataDefinition.FormulaFields

                If printparam Then
                    param = ""
                    ' ParamCollection is indexed from 1. Entries "A" and "B" with user "x" give
                    ' "A|B|Benutzer-ID = x".
                    For index = 1 To auswertung.ParamCollection.Count

                        If param <> "" Then param &= "|"
                        param &= auswertung.ParamCollection.Item(index).ToString

                    Next

                    ' An empty CurrentUser adds no user-ID entry.
                    If CurrentUser <> "" Then param &= "|Benutzer-ID = " & CurrentUser
                    Try
                        ' A report without Param1 throws on lookup, and the field is then left
                        ' unchanged.
                        formulaFields("Param1").Text = CRStringLiteral(param)
                    Catch ex As Exception
                        'Nix machen
                    End Try

                End If

                Try
                    formulaFields("Titel1").Text = CRStringLiteral(auswertung.TitelZeile1)
                Catch ex As Exception
                    'Nix machen
                End Try

                Try
                    formulaFields("Titel2").Text = CRStringLiteral(auswertung.TitelZeile2)
                Catch ex As Exception
                    'Nix machen
                End Try

            Catch
                'is ja egal
            End Try

            report.SetDataSource(ds)
            DBConnection_SubReports(report)

            ' One value object is reused for every @ parameter, each set to an empty string.
            Dim prmval As New ParameterDiscreteValue

            'Parameterfelder, die mit @ beginnen, werden geleert
            For Each pf As CrystalDecisions.Shared.ParameterField In report.ParameterFields
                Try
                    ' An empty name makes Substring throw, and the Try skips that field.
                    If pf.Name.Substring(0, 1) = "@" Then
                        pf.CurrentValues.Clear()
                        prmval.Value = ""
                        pf.CurrentValues.Add(prmval)
                    End If
                Catch
                    'Nix machen
                End Try
            Next
            CrystalReportViewer1.ShowRefreshButton = False
            CrystalReportViewer1.ShowCloseButton = False
            CrystalReportViewer1.ShowGroupTreeButton = False

            CrystalReportViewer1.ReportSource = report
            Me.Cursor = Cursors.Default
            System.Windows.Forms.Application.DoEvents()
        Else

            report.SetDataSource(ds)
            DBConnection_SubReports(report)
            CrystalReportViewer1.ShowRefreshButton = False
            CrystalReportViewer1.ShowCloseButton = False
            CrystalReportViewer1.ShowGroupTreeButton = False

            CrystalReportViewer1.ReportSource = report

            Me.Cursor = Cursors.Default
            System.Windows.Forms.Application.DoEvents()

        End If

    End Sub

    ''' <summary>
    ''' Crystal formula text must be a quoted string literal, so each quote in the text becomes
    ''' Chr(39), as in TranslateStringToCRFormula: "a'b" gives 'a' &amp; Chr(39) &amp; 'b'.
    ''' </summary>
    Private Function CRStringLiteral(ByVal text As String) As String
        Return "'" & Replace(text, "'", "' & Chr(39) & '") & "'"
    End Function

    ''' <summary>
    ''' Example: "a'b" and "c" on separate lines give '' &amp; Chr(10) &amp; Chr(13) &amp; 'a' &amp;
    ''' Chr(39) &amp; 'b' &amp; Chr(10) &amp; Chr(13) &amp; 'c'. Every line, including the first, is
    ''' preceded by a break.
    ''' </summary>
    Private Function TranslateStringToCRFormula(ByVal VBString As String) As String
        Dim Result As String = "'"
        Dim line As String
        For Each line In VBString.Split(ControlChars.Lf)

            ' Quotes are replaced first so the literal is not closed early.
            line = line.Replace("'", "' & Chr(39) & '")
            ' Splitting on LF leaves a CR from CRLF text, which this trim removes.
            line = line.Trim(vbCrLf.ToCharArray)
            Result &= "' & Chr(10) & Chr(13) & '" & line
        Next
        Result &= "'"
        Return Result
    End Function

    ''' <summary>
    ''' Points the data source connection of each subreport at LoginInfo, as
    ''' frmReportViewer.show_reportWithParameter does for its subreports.
    ''' </summary>
    Private Sub DBConnection_SubReports(ByVal report As ReportDocument)
        For Each section As Section In report.ReportDefinition.Sections
            For Each obj As ReportObject In section.ReportObjects
                If obj.Kind = ReportObjectKind.SubreportObject Then
                    Dim subreport As SubreportObject = obj
                    subreport.OpenSubreport(subreport.SubreportName).DataSourceConnections(0).SetConnection(LoginInfo.Server, LoginInfo.Db, LoginInfo.UserId, LoginInfo.Password)
                End If
            Next
        Next
    End Sub

    Private Sub frmcrreporting_FormClosed(ByVal sender As Object, ByVal e As FormClosedEventArgs) Handles Me.FormClosed
        ' Closing the report releases what the engine holds for it.
        CType(CrystalReportViewer1.ReportSource, ReportDocument)?.Close()
    End Sub

    Private Sub BeendenToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BeendenToolStripMenuItem.Click
        Me.Close()
    End Sub

    Private Sub TSBtnQuit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TSBtnQuit.Click
        Me.Close()
    End Sub
End Class
