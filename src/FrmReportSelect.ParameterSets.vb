' Saves, restores and deletes named filter sets for the report selection form, turns date and user
' placeholders into values, and drives the search in the report tree. Saving writes the and/or,
' parameter, operator and value combo boxes into one string of four "|" sections made of
' "number~text;" entries. It stores that string with the titles, the print flag and any
' hand-edited where clause. Choosing an entry in ComboboxMAParameter parses the string back into
' the controls. On_Load is shared state: while it is True the selection and change handlers return
' at once, so rebinding the list does not start a restore. WhereModified and PictureBox1 mark that
' SQLWhere was edited by hand, and a later operator or value change clears that mark.
Imports Reporting20.QUAVAREL.Auswertung

Partial Public Class FrmReportSelect
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Builds the sections in the order and/or, parameter, operator, value, which is the order the
    ''' restore splits them in. Each entry is ParamNr of the control name, a tilde and the control
    ''' text, ended by a semicolon. Param starts as Nothing, which &amp; treats as an empty string.
    ''' </summary>
    Private Sub btnSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSave.Click
        Dim Param As String
        Dim cb1 As ComboBox
        Dim cb2 As ComboBox
        Dim cb3 As ComboBox
        Dim cb4 As ComboBox

        ' Held True across the save and the rebind so the selection handler does not restore while
        ' DataSource changes; it is cleared just before the saved entry is selected below.
        On_Load = True

        CtrlList.Clear()
        GetControl(Me, "cbandor*", CtrlList, False)

        For Each cb1 In CtrlList
            Param &= ParamNr(cb1.Name) & "~" & cb1.Text & ";"
        Next
        Param &= "|"

        CtrlList.Clear()
        GetControl(Me, "cbparam*", CtrlList, False)

        For Each cb2 In CtrlList
            Param &= ParamNr(cb2.Name) & "~" & cb2.Text & ";"
        Next
        Param &= "|"

        CtrlList.Clear()
        GetControl(Me, "cbop*", CtrlList, False)
        For Each cb3 In CtrlList
            Param &= ParamNr(cb3.Name) & "~" & cb3.Text & ";"
        Next
        ' No separator follows the value section, so the stored string always splits into four
        ' parts.
        Param &= "|"

        CtrlList.Clear()
        GetControl(Me, "cbval*", CtrlList, False)
        For Each cb4 In CtrlList
            Param &= ParamNr(cb4.Name) & "~" & cb4.Text & ";"
        Next

        ' InputBox returns an empty string on cancel or empty input; then nothing is saved, though
        ' the list is still rebound below.
        Dim sBeschreibung As String = InputBox("Bezeichnung für die Parameter:", "Auswertungsparameter sichern", "")

        'Save the SQL Where Statement
        If WhereModified = False Then
            ' Without a hand edit an empty where clause is stored, so a restore rebuilds the
            ' filter only from the controls.
            If sBeschreibung <> "" Then auswertungen.Save_MAParameter(auswertungen.Auswertung.iAuswertungNr.Value, sBeschreibung, Param, txtTitel1.Text, txtTitel2.Text, checkboxprintparam.Checked, "")
        Else
            ' A hand-edited SQLWhere is stored with the set and comes back on restore together
            ' with the edit mark.
            If sBeschreibung <> "" Then auswertungen.Save_MAParameter(auswertungen.Auswertung.iAuswertungNr.Value, sBeschreibung, Param, txtTitel1.Text, txtTitel2.Text, checkboxprintparam.Checked, SQLWhere)
        End If


        If auswertungen.MitarbeiterAuswertungsparameter.Rows.Count > 0 Then
            ComboboxMAParameter.Visible = True
            Try
                ' Clearing DataSource first makes the combo box pick up the changed table when it
                ' is assigned again; binding errors are ignored.
                ComboboxMAParameter.DataSource = Nothing
                ComboboxMAParameter.DataSource = auswertungen.MitarbeiterAuswertungsparameter
                ComboboxMAParameter.DisplayMember = "Beschreibung"
                ComboboxMAParameter.ValueMember = "Mitarbeiter_AuswertungsparameterNr"
            Catch ex As Exception
            End Try

        Else
            ComboboxMAParameter.Visible = False
        End If

        On_Load = False

        Try
            ' Finds the just-saved row by its description and replays the restore with On_Load now
            ' False. If several rows share the description, each is selected in turn and the last
            ' one stays. The row's first column serves as the value.
            For Each dr As DataRow In auswertungen.MitarbeiterAuswertungsparameter.Rows
                If dr("Beschreibung") = sBeschreibung Then
                    ComboboxMAParameter.SelectedValue = dr.Item(0)
                    ComboboxMAParameter_SelectedIndexChanged(sender, e)
                End If
            Next
        Catch
        End Try

    End Sub

    ''' <summary>
    ''' Restores a set: the matching row supplies titles, print flag and any stored where clause.
    ''' Then up to seven rows are written back into their controls, using the number in each value
    ''' entry. Any exception, such as a missing section or control, ends the restore without a
    ''' message and can leave the controls partly filled.
    ''' </summary>
    Private Sub ComboboxMAParameter_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ComboboxMAParameter.SelectedIndexChanged

        If On_Load = True Then Exit Sub

        Dim filled As Boolean = False

        ' Cleared first so that a set without a stored clause drops any earlier hand edit.
        WhereModified = False
        PictureBox1.Visible = False
        Try

            Dim sTmp As String = ""
            For Each dr As DataRow In auswertungen.MitarbeiterAuswertungsparameter.Rows
                If dr.Item("Mitarbeiter_AuswertungsparameterNr") = ComboboxMAParameter.SelectedValue Then
                    sTmp = dr.Item("Parameterdaten")
                    txtTitel1.Text = CStr(dr.Item("Titelzeile1"))
                    txtTitel2.Text = CStr(dr.Item("Titelzeile2"))
                    checkboxprintparam.Checked = CBool(dr.Item("ParamPrint"))

                    If dr.Item("SQLWhere").ToString <> "" Then
                        SQLWhere = dr.Item("SQLWhere").ToString
                        WhereModified = True
                        filled = True
                        PictureBox1.Visible = True
                    End If

                End If
            Next

            ' An unmatched selection or an empty Parameterdaten ends the restore here, before any
            ' filter control is touched.
            If sTmp = "" Then Exit Sub

            Dim ParamNr As Integer
            Dim BezeichnungOP As String
            Dim BezeichnungParam As String

            Dim sValueArray As String()
            Dim BezeichnungValue As String
            Dim BezeichnungAndOr As String

            Dim Bezeichnung As String
            Dim OP As String
            Dim Value As String
            Dim AndOr As String
            Dim sArray As String()
            Dim i As Integer
            Dim found As Boolean

            Init_Params(False)

            ' Sections are stored as andor|param|op|value. Fewer than four sections throws, and the
            ' catch ends the restore silently.
            sArray = sTmp.Split("|")
            AndOr = sArray(0)
            Bezeichnung = sArray(1)
            OP = sArray(2)
            Value = sArray(3)

            ' Reads positions 6 down to 0, seven rows. Seven entries each ended by ";" split into
            ' eight parts, the last one empty. A value section with fewer than seven entries
            ' throws on sValueArray(i), and the catch ends the restore.
            i = 6
            Do Until i < 0

                sValueArray = Value.Split(";")

                ' Short entries are skipped: with a one-digit number, an empty value such as "3~"
                ' is exactly two characters long, so that row's controls stay as Init_Params left
                ' them.
                If sValueArray(i).Length > 2 Then

                    Dim tmp() As String = sValueArray(i).Split("~")
                    ParamNr = CInt(tmp(0))
                    BezeichnungValue = tmp(1)

                    ' Parameter and operator entries are taken at the same position i as the value
                    ' entry, which relies on every section listing the controls in the same order
                    ' as the save did.
                    tmp = Bezeichnung.Split(";")
                    BezeichnungParam = tmp(i).Split("~")(1)

                    tmp = OP.Split(";")
                    BezeichnungOP = tmp(i).Split("~")(1)

                    ' The and/or section has no entry for the last row, so position i reads and/or
                    ' entry i - 1. For i of 0, BezeichnungAndOr keeps what it last held.
                    If i > 0 Then
                        tmp = AndOr.Split(";")
                        BezeichnungAndOr = tmp(i - 1).Split("~")(1)
                    End If

                    'cbparam
                    Dim l As New List(Of Control)
                    ' Controls are looked up by the number from the value entry, not by i. Str
                    ' puts a leading space before positive numbers and Trim removes it, so 3 gives
                    ' "cbparam3".
                    GetControl(Me, "cbparam" & Trim(Str(ParamNr)), l, False)

                    ' If no control was found, Item(0) throws and the catch ends the restore.
                    Dim cb As ComboBox = CType(l.Item(0), ComboBox)

                    found = False

                    ' Picks the list item whose text matches, and the last match wins. With no
                    ' match the text is set directly, which keeps values typed in by hand.
                    For k As Integer = 0 To cb.Items.Count - 1
                        If cb.Items(k).ToString = BezeichnungParam Then
                            cb.SelectedIndex = k
                            found = True
                        End If
                    Next
                    If found = False Then cb.Text = BezeichnungParam

                    'cbop
                    l.Clear()
                    ' Setting the operator and value boxes fires their change handlers, because
                    ' On_Load is False during a restore.
                    GetControl(Me, "cbop" & Trim(Str(ParamNr)), l, False)
                    cb = CType(l.Item(0), ComboBox)

                    found = False

                    For k As Integer = 0 To cb.Items.Count - 1
                        If cb.Items(k).ToString = BezeichnungOP Then
                            cb.SelectedIndex = k
                            found = True
                        End If
                    Next
                    If found = False Then cb.Text = BezeichnungOP

                    'cbvalue
                    l.Clear()
                    GetControl(Me, "cbvalue" & Trim(Str(ParamNr)), l, False)
                    cb = CType(l.Item(0), ComboBox)

                    found = False

                    For k As Integer = 0 To cb.Items.Count - 1
                        If cb.Items(k).ToString = BezeichnungValue Then
                            cb.SelectedIndex = k
                            found = True
                        End If
                    Next
                    If found = False Then cb.Text = BezeichnungValue

                    'cbandor
                    l.Clear()
                    GetControl(Me, "cbandor" & Trim(Str(ParamNr)), l, False)

                    cb = CType(l.Item(0), ComboBox)

                    found = False

                    For k As Integer = 0 To cb.Items.Count - 1
                        If cb.Items(k).ToString = BezeichnungAndOr Then
                            cb.SelectedIndex = k
                            found = True
                        End If
                    Next

                    If found = False Then cb.Text = BezeichnungAndOr

                End If

                i += -1
            Loop

            ' Sets the stored-clause mark again, because the operator and value changes above ran
            ' their handlers and cleared it.
            If filled = True Then
                WhereModified = True
                PictureBox1.Visible = True
            End If

        Catch ex As Exception
        End Try
    End Sub

    Private Sub ComboboxMAParameter_VisibleChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ComboboxMAParameter.VisibleChanged
        ' The delete button follows the list's visibility, which this code sets from whether any
        ' saved set exists.
        Me.btnDeleteSavedParam.Visible = Me.ComboboxMAParameter.Visible
    End Sub

    ''' <summary>
    ''' Deletes the selected set and resets the titles to the tree node's text, an empty second line
    ''' and printing on. It then rebinds the list with nothing selected.
    ''' </summary>
    Private Sub btnDeleteSavedParam_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDeleteSavedParam.Click

        ' On_Load is True only while the list is rebound after the delete.
        If ComboboxMAParameter.SelectedIndex = -1 Then Exit Sub
        On_Load = True

        auswertungen.Delete_Parameter(CInt(ComboboxMAParameter.SelectedValue))

        txtTitel1.Text = TreeAuswertungen.SelectedNode.Text
        txtTitel2.Text = ""
        checkboxprintparam.Checked = True

        If auswertungen.MitarbeiterAuswertungsparameter.Rows.Count > 0 Then

            ComboboxMAParameter.Visible = True

            Try
                ComboboxMAParameter.DataSource = Nothing
                ComboboxMAParameter.DataSource = auswertungen.MitarbeiterAuswertungsparameter
                ComboboxMAParameter.DisplayMember = "Beschreibung"
                ComboboxMAParameter.ValueMember = "Mitarbeiter_AuswertungsparameterNr"
                ' No selection, together with On_Load still True, means the filter controls stay
                ' as they are after the delete.
                ComboboxMAParameter.SelectedIndex = -1
            Catch ex As Exception
            End Try

        Else

            ComboboxMAParameter.Visible = False
        End If
        On_Load = False

    End Sub

    Private Sub AlleKnotenSchliessenToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AlleKnotenSchliessenToolStripMenuItem.Click
        TreeAuswertungen.CollapseAll()
    End Sub

    Private Sub AlleKnotenÖffnenToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AlleKnotenÖffnenToolStripMenuItem.Click
        TreeAuswertungen.ExpandAll()
    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

        ' Shows the current description in frmReportDescription as a modal dialog and disposes it
        ' once it closes.
        Dim f As New frmReportDescription
        f.txtbeschreibung.Text = txtbeschreibung.Text
        f.ShowDialog()
        f.Dispose()

    End Sub

    Private Sub btnEditSQL_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnEditSQL.Click
        Dim f As frmEditWhere

        ' Get_SQLWhere runs only when there is no hand edit, so an edited clause reaches the
        ' editor unchanged.
        If WhereModified = False Then
            Get_SQLWhere()
        End If

        f = New frmEditWhere

        f.sql = SQLWhere

        f.ShowDialog()


        ' Only OK changes state: a non-empty result becomes the hand-edited clause and an empty
        ' one drops the edit. Cancel keeps both SQLWhere and the mark.
        If f.DialogResult = Windows.Forms.DialogResult.OK Then

            If f.sql <> "" Then
                SQLWhere = f.sql
                WhereModified = True
                PictureBox1.Visible = True
            Else
                WhereModified = False
                PictureBox1.Visible = False

            End If

        End If
        f.Dispose()

    End Sub


    ''' <summary>
    ''' In this file only operator and value changes drop the hand-edit mark; parameter and and/or
    ''' changes leave it.
    ''' </summary>
    Private Sub cbop1_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) _
        Handles cbop1.SelectedIndexChanged, cbop2.SelectedIndexChanged, cbop3.SelectedIndexChanged, _
        cbop4.SelectedIndexChanged, cbop5.SelectedIndexChanged, cbop6.SelectedIndexChanged, cbop7.SelectedIndexChanged

        If On_Load = True Then Exit Sub

        WhereModified = False
        PictureBox1.Visible = False

    End Sub

    ''' <summary>
    ''' Handles both list selection and typed text, so any value change made outside a restore drops
    ''' the hand-edit mark.
    ''' </summary>
    Private Sub cbvalue1_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) _
        Handles cbvalue1.SelectedIndexChanged, cbvalue2.SelectedIndexChanged, cbvalue3.SelectedIndexChanged, _
        cbvalue4.SelectedIndexChanged, cbvalue5.SelectedIndexChanged, cbvalue6.SelectedIndexChanged, _
        cbvalue7.SelectedIndexChanged, cbvalue1.TextChanged, cbvalue2.TextChanged, cbvalue3.TextChanged, _
                    cbvalue4.TextChanged, cbvalue5.TextChanged, cbvalue6.TextChanged, cbvalue7.TextChanged
        If On_Load = True Then Exit Sub

        WhereModified = False
        PictureBox1.Visible = False

    End Sub
    ''' <summary>
    ''' Resolves a placeholder token, in any letter case, to date text or to the user name. Most
    ''' date cases format with ToShortDateString, and the year cases use CStr of a DateTime at
    ''' midnight. Any other input, including plain values, gives Nothing.
    ''' </summary>
    Public Function Get_Param1(ByVal inputvalue As String) As String

        Dim strParam As String

        ' variables for Date manipulation
        Dim dtDate As Date
        Dim nDelta As Double
        Dim dtLastWeek As Date
        Dim dtDay As Date

        Select Case UCase(inputvalue)
            ' Weekday with Monday first counts Sunday as 7. On a Wednesday (3) the delta is -3,
            ' giving Sunday, and +1 gives Monday. On a Sunday it gives the Monday six days before.
            Case "@FIRSTOFACTWEEK"
                'Algorithm to Get the first of Act Week Date
                'Get the first of the act week
                nDelta = -1 * Weekday(Now, FirstDayOfWeek.Monday)
                'now add the delta to it, so you'll get back to Sunday
                dtDate = Now.AddDays(nDelta)
                ' Converting to short date text and back into a Date drops the time of day, using
                ' the current culture in both directions.
                dtDay = dtDate.ToShortDateString
                dtDay = dtDay.AddDays(1)

                strParam = dtDay.ToShortDateString

            Case "@LASTOFACTWEEK"
                'Algorithm to Get the last of Act Week Date

                nDelta = -1 * Weekday(Now, FirstDayOfWeek.Monday) + 6
                ' The delta of minus the weekday plus 6 lands on Saturday, and +1 gives Sunday. On
                ' a Wednesday, -3 + 6 = 3 days ahead is Saturday, then Sunday. On a Sunday, -7 + 6
                ' = -1 gives Saturday, so the result is that same Sunday.
                dtDate = Now.AddDays(nDelta)
                dtDay = dtDate.ToShortDateString
                dtDay = dtDay.AddDays(1)

                strParam = dtDay.ToShortDateString

            Case "@FIRSTOFACTMONTH"
                'Algorithm to Get the first of Act Month Date
                dtDate = GetFirstDayOfMonth(Now)
                strParam = dtDate.ToShortDateString

            Case "@LASTOFACTMONTH"

                'Algorithm to Get the last of Act Month Date
                dtDate = GetLastDayOfMonth(Now)
                strParam = dtDate.ToShortDateString

            Case "@FIRSTOFACTQUARTER"
                'Algorithm to Get the first of Act Quarter Date
                dtDate = GetFirstDayOfQuarter(Now)
                strParam = dtDate.ToShortDateString

            Case "@LASTOFACTQUARTER"
                'Algorithm to Get the last of Act Quarter Date
                dtDate = GetLastDayOfQuarter(Now)
                strParam = dtDate.ToShortDateString

            Case "@FIRSTOFACTYEAR"
                ' Algorithm to get the first of the act Year
                strParam = CStr(FirstDayOfYear(Now))

            Case "@LASTOFACTYEAR"
                ' Algorithm to get the last of the act Year
                strParam = CStr(LastDayOfYear(Now))

            Case "@FIRSTOFLASTWEEK"
                'Algorithm to Get the first of Last Week Date

                dtLastWeek = Now.AddDays(-7)

                ' The same week arithmetic as for the current week, applied to the date seven days
                ' back, gives Monday of the previous week.
                nDelta = -1 * Weekday(dtLastWeek, FirstDayOfWeek.Monday)
                'now add the delta to it, so you'll get back to Sunday
                dtDate = dtLastWeek.AddDays(nDelta)
                dtDay = dtDate.ToShortDateString
                dtDay = dtDay.AddDays(1)

                strParam = dtDay.ToShortDateString

            Case "@LASTOFLASTWEEK"
                'Algorithm to Get the last of Last Week Date

                dtLastWeek = Now.AddDays(-7)
                ' Gives the Sunday that ends the previous week, with the same steps as for the
                ' current week.
                nDelta = -1 * Weekday(dtLastWeek, FirstDayOfWeek.Monday) + 6
                dtDate = dtLastWeek.AddDays(nDelta)
                dtDay = dtDate.ToShortDateString
                dtDay = dtDay.AddDays(1)

                strParam = dtDay.ToShortDateString

            Case "@FIRSTOFLASTMONTH"
                'Algorithm to Get the first of Last Month Date
                dtDate = GetFirstDayOfMonth(Now.AddMonths(-1))
                strParam = dtDate.ToShortDateString

            Case "@LASTOFLASTMONTH"

                'Algorithm to Get the last of Last Month Date
                dtDate = GetLastDayOfMonth(Now.AddMonths(-1))
                strParam = dtDate.ToShortDateString

            Case "@FIRSTOFLASTQUARTER"
                'Algorithm to Get the first of Last Quarter Date
                dtDate = GetFirstDayOfQuarter(Now.AddMonths(-3))
                strParam = dtDate.ToShortDateString

            Case "@LASTOFLASTQUARTER"
                'Algorithm to Get the last of Last Quarter Date
                dtDate = GetLastDayOfQuarter(Now.AddMonths(-3))
                strParam = dtDate.ToShortDateString

            Case "@FIRSTOFLASTYEAR"
                ' Algorithm to get the first of the last Year
                strParam = CStr(FirstDayOfYear(Now.AddYears(-1)))

            Case "@LASTOFLASTYEAR"
                ' Algorithm to get the last of the last Year
                strParam = CStr(LastDayOfYear(Now.AddYears(-1)))

                'AKT USER

            Case "@CURRENTUSER"

                strParam = Get_Username()

            Case Else
                Return Nothing
        End Select

        Return strParam

    End Function

    'Returns the first day of the given year in the date time.
    Private Function FirstDayOfYear(ByVal y As DateTime) As DateTime
        Return New DateTime(y.Year, 1, 1)
    End Function

    'Returns the last day of the given year in the date time.
    Private Function LastDayOfYear(ByVal d As DateTime) As DateTime
        ' Goes to January 1 of the next year and steps back one day, giving December 31.
        Dim n As New DateTime(d.Year + 1, 1, 1)
        Return n.AddDays(-1)
    End Function

    Public Shared Function GetFirstDayOfQuarter( _
            ByVal originalDate As DateTime) As DateTime

        ' Adds three months for each completed quarter to January 1. For May, quarter 2, one
        ' quarter is added, giving April 1.
        Dim y As New DateTime(originalDate.Year, 1, 1)

        Return AddQuarters(y, GetQuarter(originalDate) - 1)

    End Function

    Public Shared Function GetLastDayOfQuarter(ByVal originalDate As DateTime) As DateTime
        ' Adds whole quarters through the current one, then subtracts a day. For May, two quarters
        ' from January 1 give July 1, so June 30. In quarter 4 this reaches January 1 of the next
        ' year, so December 31.
        Dim y As New DateTime(originalDate.Year, 1, 1)
        'jump to the next quarter, and subtract a day

        Return AddQuarters(y, GetQuarter(originalDate)).AddDays(-1)

    End Function

    Public Shared Function AddQuarters(ByVal originalDate As DateTime, ByVal quarters As Integer) As DateTime
        Return originalDate.AddMonths(quarters * 3)

    End Function

    Public Shared Function GetQuarter(ByVal fromDate As DateTime) As Integer
        ' Integer division groups months in threes: month 5 gives (4 \ 3) + 1 = 2, and month 12
        ' gives 4.
        Return ((fromDate.Month - 1) \ 3) + 1
    End Function

    Private Function GetFirstDayOfMonth(ByVal dtDate As Date) As Date

        ' Subtracts Day - 1 days, so the time of day from the input is kept, unlike in
        ' GetLastDayOfMonth.
        GetFirstDayOfMonth = dtDate

        ' remove all of the days in the month except the first
        GetFirstDayOfMonth = GetFirstDayOfMonth.AddDays(-(GetFirstDayOfMonth.Day - 1))
    End Function

    Private Function GetLastDayOfMonth(ByVal dtDate As Date) As Date

        ' set return value to the last day of the month
        ' for any date passed in to return the last day of the month

        GetLastDayOfMonth = New DateTime(dtDate.Year, dtDate.Month, 1)
        ' One month after a first is again a first, so subtracting its Day of 1 gives the last
        ' day. For February, March 1 minus one day is February 28 or 29.
        GetLastDayOfMonth = GetLastDayOfMonth.AddMonths(1)
        GetLastDayOfMonth = GetLastDayOfMonth.AddDays(-(GetLastDayOfMonth.Day))

    End Function


#Region "FUNCTIONS For TreeView Search"

    'Suchen
    Private Sub TSBtnSuche_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TSBtnSuche.Click
        ' Init_Search runs before every new search, including one started with Enter in the search
        ' box.
        auswertungen.Init_Search()

        Try
            ' Without a hit, SearchNode returns Nothing and the selection stays as it is.
            Select_Node(auswertungen.SearchNode(TreeAuswertungen, ToolStriptxtSuche.Text))
            ' With no node selected, EnsureVisible is called on Nothing and the empty catch
            ' swallows the exception.
            TreeAuswertungen.SelectedNode.EnsureVisible()
        Catch
        End Try

    End Sub

    Private Sub TSBtnNext_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TSBtnNext.Click
        ' Next, previous, first and last each pass the result of the matching auswertungen call to
        ' Select_Node, so a Nothing result leaves the selection as it is.
        Select_Node(auswertungen.FindNextNode(TreeAuswertungen))
    End Sub
    Private Sub ToolStriptxtSuche_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles ToolStriptxtSuche.KeyDown

        If e.KeyCode = Keys.Enter Then
            ' Enter starts a fresh search, just as the search button does.
            Call TSBtnSuche_Click(sender, e)
        End If
    End Sub

    Private Sub TSBtnPrevious_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TSBtnPrevious.Click
        Select_Node(auswertungen.FindPrevNode(TreeAuswertungen))
    End Sub

    Private Sub TSBtnFirst_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TSBtnFirst.Click
        Select_Node(auswertungen.FindFirst(TreeAuswertungen))
    End Sub

    Private Sub TSBtnLast_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TSBtnLast.Click
        Select_Node(auswertungen.FindLastNode(TreeAuswertungen))
    End Sub

    ''' <summary>
    ''' Selects node in the report tree; Nothing, from a search or a click without a hit, keeps
    ''' the selection.
    ''' </summary>
    Private Sub Select_Node(ByVal node As TreeNode)
        If node IsNot Nothing Then TreeAuswertungen.SelectedNode = node
    End Sub

    Private Sub TSBtnFilterAufheben_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TSBtnFilterAufheben.Click
        ' Clears the search text and resets the search state; the tree and its selection are not
        ' changed here.
        ToolStriptxtSuche.Text = ""
        auswertungen.Init_Search()
    End Sub


#End Region


End Class
