Imports System.Data.SqlClient
Imports Reporting20.QUAVAREL.Auswertung

''' <summary>The rules that the workflows rest on.</summary>
Public Class RuleTests
    Implements IDisposable

    ''' <summary>
    ''' xUnit makes a new instance per test and disposes it afterwards, so every form a test opened
    ''' is closed before the next test starts.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        CloseAll()
    End Sub

    Private Shared Function Day(f As FrmReportSelect, placeholder As String) As Date
        ' Get_Param1 gives dates as dd.MM.yyyy text; in the ParseExact pattern the dots are
        ' literal.
        Return Date.ParseExact(f.Get_Param1(placeholder), "dd.MM.yyyy", Nothing)
    End Function

    <Fact>
    Public Sub Get_Param1_gives_the_date_of_each_placeholder_and_the_user()
        Dim f As New FrmReportSelect
        Dim today = Date.Today
        Dim monday = Day(f, "@FIRSTOFACTWEEK")
        Assert.Equal(DayOfWeek.Monday, monday.DayOfWeek)
        ' The week starts on Monday: on a Sunday the Monday six days back is the one taken, not
        ' the next day.
        Assert.InRange((today - monday).Days, 0, 6)
        Assert.Equal(monday.AddDays(6), Day(f, "@LASTOFACTWEEK"))
        Assert.Equal(monday.AddDays(-7), Day(f, "@FIRSTOFLASTWEEK"))
        Assert.Equal(monday.AddDays(-1), Day(f, "@LASTOFLASTWEEK"))
        Dim month = New Date(today.Year, today.Month, 1)
        Assert.Equal(month, Day(f, "@FIRSTOFACTMONTH"))
        Assert.Equal(month.AddMonths(1).AddDays(-1), Day(f, "@LASTOFACTMONTH"))
        Assert.Equal(month.AddMonths(-1), Day(f, "@FIRSTOFLASTMONTH"))
        Assert.Equal(month.AddDays(-1), Day(f, "@LASTOFLASTMONTH"))
        ' Quarter start: for May, (5 - 1) \ 3 = 1, so the month is 1 * 3 + 1 = 4 and the date is 1
        ' April.
        Dim quarter = New Date(today.Year, ((today.Month - 1) \ 3) * 3 + 1, 1)
        Assert.Equal(quarter, Day(f, "@FIRSTOFACTQUARTER"))
        Assert.Equal(quarter.AddMonths(3).AddDays(-1), Day(f, "@LASTOFACTQUARTER"))
        Assert.Equal(quarter.AddMonths(-3), Day(f, "@FIRSTOFLASTQUARTER"))
        Assert.Equal(quarter.AddDays(-1), Day(f, "@LASTOFLASTQUARTER"))
        ' Written in lower case to show that placeholders are matched ignoring case.
        Assert.Equal(New Date(today.Year, 1, 1), Day(f, "@firstofactyear"))
        Assert.Equal(New Date(today.Year, 12, 31), Day(f, "@LASTOFACTYEAR"))
        Assert.Equal(New Date(today.Year - 1, 1, 1), Day(f, "@FIRSTOFLASTYEAR"))
        Assert.Equal(New Date(today.Year - 1, 12, 31), Day(f, "@LASTOFLASTYEAR"))
        Assert.Equal(Environment.UserName, f.Get_Param1("@CURRENTUSER"))
        ' A placeholder that is not known gives Nothing rather than an empty string.
        Assert.Null(f.Get_Param1("@MORGEN"))
    End Sub

    <Fact>
    Public Sub Get_where_writes_each_parameter_type_and_date_operator()
        Dim f As New FrmReportSelect
        ' The first two arguments stay fixed; each case varies only the field, the operator, the
        ' value and the parameter type.
        Dim where = Function(field As String, op As String, value As String, type As String) CStr(CallPrivate(f, "get_where", 1, True, field, op, value, type))
        Assert.Equal("kunde = 'Meier AG'", where("kunde", "=", "Meier AG", "VARCHAR"))
        Assert.Equal("betrag > 100", where("betrag", ">", "100", "INT"))
        ' DATEPART values are German period names that turn into a between of two
        ' dbo.get_dateperiode calls with the matching English key.
        Assert.Equal("datum between dbo.get_dateperiode('LastWeek',1) and dbo.get_dateperiode('LastWeek',0)", where("datum", "=", "Letzte Woche", "DATEPART"))
        Assert.Equal("datum between dbo.get_dateperiode('ActQuarter',1) and dbo.get_dateperiode('ActQuarter',0)", where("datum", "=", "Aktuelles Quartal", "DATEPART"))
        ' A date with = becomes the whole day from 00:00:00 to 23:59:59, using convert style 104
        ' for dd.mm.yyyy text.
        Assert.Equal("datum >= convert(datetime,'05.03.2026 00:00:00',104) and datum <= convert(datetime,'05.03.2026 23:59:59',104)", where("datum", "=", "05.03.2026", "DATUM"))
        ' <> becomes "outside that day"; the two spaces after < and > are part of the expected
        ' text, and the mixed-case type Datum shows the type is matched ignoring case.
        Assert.Equal("(datum <  convert(datetime,'05.03.2026 00:00:00',104) or datum >  convert(datetime,'05.03.2026 23:59:59',104))", where("datum", "<>", "05.03.2026", "Datum"))
        Assert.Equal("datum >= convert(datetime,'05.03.2026 00:00:00',104)", where("datum", ">=", "05.03.2026", "DATUM"))
        ' > compares with the end of the day and < with its start, so the given day itself is
        ' never included.
        Assert.Equal("datum > convert(datetime,'05.03.2026 23:59:59',104)", where("datum", ">", "05.03.2026", "DATUM"))
        Assert.Equal("datum < convert(datetime,'05.03.2026 00:00:00',104)", where("datum", "<", "05.03.2026", "DATUM"))
        Assert.Equal("datum <= convert(datetime,'05.03.2026 23:59:59',104)", where("datum", "<=", "05.03.2026", "DATUM"))
        ' DATUM+1 moves the date on by one day before comparing: 28.02.2026 becomes 01.03.2026.
        Assert.Equal("datum < convert(datetime,'01.03.2026 00:00:00',104)", where("datum", "<", "28.02.2026", "DATUM+1"))
        Assert.Equal("bezahlt = 1", where("bezahlt", "=", "Ja", "BOOLEAN"))
        Assert.Equal("bezahlt = 0", where("bezahlt", "=", "Nein", "BOOLEAN"))
    End Sub

    <Fact>
    Public Sub Fixed_parameters_go_to_the_procedure_and_DATEPART_gives_two()
        Dim f = OpenMainWindow()
        ' With -1 the value is given back bare for the procedure instead of as a where clause, and
        ' BOOLEAN Ja or nein turn into 1 or 0 ignoring case.
        Dim fix = Function(value As String, type As String) CStr(CallPrivate(f, "get_where_fix", -1, True, "feld", "=", value, type))
        Assert.Equal("Meier AG", fix("Meier AG", "VARCHAR"))
        Assert.Equal("1", fix("Ja", "BOOLEAN"))
        Assert.Equal("0", fix("nein", "BOOLEAN"))
        ' A DATEPART gives no text here; it fills the two private fields below instead.
        Assert.Equal("", fix("Aktuelles Jahr bis Ende letzter Monat", "DATEPART"))
        Dim month = New Date(Date.Today.Year, Date.Today.Month, 1)
        Assert.Equal("01.01." & Date.Today.Year & " 00:00:00", PrivateField(f, "paramvalue1"))
        ' For 15.03.2026 the period runs from 01.01.2026 00:00:00 to 28.02.2026 23:59:59, the day
        ' before the first of this month.
        Assert.Equal(month.AddDays(-1).ToString("dd.MM.yyyy") & " 23:59:59", PrivateField(f, "paramvalue2"))

        SelectReport(f, "Umsatz nach Kunde")
        CallPrivate(f, "Get_SQLWhere")
        Dim sent = DirectCast(PrivateField(f, "ParamCollection"), Collection).Cast(Of RptParams)().ToDictionary(Function(p) p.Paramname, Function(p) p.paramvalue)
        Assert.Equal("01.01." & Date.Today.Year & " 00:00:00", sent("@von"))
        Assert.Equal("31.12." & Date.Today.Year & " 23:59:59", sent("@bis"))
        ' This report's dates reach the procedure as @von and @bis, and no @sqlwhere parameter is
        ' added for it.
        Assert.False(sent.ContainsKey("@sqlwhere"))
    End Sub

    <Fact>
    Public Sub A_loaded_parameter_set_gives_each_row_its_own_und_oder()
        Dim f = OpenMainWindow()
        SelectReport(f, "Aufträge")
        ' Rows 2 to 7 all filter Betrag with values 200 to 700; rows 2 to 6 get und except row 5,
        ' which gets oder, and row 7 gets none as the last row.
        For row = 2 To 7
            PickItem(DirectCast(f.Controls.Find("cbparam" & row, True)(0), ComboBox), "Betrag")
            f.Controls.Find("cbvalue" & row, True)(0).Text = CStr(row * 100)
            If row < 7 Then PickItem(DirectCast(f.Controls.Find("cbandor" & row, True)(0), ComboBox), If(row = 5, "oder", "und"))
        Next
        ' Set up before the save click, because the dialog that asks for the set's name is modal
        ' and blocks that click until it closes.
        AnswerDialog(Sub(d)
                         Controls(Of TextBox)(d).Single().Text = "Sechs Zeilen"
                         d.AcceptButton.PerformClick()
                     End Sub)
        f.btnSave.PerformClick()
        Try
            f.BtnInitParam.PerformClick()
            ' Choosing the first entry of the saved sets loads its values back into the rows.
            f.ComboboxMAParameter.SelectedIndex = 0
            Assert.Equal("700", f.cbvalue7.Text)
            Assert.Equal("oder", f.cbandor5.Text)
            Assert.Equal("und", f.cbandor6.Text)
        Finally
            ' In a Finally, so the delete is clicked even when an assertion fails.
            f.btnDeleteSavedParam.PerformClick()
        End Try
    End Sub

    <Fact>
    Public Sub GetControl_matches_names_by_wildcards_ignoring_case()
        Dim f As New FrmReportSelect
        Dim find = Function(key As String)
                       Dim found As New List(Of Control)
                       CallPrivate(f, "GetControl", f, key, found, False)
                       Return found.Select(Function(c) c.Name).OrderBy(Function(n) n).ToArray()
                   End Function
        ' An asterisk at either end matches any text there and case is ignored; without one only
        ' the exact name matches, so cbvalue finds nothing, and Nothing matches every control.
        Assert.Equal({"cbparam1"}, find("*PARAM1"))
        Assert.Equal({"cbop1", "cbop2", "cbop3", "cbop4", "cbop5", "cbop6", "cbop7"}, find("cbop*"))
        Assert.Equal({"cbvalue3"}, find("CBvalue3"))
        Assert.Empty(find("cbvalue"))
        Assert.Contains("txtTitel1", find(Nothing))
    End Sub

    <Fact>
    Public Sub Report_tree_and_OE_tree_are_built_from_their_rows()
        StartProgram()
        Dim reports As New TreeView
        Dim auswertung As New clsAuswertung
        auswertung.Get_Auswertungen(reports)
        Dim verkauf = reports.Nodes(0)
        Assert.Equal({"Aufträge", "Umsatz nach Kunde"}, verkauf.Nodes.Cast(Of TreeNode)().Select(Function(n) n.Text).ToArray())
        Assert.Equal(0, verkauf.ImageIndex)
        ' A report node keeps its id as text in Tag and takes image 1, while its group takes image
        ' 0.
        Assert.Equal("1", verkauf.Nodes(0).Tag)
        Assert.Equal(1, verkauf.Nodes(0).ImageIndex)
        Assert.Equal("Alle Aufträge mit Filter", verkauf.Nodes(0).ToolTipText)

        Dim units As New TreeView
        Dim oe As New clsOETree
        ' Given a date, the tree holds the units valid on that day, each shown as name and number
        ' in brackets, with the short name as tooltip.
        oe.Load_Treeview(units, New Date(2099, 12, 31))
        Dim root = units.Nodes.Cast(Of TreeNode)().Single()
        Assert.Equal("Geschäftsleitung (1)", root.Text)
        Assert.Equal("GL", root.ToolTipText)
        Assert.Equal({"Verkauf (3)", "Einkauf (12)"}, root.Nodes.Cast(Of TreeNode)().Select(Function(n) n.Text).ToArray())
        Assert.Equal("7", root.Nodes(0).Nodes(0).Tag)
        Assert.Equal(2, root.Nodes(0).Nodes(0).ImageIndex)

        Dim people As New TreeView
        ' Given OEMa, the people are placed under the unit they belong to.
        oe.Load_Treeview(people, "OEMa")
        Dim anna = FindNode(people.Nodes, "Anna Meier (101)")
        Assert.Equal("Verkauf (3)", anna.Parent.Text)
        Assert.Equal(1, anna.ImageIndex)
    End Sub

    <Fact>
    Public Sub OE_tree_search_wraps_around_at_both_ends()
        StartProgram()
        Dim units As New TreeView
        Dim oe As New clsOETree
        oe.Load_Treeview(units, New Date(2099, 12, 31))
        ' The search ignores case and matches inside the text: AUF matches both Verkauf and
        ' Einkauf.
        Assert.Equal("Verkauf (3)", oe.SearchNode(units, "AUF").Text)
        Assert.Equal("Einkauf (12)", oe.FindNextNode(units).Text)
        ' FindNextNode wraps from the last match back to the first, and FindPrevNode wraps from
        ' the first to the last.
        Assert.Equal("Verkauf (3)", oe.FindNextNode(units).Text)
        Assert.Equal("Einkauf (12)", oe.FindPrevNode(units).Text)
        ' Einkauf is found although its text lacks the word, so the search also looks beyond the
        ' node's shown text.
        Assert.Equal("Einkauf (12)", oe.SearchNode(units, "beschaffung").Text)
        Assert.Null(oe.SearchNode(units, "gibt es nicht"))
    End Sub

    <Fact>
    Public Sub A_database_error_reaches_the_caller_with_the_procedures_name()
        StartProgram()
        Dim auswertung As New clsAuswertung
        Dim ex = Assert.Throws(Of Exception)(Sub() auswertung.get_rptparam_values("SP_GibtEsNicht"))
        Assert.Contains("SP_GibtEsNicht", ex.Message)
        Assert.IsType(Of SqlException)(ex.InnerException)
        ' The lower-case name comes from TdsSession.Execute, which lower-cases it before calling
        ' PostgreSQL.
        Assert.Contains("sp_gibtesnicht", ex.InnerException.Message)
        ' An id without a report gives False instead of throwing.
        Assert.False(auswertung.Get_Auswertung(999))
    End Sub
End Class
