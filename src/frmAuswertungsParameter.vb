''' <summary>
''' Dialog that lets the user build an SQL WHERE filter from up to five rows of parameter, operator
''' and value combo boxes. A DataTable describes the rows: for each parameter it gives the
''' Bezeichnung, the allowed operators, the value source, the database field and the type. Controls
''' are found by name through GetControl, and the last digit of a sender's name selects which row a
''' handler works on. Load resets everything and enables only row 1. Choosing a parameter fills that
''' row's operator and value lists, and ticking a row's and/or box enables the next row. The build
''' button turns each active row into a condition through get_where, stores the joined text in
''' SQLWhere and closes the dialog with OK.
''' </summary>
Public Class frmAuswertungsParameter
    ''' <summary>
    ''' Scratch list shared by every name lookup; each lookup clears it first, and callers read l(0)
    ''' right after GetControl fills it.
    ''' </summary>
    Private l As New List(Of Control)
    ''' <summary>
    ''' Last mouse position over the form in client coordinates; it is Friend, so other code in the
    ''' assembly can read it.
    ''' </summary>
    Friend selectPoint As New Point
    Private m_sqlwhere As String

    ''' <summary>
    ''' Read by the caller after the dialog returns OK; it is empty when row 1 had no value.
    ''' </summary>
    Public Property SQLWhere() As String
        Get
            Return m_sqlwhere
        End Get
        Set(ByVal value As String)
            m_sqlwhere = value
        End Set
    End Property

    ''' <summary>
    ''' Parameter definitions; handlers look rows up here by their Bezeichnung column.
    ''' </summary>
    Dim parameter As DataTable


    ''' <summary>
    ''' This constructor leaves parameter unset, but the Load handler iterates its rows, so callers
    ''' need the DataTable constructor.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Only the table reference is kept, so the form sees later changes made to the same table.
    ''' </summary>
    Public Sub New(ByRef Params As DataTable)
        MyBase.New()

        InitializeComponent()
        parameter = Params
    End Sub
    Private Sub frmAuswertungsParameter_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        init_params()

    End Sub


    ''' <summary>
    ''' Resets the form to its start state. DataSource is cleared before Items.Clear because the
    ''' items of a bound ComboBox cannot be modified, and any failure while clearing is ignored.
    ''' </summary>
    Private Sub init_params()
        l.Clear()
        GetControl(Me, "cbox*", l)
        For Each con As CheckBox In l
            con.Checked = False
        Next

        l.Clear()
        GetControl(Me, "cbp*", l)
        For Each con As ComboBox In l
            Try
                con.DataSource = Nothing
                con.Items.Clear()
            Catch ex As Exception

            End Try
        Next

        l.Clear()
        GetControl(Me, "cbl*", l)
        For Each con As ComboBox In l
            Try
                con.DataSource = Nothing
                con.Items.Clear()
            Catch ex As Exception

            End Try
        Next

        l.Clear()
        GetControl(Me, "cbv*", l)
        For Each con As ComboBox In l
            Try
                con.DataSource = Nothing
                con.Items.Clear()
            Catch ex As Exception

            End Try
        Next

        l.Clear()
        ' "cb*" matches every name starting with cb, so the check boxes and combos of all rows are
        ' disabled before row 1 is enabled again.
        GetControl(Me, "cb*", l)
        For Each con As Control In l
            con.Enabled = False
        Next

        cboxand1.Enabled = True
        cboxor1.Enabled = True
        cbparam1.Enabled = True
        cbop1.Enabled = True
        cbvalue1.Enabled = True


        ' All five parameter lists get the same entries, in table row order.
        For Each row As DataRow In parameter.Rows
            cbparam1.Items.Add(row("Bezeichnung"))
            cbparam2.Items.Add(row("Bezeichnung"))
            cbparam3.Items.Add(row("Bezeichnung"))
            cbparam4.Items.Add(row("Bezeichnung"))
            cbparam5.Items.Add(row("Bezeichnung"))
        Next
    End Sub

    ''' <summary>
    ''' Example: for cbparam3 the digit is "3", so cbop3 gets the chosen row's Operator list.
    ''' "=;&lt;&gt;;&gt;" gives three entries with "=" selected. A Feldbezug starting with SP_ in
    ''' any case names a stored procedure whose result is bound to cbvalue3, showing Bezeichnung and
    ''' using KeyValue as the value. Any other non-empty Feldbezug is split on semicolons into fixed
    ''' entries. An empty Feldbezug leaves the value box unchanged.
    ''' </summary>
    Private Sub cbparam1_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cbparam5.SelectedIndexChanged, cbparam4.SelectedIndexChanged, cbparam3.SelectedIndexChanged, cbparam2.SelectedIndexChanged, cbparam1.SelectedIndexChanged
        Dim str As String
        Dim par As String = CType(sender.name, String)
        par = par.Substring(Len(par) - 1, 1)
        str = "cbop" & par
        Dim key As String
        Dim row As DataRow
        key = CType(sender.text, String)
        row = Findrow(key)
        l.Clear()
        GetControl(Me, str, l)
        Dim s As String
        For Each comp As ComboBox In l
            comp.Items.Clear()
            Dim seps() = row.Item("Operator").ToString.Split(";")
            For Each s In seps
                comp.Items.Add(s)
            Next
            comp.SelectedIndex = 0
        Next

        If row("Feldbezug").ToString <> "" Then
            If UCase(Strings.Left(row("feldbezug").ToString, 3)) = "SP_" Then
                Dim dt As DataTable = get_rptparam_values(CType(row("Feldbezug"), String))
                str = "cbvalue" & par
                l.Clear()
                GetControl(Me, str, l)
                For Each comp As ComboBox In l
                    comp.DataSource = Nothing
                    comp.Items.Clear()
                    comp.DataSource = dt
                    comp.DisplayMember = "Bezeichnung"
                    comp.ValueMember = "KeyValue"
                Next
            Else
                If row("Feldbezug").ToString <> "" Then
                    Dim seps() = row("Feldbezug").ToString.Split(";")
                    str = "cbvalue" & par
                    l.Clear()
                    GetControl(Me, str, l)
                    For Each comp As ComboBox In l
                        comp.DataSource = Nothing
                        comp.Items.Clear()
                        For Each s In seps
                            comp.Items.Add(s)
                        Next
                    Next
                End If
            End If
        End If

    End Sub
    ''' <summary>
    ''' Linear scan that returns the first row whose Bezeichnung equals key; when no row matches,
    ''' the function ends without Return and so yields Nothing.
    ''' </summary>
    Private Function Findrow(ByVal key As String) As DataRow
        Dim row As DataRow
        For Each row In parameter.Rows
            If row.Item("Bezeichnung") = key Then
                Return row
            End If
        Next
    End Function

    ''' <summary>
    ''' Runs the named stored procedure with no parameters on the shared connection; Fill opens and
    ''' closes a closed connection by itself. Errors are rethrown with the procedure name added and
    ''' the original kept as the inner exception. The Finally disposal runs after the table is
    ''' returned.
    ''' </summary>
    Private Function get_rptparam_values(ByVal sp As String) As DataTable
        Dim cmd As New SqlClient.SqlCommand
        Dim dt As New DataTable
        Dim da As New SqlClient.SqlDataAdapter(cmd)
        cmd.CommandText = sp
        cmd.CommandType = CommandType.StoredProcedure
        cmd.Connection = conn.scoDBConnection

        Try
            da.Fill(dt)

            Return dt
        Catch ex As Exception
            Throw New Exception("frmAuswertung::" & cmd.CommandText & "::Error occured." & ex.Message, ex)
        Finally
            cmd.Dispose()
            da.Dispose()
        End Try
    End Function
    ''' <summary>
    ''' Recursive name search over the control tree, matched case-insensitively. A leading star
    ''' matches the end of the name, a trailing star its start, and otherwise the whole name must
    ''' match. Names shorter than the pattern, star included, are skipped. Matches are appended to
    ''' L, which is not cleared here, and the result is True whenever L holds anything afterwards.
    ''' </summary>
    Private Function GetControl(ByVal BaseControl As Control, ByVal Key As String, ByRef L As List(Of Control), Optional ByVal ReturnAtFirstElement As Boolean = False) As Boolean
        If L Is Nothing Then L = New List(Of Control)
        Dim bControlExists As Boolean = False
        Dim bFirstElemExists As Boolean = False

        If Not Key Is Nothing Then Key = Key.ToLower

        If BaseControl.HasChildren Then
            For Each con As Control In BaseControl.Controls
                bFirstElemExists = False

                If Key Is Nothing Then
                    bFirstElemExists = True
                Else
                    If con.Name.Length >= Key.Length Then
                        Key = Key.ToLower
                        If Key.StartsWith("*") Then
                            ' Ende des Namen
                            If Key.Substring(1) = con.Name.ToLower.Substring(con.Name.Length - (Key.Length - 1), Key.Length - 1) Then bFirstElemExists = True
                        ElseIf Key.EndsWith("*") Then
                            ' Anfang des Namen
                            If Key.Substring(0, Key.Length - 1) = con.Name.ToLower.Substring(0, Key.Length - 1) Then bFirstElemExists = True
                        Else
                            ' genau dieser Name
                            If Key = con.Name.ToLower Then bFirstElemExists = True
                        End If
                    End If
                End If

                ' Children are searched whether or not their parent matched. Once
                ' ReturnAtFirstElement has produced a match, later siblings are still checked but
                ' not searched into. Recursive calls use the default of False.
                If bFirstElemExists Then
                    L.Add(con)
                    If ReturnAtFirstElement Then bControlExists = True
                End If

                'Rekursiv alle Unterlemente abarbeiten
                If Not bControlExists Then GetControl(con, Key, L)
            Next
        End If

        If (L.Count - 1) > -1 Then Return True Else Return False
    End Function

    ''' <summary>
    ''' Example: checking cboxor2 unchecks cboxand2 and enables cbparam3, cbop3, cbvalue3, cboxand3
    ''' and cboxor3. IndexOf &gt; 0 works because "and" follows the "cbox" prefix. The next row is
    ''' enabled both when the box is checked and when it is cleared.
    ''' </summary>
    Private Sub cboxand1_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboxor4.CheckedChanged, cboxor3.CheckedChanged, cboxor2.CheckedChanged, cboxor1.CheckedChanged, cboxand4.CheckedChanged, cboxand3.CheckedChanged, cboxand2.CheckedChanged, cboxand1.CheckedChanged
        Dim nr As String = CType(sender.name, String)
        l.Clear()
        nr = nr.Substring(Len(nr) - 1, 1)
        Dim ctrltoReset As String = ""
        If sender.name.ToString.IndexOf("and") > 0 Then
            ctrltoReset = "cboxor" & nr
        Else
            ctrltoReset = "cboxand" & nr
        End If
        GetControl(Me, ctrltoReset, l)
        ' Only a box that is checked clears its partner, so the partner's own handler does not
        ' clear it back.
        For Each con As CheckBox In l
            If sender.Checked Then con.Checked = False
        Next
        ' nr holds the digit as text; adding 1 turns it into a number and back into text, so "2"
        ' becomes "3".
        nr = nr + 1
        ctrltoReset = "cbparam" & nr
        l.Clear()
        GetControl(Me, ctrltoReset, l)
        For Each con As ComboBox In l
            con.Enabled = True
        Next
        ctrltoReset = "cbop" & nr
        l.Clear()
        GetControl(Me, ctrltoReset, l)
        For Each con As ComboBox In l
            con.Enabled = True
        Next
        ctrltoReset = "cbvalue" & nr
        l.Clear()
        GetControl(Me, ctrltoReset, l)
        For Each con As ComboBox In l
            con.Enabled = True
        Next

        ctrltoReset = "cboxand" & nr
        l.Clear()
        GetControl(Me, ctrltoReset, l)
        For Each con As CheckBox In l
            con.Enabled = True
        Next

        ctrltoReset = "cboxor" & nr
        l.Clear()
        GetControl(Me, ctrltoReset, l)
        For Each con As CheckBox In l
            con.Enabled = True
        Next

    End Sub

    ''' <summary>
    ''' An empty first value produces an empty filter. Otherwise the rows are appended in fixed
    ''' order, each joined to the one before it by that row's and/or box. No parentheses are added,
    ''' so the database's usual precedence of AND before OR groups them. Example: row 1 with or and
    ''' row 2 with and give c1 or c2 and c3, read as c1 or (c2 and c3).
    ''' </summary>
    Private Sub btnAufbereiten_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAufbereiten.Click
        Dim whereText As String = ""
        If cbvalue1.Text = "" Then
            SQLWhere = ""
            Me.DialogResult = Windows.Forms.DialogResult.OK
            Me.Close()
        Else
            whereText = whereText & get_where(1)
            If cboxand1.Checked Then whereText = whereText & " and " & get_where(2)
            If cboxor1.Checked Then whereText = whereText & " or " & get_where(2)
            If cboxand2.Checked Then whereText = whereText & " and " & get_where(3)
            If cboxor2.Checked Then whereText = whereText & " or " & get_where(3)
            If cboxand3.Checked Then whereText = whereText & " and " & get_where(4)
            If cboxor3.Checked Then whereText = whereText & " or " & get_where(4)
            If cboxand4.Checked Then whereText = whereText & " and " & get_where(5)
            If cboxor4.Checked Then whereText = whereText & " or " & get_where(5)
            SQLWhere = whereText
            Me.DialogResult = Windows.Forms.DialogResult.OK
            Me.Close()
        End If

    End Sub
    'cbparam1 - Parameter, cbop1 - Operator, cbvalue1 - Wert
    Private Function get_where(ByVal nr As Integer) As String
        ' Builds one condition from row nr. When dbfeldname holds two semicolon-separated fields,
        ' a value picked from the list uses the first field and type with the item's
        ' SelectedValue. Typed text uses the second field and type, and with a single field that
        ' field serves both cases. Example: dbfeldname "Nr;Name", Paramtype "INT;VARCHAR" and
        ' operator "=" give Nr = 42 for an item keyed 42, and Name = 'Ab''c' for the typed text
        ' Ab'c.
        Dim ctrlName As String
        Dim cbp As ComboBox
        Dim cbo As ComboBox
        Dim cbv As ComboBox
        Dim row As DataRow
        Dim opr As String
        Dim dbfeld As String
        Dim wert As String = ""
        l.Clear()
        ctrlName = "cbparam" & Trim(Str(nr))
        GetControl(Me, ctrlName, l)
        cbp = CType(l(0), ComboBox)

        l.Clear()
        ctrlName = "cbop" & Trim(Str(nr))
        GetControl(Me, ctrlName, l)
        cbo = CType(l(0), ComboBox)

        l.Clear()
        ctrlName = "cbvalue" & Trim(Str(nr))
        GetControl(Me, ctrlName, l)
        cbv = CType(l(0), ComboBox)


        row = Findrow(cbp.Text)
        opr = GetOperator(row, cbo.Text)
        Dim paramtype As String = ""
        Dim paramtypes() As String = row("Paramtype").ToString.Split(";")
        Dim dbfelder() As String = row("dbfeldname").ToString.Split(";")
        If dbfelder.Length > 1 And cbv.SelectedIndex > -1 Then
            wert = CType(cbv.SelectedValue, String)

            dbfeld = dbfelder(0)
            paramtype = paramtypes(0)

        Else
            wert = cbv.Text
            If dbfelder.Length > 1 Then
                dbfeld = dbfelder(1)
                paramtype = paramtypes(1)
            Else
                dbfeld = dbfelder(0)
                paramtype = paramtypes(0)

            End If

        End If

        ' String values have embedded quotes doubled. Integers are parsed with the invariant
        ' culture, so "007" becomes 7, and text that fails to parse is quoted like a string. DATUM
        ' appends midnight to the value as typed. DATUM+1 parses the value, adds one day and
        ' writes it as dd.MM.yyyy. BOOLEAN maps TRUE or JA, in any case, to 1 and anything else to
        ' 0.
        Select Case UCase(paramtype)
            Case "VARCHAR", "STRING", "CHAR"
                Return dbfeld & " " & opr & " '" & Replace(wert, "'", "''") & "'"
            Case "INTEGER", "INT"
                Dim n As Long
                If Long.TryParse(wert, Globalization.NumberStyles.Integer, Globalization.CultureInfo.InvariantCulture, n) Then
                    Return dbfeld & " " & opr & " " & n.ToString(Globalization.CultureInfo.InvariantCulture)
                End If
                Return dbfeld & " " & opr & " '" & Replace(wert, "'", "''") & "'"
            Case "DATUM"
                Return dbfeld & " " & opr & " '" & Replace(wert, "'", "''") & " 00:00:00'"
            Case "DATUM+1"
                Dim d As Date = CType(wert, Date)
                d = DateAdd(DateInterval.Day, 1, d)
                wert = d.ToString("dd.MM.yyyy")
                Return dbfeld & " " & opr & " '" & wert & " 00:00:00'"
            Case "BOOLEAN"
                If UCase(wert) = "TRUE" Or UCase(wert) = "JA" Then
                    Return dbfeld & " " & opr & " 1"
                Else
                    Return dbfeld & " " & opr & " 0"
                End If

            Case Else
        End Select

    End Function

    ''' <summary>
    ''' Compares the trimmed text case-insensitively with the row's Operator entries and returns the
    ''' matching entry as stored, so only listed operators reach the SQL text. A Nothing text counts
    ''' as empty, and a text with no match raises ArgumentException.
    ''' </summary>
    Private Function GetOperator(ByVal row As DataRow, ByVal text As String) As String
        Dim t As String = If(text, "").Trim
        For Each s As String In row("Operator").ToString.Split(";"c)
            If String.Equals(s.Trim, t, StringComparison.OrdinalIgnoreCase) Then Return s
        Next
        Throw New ArgumentException("Operator '" & text & "' ist für diesen Parameter nicht zulässig.")
    End Function

    ''' <summary>
    ''' For a parameter whose Paramtype is Datum, opening the value list shows a calendar dialog
    ''' below the combo box. On OK, the string form of the chosen date becomes the value text. Any
    ''' exception is swallowed, so the drop-down still opens.
    ''' </summary>
    Private Sub cbvalue1_DropDown(ByVal sender As Object, ByVal e As System.EventArgs) Handles cbvalue5.DropDown, cbvalue4.DropDown, cbvalue3.DropDown, cbvalue2.DropDown, cbvalue1.DropDown
        Try
            Dim par As String = CType(sender.name, String)
            par = par.Substring(Len(par) - 1, 1)

            Dim i_par As Integer = CType(par, Integer)
            Dim cbp As ComboBox
            Dim cbv As ComboBox
            Dim ctrlName As String
            ctrlName = "cbparam" & Trim(Str(i_par))
            l.Clear()
            GetControl(Me, ctrlName, l)
            cbp = CType(l(0), ComboBox)
            ctrlName = "cbvalue" & Trim(Str(i_par))
            l.Clear()
            GetControl(Me, ctrlName, l)
            cbv = CType(l(0), ComboBox)

            Dim row As DataRow
            row = Findrow(cbp.Text)
            ' A type such as DATUM+1, or a semicolon pair of types, does not equal Datum and gets
            ' no calendar.
            If row("Paramtype") = "Datum" Then
                Dim clnd As New frmCalendar
                clnd.Top = cbv.Top + cbv.Height
                clnd.Left = cbv.Left + cbv.Width - 10
                clnd.ShowDialog()

                If clnd.DialogResult = Windows.Forms.DialogResult.OK Then
                    l.Clear()
                    ctrlName = "cbvalue" & Trim(Str(i_par))
                    l.Clear()
                    GetControl(Me, ctrlName, l)
                    cbv = CType(l(0), ComboBox)
                    cbv.Text = CType(clnd.MonthCalendar1.SelectionRange.Start.Date, String)
                End If

            End If


        Catch ex As Exception
        End Try
    End Sub

    Private Sub cbvalue1_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cbvalue1.SelectedIndexChanged

    End Sub

    ''' <summary>
    ''' Fires only while the pointer is over the form's own surface, not over its child controls.
    ''' </summary>
    Private Sub frmAuswertungsParameter_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyBase.MouseMove
        selectPoint.Y = e.Y
        selectPoint.X = e.X
    End Sub
End Class
