''' <summary>The program's workflows, each driven through its windows' controls.</summary>
Public Class WorkflowTests
    Implements IDisposable

    ''' <summary>
    ''' xUnit creates a new instance of this class for every test and disposes it afterwards, so
    ''' CloseAll runs after each test and the next test starts again from OpenMainWindow.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        CloseAll()
    End Sub

    <Fact>
    Public Sub Window_opens_with_the_employees_tree_tooltips_and_security()
        ' The tree must have exactly these three roots in this order. "TXP Stunden" must be found
        ' somewhere in the tree, and "Lohnliste" must not appear anywhere.
        Dim f = OpenMainWindow()
        Dim roots = f.TreeAuswertungen.Nodes.Cast(Of TreeNode)().Select(Function(n) n.Text).ToArray()
        Assert.Equal({"Verkauf", "Zeiterfassung", "Archiv"}, roots)
        Assert.NotNull(FindNode(f.TreeAuswertungen.Nodes, "TXP Stunden"))
        Assert.Null(FindNode(f.TreeAuswertungen.Nodes, "Lohnliste"))
        ' The tooltip holder sits in the private field "tt", so it is read by reflection. WinForms
        ' GetToolTip returns an empty string for a control with no tooltip, which is what the
        ' BtnInitParam check relies on.
        Dim tips = DirectCast(PrivateField(f, "tt"), QUAVAREL.VV.Utils.clsToolTips).MyTooltip
        Assert.Equal("Parameter unter einer Bezeichnung sichern", tips.GetToolTip(f.btnSave))
        Assert.Equal("Titelzeile des Crystal-Reports", tips.GetToolTip(f.txtTitel2))
        Assert.Equal("", tips.GetToolTip(f.BtnInitParam))
        Assert.False(f.txtbeschreibung.Enabled)
        Assert.True(f.TreeAuswertungen.Enabled)
    End Sub

    <Fact>
    Public Sub Selecting_a_report_fills_its_parameter_rows_saved_sets_and_outputs()
        Dim f = OpenMainWindow()
        ' For this report, row one is fixed to "Abteilungen" with operator "in" and cannot be
        ' edited. Row two is free with the listed columns, and row three stays disabled. Only the
        ' CSV output is enabled, and the saved-sets box is hidden.
        SelectReport(f, "Aufträge")
        Assert.Equal("Abteilungen", f.cbparam1.Text)
        Assert.False(f.cbparam1.Enabled)
        Assert.Equal("in", f.cbop1.Text)
        Assert.Equal({"Kunde", "Betrag", "Bestelldatum", "Bestellt vor", "Bezahlt", "Periode", "Abteilung", "Status"},
                     ItemTexts(f.cbparam2))
        Assert.True(f.cbparam2.Enabled)
        Assert.False(f.cbparam3.Enabled)
        Assert.True(f.btnAufbereitenCSV.Enabled)
        Assert.False(f.BtnAufbereitenCR.Enabled)
        Assert.False(f.ComboboxMAParameter.Visible)

        ' This report has a preset period and a saved parameter set, so the sets box becomes
        ' visible and its first entry is checked. Only the Crystal output is enabled here.
        SelectReport(f, "Umsatz nach Kunde")
        Assert.Equal("Zeitraum", f.cbparam1.Text)
        Assert.Equal("Aktuelles Jahr", f.cbvalue1.Text)
        Assert.True(f.BtnAufbereitenCR.Enabled)
        Assert.False(f.btnAufbereitenCSV.Enabled)
        Assert.True(f.ComboboxMAParameter.Visible)
        Assert.Equal("Meier dieses Jahr", f.ComboboxMAParameter.GetItemText(f.ComboboxMAParameter.Items(0)))
        Assert.False(f.checkboxprintparam.Enabled)

        SelectReport(f, "Aufträge 2025")
        ' The expected value is built from the clock, so the test keeps passing across years. It
        ' is the first of January of the year before the current one, and it is locked.
        Assert.Equal("01.01." & (Now.Year - 1), f.cbvalue1.Text)
        Assert.False(f.cbvalue1.Enabled)
    End Sub

    <Fact>
    Public Sub A_free_row_gives_operators_and_values_opens_the_next_row_and_clears()
        Dim f = OpenMainWindow()
        SelectReport(f, "Aufträge")
        ' Picking "Bezahlt" leaves "=" as the only operator, already selected, with the values Ja
        ' and Nein. Picking "Kunde" next replaces the value list with the customer names.
        PickItem(f.cbparam2, "Bezahlt")
        Assert.Equal({"="}, ItemTexts(f.cbop2))
        Assert.Equal("=", f.cbop2.Text)
        Assert.Equal({"Ja", "Nein"}, ItemTexts(f.cbvalue2))
        PickItem(f.cbparam2, "Kunde")
        Assert.Equal({"D'Amico SA", "Huber & Co", "Keller GmbH", "Meier AG"}, ItemTexts(f.cbvalue2))

        ' Choosing a connector opens row three. BtnParamDel1 empties and disables row two, and
        ' BtnInitParam re-enables row two while row three is shut again.
        PickItem(f.cbandor2, "und")
        Assert.True(f.cbparam3.Enabled)
        f.BtnParamDel1.PerformClick()
        Assert.Equal("", f.cbparam2.Text)
        Assert.False(f.cbparam2.Enabled)
        f.BtnInitParam.PerformClick()
        Assert.True(f.cbparam2.Enabled)
        Assert.False(f.cbparam3.Enabled)

        SelectReport(f, "Aufträge 2025")
        PickItem(f.cbparam2, "Bezahlt")
        ' Under "Aufträge 2025" the same column offers only "Ja", so the value list depends on the
        ' selected report.
        Assert.Equal({"Ja"}, ItemTexts(f.cbvalue2))
    End Sub

    <Fact>
    Public Sub Tabelle_returns_exactly_the_rows_that_match_the_parameters()
        Dim f = OpenMainWindow()
        SelectReport(f, "Aufträge")
        ' A left mouse-down two pixels above the tree's bottom edge is raised through the
        ' protected OnMouseDown. The rest of the test still runs against "Aufträge".
        CallPrivate(f.TreeAuswertungen, "OnMouseDown", New MouseEventArgs(MouseButtons.Left, 1, 5, f.TreeAuswertungen.Height - 2, 0))
        ' Row one takes a comma-separated code list, in the same shape the department picker
        ' produces. All three rows together must leave only order 1001.
        f.cbvalue1.Text = "03,12"
        PickItem(f.cbparam2, "Bezahlt")
        PickItem(f.cbvalue2, "Ja")
        PickItem(f.cbandor2, "und")
        PickItem(f.cbparam3, "Kunde")
        PickItem(f.cbvalue3, "Meier AG")
        f.btnAufbereitenCSV.PerformClick()
        Dim result = OpenForm(Of frmAuswertung)()
        Assert.Equal("Aufträge", result.Text)
        Assert.Equal({"1001"}, GridRows(result.DataGridView1, "Auftragnr"))
        ' After the connector text is cleared, the same single row is still expected.
        f.cbandor2.Text = ""
        f.btnAufbereitenCSV.PerformClick()
        Assert.Equal({"1001"}, GridRows(OpenForm(Of frmAuswertung)().DataGridView1, "Auftragnr"))

        f.BtnInitParam.PerformClick()
        PickItem(f.cbparam2, "Bestelldatum")
        ' After a reset, only the order-date row filters, with a date two years back built from
        ' the clock, and only order 1005 is expected.
        f.cbvalue2.Text = "01.01." & (Now.Year - 2)
        f.btnAufbereitenCSV.PerformClick()
        Assert.Equal({"1005"}, GridRows(OpenForm(Of frmAuswertung)().DataGridView1, "Auftragnr"))
    End Sub

    <Fact>
    Public Sub Crystal_report_gives_the_viewer_rows_titles_and_parameter_lines()
        Dim f = OpenMainWindow()
        SelectReport(f, "Umsatz nach Kunde")
        PickItem(f.cbparam2, "Kunde")
        f.cbvalue2.Text = "Meier AG"
        f.txtTitel1.Text = "Umsatz"
        f.txtTitel2.Text = "Meier"
        f.BtnAufbereitenCR.PerformClick()
        Dim viewer = OpenForm(Of frmcrreporting)().CrystalReportViewer1
        ' Each formula line quotes its value in single quotes. Param1 joins the rows as "column =
        ' value", separated by "|", and it includes the preset row one.
        Assert.Equal({"Titel1: 'Umsatz'", "Titel2: 'Meier'", "Param1: 'Zeitraum = Aktuelles Jahr|Kunde = Meier AG'"}, viewer.Formulas.Lines)
        Assert.Equal({"Meier AG"}, GridRows(viewer.Rows, "Kunde"))
        Assert.Equal(1200.0, CDbl(viewer.Rows.Rows(0).Cells("Umsatz").Value))
        Dim report = DirectCast(viewer.ReportSource, CrystalDecisions.CrystalReports.Engine.ReportDocument)
        Dim subreport = DirectCast(report.ReportDefinition.Sections(0).ReportObjects(0), CrystalDecisions.CrystalReports.Engine.SubreportObject)
        ' The subreport's connection must point at the same database as LoginInfo.Db, not only the
        ' main report's.
        Assert.Equal(LoginInfo.Db, DirectCast(subreport.OpenSubreport("Details").DataSourceConnections(0), CrystalDecisions.Shared.ConnectionInfo).DatabaseName)
        ' Closing the viewer window must unload the report document.
        OpenForm(Of frmcrreporting)().Close()
        Assert.False(report.IsLoaded)

        f.cbvalue2.Text = "D'Amico SA"
        f.txtTitel1.Text = "Umsatz D'Amico"
        f.BtnAufbereitenCR.PerformClick()
        viewer = OpenForm(Of frmcrreporting)().CrystalReportViewer1
        ' An apostrophe in a value is split out as ' & Chr(39) & ' so the quoted formula string
        ' stays well formed. For example, "Umsatz D'Amico" becomes 'Umsatz D' & Chr(39) & 'Amico'.
        Assert.Equal({"Titel1: 'Umsatz D' & Chr(39) & 'Amico'", "Titel2: 'Meier'", "Param1: 'Zeitraum = Aktuelles Jahr|Kunde = D' & Chr(39) & 'Amico SA'"}, viewer.Formulas.Lines)
        Assert.Equal({"D'Amico SA"}, GridRows(viewer.Rows, "Kunde"))
    End Sub

    <Fact>
    Public Sub TXP_report_runs_on_the_TXP_connection()
        Dim f = OpenMainWindow()
        SelectReport(f, "TXP Stunden")
        ' Both outputs must return the same two employees for this filter, which shows that the
        ' CSV grid and the Crystal viewer take their rows from the same source.
        PickItem(f.cbparam1, "Stunden")
        f.cbvalue1.Text = "5"
        f.btnAufbereitenCSV.PerformClick()
        Assert.Equal({"Anna Meier", "Beat Keller"}, GridRows(OpenForm(Of frmAuswertung)().DataGridView1, "Mitarbeiter"))
        f.BtnAufbereitenCR.PerformClick()
        Assert.Equal({"Anna Meier", "Beat Keller"}, GridRows(OpenForm(Of frmcrreporting)().CrystalReportViewer1.Rows, "Mitarbeiter"))
    End Sub

    <Fact>
    Public Sub A_hand_edited_where_clause_is_the_one_used()
        Dim f = OpenMainWindow()
        SelectReport(f, "Aufträge")
        PickItem(f.cbparam2, "Bezahlt")
        PickItem(f.cbvalue2, "Ja")
        Dim shown As String = Nothing
        ' AnswerDialog is registered before the click because the editor opens as a dialog during
        ' PerformClick. The handler records the clause the editor was given and replaces it.
        AnswerDialog(Sub(d)
                         Dim editor = DirectCast(d, frmEditWhere)
                         shown = editor.Editor.Text
                         editor.Editor.Text = "auftragnr = 1002"
                         editor.Button1.PerformClick()
                     End Sub)
        f.btnEditSQL.PerformClick()
        ' The row "Bezahlt = Ja" reaches the clause as "bezahlt = 1". PictureBox1 shows once the
        ' clause has been edited by hand.
        Assert.Equal("bezahlt = 1", shown)
        Assert.True(f.PictureBox1.Visible)
        f.btnAufbereitenCSV.PerformClick()
        ' The edited clause wins over the parameter rows, so 1002 comes back even though the rows
        ' would select paid orders.
        Assert.Equal({"1002"}, GridRows(OpenForm(Of frmAuswertung)().DataGridView1, "Auftragnr"))
    End Sub

    <Fact>
    Public Sub Saving_loading_and_deleting_a_parameter_set()
        Dim f = OpenMainWindow()
        SelectReport(f, "Aufträge 2025")
        PickItem(f.cbparam2, "Kunde")
        f.cbvalue2.Text = "Keller GmbH"
        ' The save dialog is expected to contain exactly one TextBox. It gets the set's name and
        ' is confirmed through its AcceptButton.
        AnswerDialog(Sub(d)
                         Controls(Of TextBox)(d).Single().Text = "Keller"
                         d.AcceptButton.PerformClick()
                     End Sub)
        f.btnSave.PerformClick()
        Assert.True(f.ComboboxMAParameter.Visible)
        Assert.Equal("Keller", f.ComboboxMAParameter.Text)

        f.BtnInitParam.PerformClick()
        Assert.Equal("", f.cbvalue2.Text)
        ' Selecting the saved set restores both the column and the value of row two after the
        ' reset emptied them.
        f.ComboboxMAParameter.SelectedIndex = 0
        Assert.Equal("Kunde", f.cbparam2.Text)
        Assert.Equal("Keller GmbH", f.cbvalue2.Text)

        ' Deleting the only saved set hides the box again, and the report-specific value list
        ' ("Ja" only) is unaffected.
        f.btnDeleteSavedParam.PerformClick()
        Assert.False(f.ComboboxMAParameter.Visible)
        PickItem(f.cbparam2, "Bezahlt")
        Assert.Equal({"Ja"}, ItemTexts(f.cbvalue2))
    End Sub

    <Fact>
    Public Sub Tree_search_first_next_previous_last_and_clear()
        Dim f = OpenMainWindow()
        ' The search ignores case. Next and Previous wrap between the two matches, and First and
        ' Last jump to either end.
        f.ToolStriptxtSuche.Text = "aufträge"
        f.TSBtnSuche.PerformClick()
        Assert.Equal("Aufträge", f.TreeAuswertungen.SelectedNode.Text)
        f.TSBtnNext.PerformClick()
        Assert.Equal("Aufträge 2025", f.TreeAuswertungen.SelectedNode.Text)
        f.TSBtnNext.PerformClick()
        Assert.Equal("Aufträge", f.TreeAuswertungen.SelectedNode.Text)
        f.TSBtnPrevious.PerformClick()
        Assert.Equal("Aufträge 2025", f.TreeAuswertungen.SelectedNode.Text)
        f.TSBtnFirst.PerformClick()
        Assert.Equal("Aufträge", f.TreeAuswertungen.SelectedNode.Text)
        f.TSBtnLast.PerformClick()
        Assert.Equal("Aufträge 2025", f.TreeAuswertungen.SelectedNode.Text)
        f.TSBtnFilterAufheben.PerformClick()
        Assert.Equal("", f.ToolStriptxtSuche.Text)
        ' After the filter is cleared, Next leaves the selection where Last put it.
        f.TSBtnNext.PerformClick()
        Assert.Equal("Aufträge 2025", f.TreeAuswertungen.SelectedNode.Text)
    End Sub

    <Fact>
    Public Sub OE_pick_and_calendar_date_reach_the_value_box()
        ' The multi-select picker is tested on its own window, with no main window open.
        StartProgram()
        Dim multiDialog As New frmTreeselect("OESelectMulti")
        multiDialog.Show()
        multiDialog.TreeStruktur.SelectedNode = FindNode(multiDialog.TreeStruktur.Nodes, "Verkauf (3)")
        FindNode(multiDialog.TreeStruktur.Nodes, "Einkauf (12)").Checked = True
        multiDialog.ToolStripButton1.PerformClick()
        ' Selecting one node and checking another yields ascending, comma-separated two-digit
        ' codes. The list also holds codes beyond the two named nodes' own.
        Assert.Equal("03,07,08,12", multiDialog.SelectedValues)

        Dim f = OpenMainWindow()
        SelectReport(f, "Aufträge")
        PickItem(f.cbparam2, "Bestelldatum")
        AnswerDialog(Sub(d)
                         Dim calendar = DirectCast(d, frmCalendar)
                         calendar.MonthCalendar1.SetDate(New Date(2026, 3, 5))
                         calendar.btnok.PerformClick()
                     End Sub)
        ' The value box's protected OnDropDown opens the picker that fits row two's column: a
        ' calendar for a date column, and the department tree for "Abteilung".
        CallPrivate(f.cbvalue2, "OnDropDown", EventArgs.Empty)
        ' The picked date arrives as day and month padded to two digits, then a four-digit year,
        ' separated by dots.
        Assert.Equal("05.03.2026", f.cbvalue2.Text)

        PickItem(f.cbparam2, "Abteilung")
        AnswerDialog(Sub(d)
                         Dim tree = DirectCast(d, frmTreeselect)
                         tree.TreeStruktur.SelectedNode = FindNode(tree.TreeStruktur.Nodes, "Einkauf (12)")
                         tree.ToolStripButton1.PerformClick()
                     End Sub)
        CallPrivate(f.cbvalue2, "OnDropDown", EventArgs.Empty)
        ' Picking a single department in the tree puts its bare code in the value box, and that
        ' code filters the orders to 1002 and 1005.
        Assert.Equal("12", f.cbvalue2.Text)
        f.btnAufbereitenCSV.PerformClick()
        Assert.Equal({"1002", "1005"}, GridRows(OpenForm(Of frmAuswertung)().DataGridView1, "Auftragnr"))
    End Sub
End Class
