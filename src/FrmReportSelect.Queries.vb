Imports Reporting20.QUAVAREL
Imports Reporting20.QUAVAREL.Auswertung
Imports CrystalDecisions.Shared
Imports CrystalDecisions.CrystalReports.Engine
Imports System.Drawing
Imports System.Data.SqlClient
Imports C1.Win.C1TrueDBGrid.util

Partial Public Class FrmReportSelect
    Inherits System.Windows.Forms.Form

#Region "Queries"

    ''' <summary>
    ''' Get_SQLWhere builds the report's WHERE text from seven filter rows (cbparamN, cbopN,
    ''' cbvalueN), which are joined by the connector boxes cbandor1 to cbandor6. It fills two
    ''' collections. ParamCollection holds report parameters, and auswertungen.ParamCollection holds
    ''' readable filter lines. Enabled rows become conditions through get_where. Disabled rows are
    ''' fixed parameters that Set_Fixparameter turns into report parameters.
    ''' </summary>
    Private Sub Get_SQLWhere()


        ' Both collections are cleared so that a repeated call does not pile up entries from the
        ' previous run, because Set_Fixparameter adds to them below.
        ParamCollection.Clear()
        auswertungen.ParamCollection.Clear()

        ' A hand-edited WHERE clause is kept; the rows still give the fixed parameters.
        Dim HandWhere As String = SQLWhere
        ' SQLWhere is rebuilt from empty. The saved copy is put back at the end only when
        ' WhereModified is set.
        SQLWhere = ""

        Dim FullParam As String

        ' A row counts only when parameter, operator and value all have text. VB's And evaluates
        ' all three checks, which only reads Text properties here.
        If cbparam1.Text <> "" And cbop1.Text <> "" And cbvalue1.Text <> "" Then
            ' Disabled rows go to Set_Fixparameter instead of the WHERE text. It appends their
            ' summary to FullParam through its ByRef argument.
            If cbparam1.Enabled = True Then

                auswertungen.ParamCollection.Add(cbparam1.Text & " " & cbop1.Text & " " & cbvalue1.Text)

                FullParam = cbparam1.Text & " " & cbop1.Text & " " & cbvalue1.Text
                ' Row 1 starts the clause. get_where gets the row index, and the empty strings are
                ' passed for its unused field, operator and value arguments.
                SQLWhere = SQLWhere & get_where(1, False, "", "", "", "")
            Else
                Set_Fixparameter(1, FullParam)
            End If
        End If

        If cbparam2.Text <> "" And cbop2.Text <> "" And cbvalue2.Text <> "" Then

            If cbparam2.Enabled = True Then

                ' The connector picks how row 2 joins the clause. Only "und" and "oder" add a
                ' condition. Any other nonempty text adds nothing to SQLWhere, but the row still
                ' goes into the display list and FullParam.
                If cbandor1.Text <> "" Then
                    If cbandor1.Text = "und" Then
                        SQLWhere = SQLWhere & " and " & get_where(2, False, "", "", "", "")
                    End If
                    If cbandor1.Text = "oder" Then
                        SQLWhere = SQLWhere & " or " & get_where(2, False, "", "", "", "")
                    End If

                    auswertungen.ParamCollection.Add(cbandor1.Text & " " & cbparam2.Text & " " & cbop2.Text & " " & cbvalue2.Text)
                    ' The separator "' & Chr(10) & Chr(13) & '" is appended as literal text,
                    ' quotes included. For example, FullParam becomes "A = 1' & Chr(10) & Chr(13)
                    ' & 'und B = 2", which reads as a string expression with a line break between
                    ' the rows.
                    FullParam = FullParam & "' & Chr(10) & Chr(13) & '" & cbandor1.Text & " " & cbparam2.Text & " " & cbop2.Text & " " & cbvalue2.Text

                Else
                    auswertungen.ParamCollection.Add(cbparam2.Text & " " & cbop2.Text & " " & cbvalue2.Text)

                    FullParam = cbparam1.Text & " " & cbop1.Text & " " & cbvalue1.Text
                    ' Without a connector, the row is joined with " and " when a clause already
                    ' exists, or otherwise starts it. For example, with row 1 empty and row 2 "x =
                    ' 5", SQLWhere is row 2's condition alone. FullParam is reset to row 1's text
                    ' here.
                    SQLWhere = SQLWhere & If(SQLWhere <> "", " and ", "") & get_where(2, False, "", "", "", "")
                End If
            Else
                Set_Fixparameter(2, FullParam)
            End If
        End If

        ' Rows 3 to 7 repeat row 2's logic, each using the connector box numbered one lower.
        ' Unlike row 2, their connector and condition are added to FullParam after a plain space,
        ' not the line-break separator.
        If cbparam3.Text <> "" And cbop3.Text <> "" And cbvalue3.Text <> "" Then
            If cbparam3.Enabled = True Then

                If cbandor2.Text <> "" Then
                    If cbandor2.Text = "und" Then
                        SQLWhere = SQLWhere & " and " & get_where(3, False, "", "", "", "")
                    End If
                    If cbandor2.Text = "oder" Then
                        SQLWhere = SQLWhere & " or " & get_where(3, False, "", "", "", "")
                    End If
                    auswertungen.ParamCollection.Add(cbandor2.Text & " " & cbparam3.Text & " " & cbop3.Text & " " & cbvalue3.Text)

                    FullParam = FullParam & " " & cbandor2.Text & " " & cbparam3.Text & " " & cbop3.Text & " " & cbvalue3.Text

                Else
                    auswertungen.ParamCollection.Add(cbparam3.Text & " " & cbop3.Text & " " & cbvalue3.Text)

                    FullParam = cbparam1.Text & " " & cbop1.Text & " " & cbvalue1.Text
                    SQLWhere = SQLWhere & If(SQLWhere <> "", " and ", "") & get_where(3, False, "", "", "", "")
                End If
            Else
                Set_Fixparameter(3, FullParam)
            End If
        End If

        If cbparam4.Text <> "" And cbop4.Text <> "" And cbvalue4.Text <> "" Then
            If cbparam4.Enabled = True Then

                If cbandor3.Text <> "" Then
                    If cbandor3.Text = "und" Then
                        SQLWhere = SQLWhere & " and " & get_where(4, False, "", "", "", "")
                    End If
                    If cbandor3.Text = "oder" Then
                        SQLWhere = SQLWhere & " or " & get_where(4, False, "", "", "", "")
                    End If

                    auswertungen.ParamCollection.Add(cbandor3.Text & " " & cbparam4.Text & " " & cbop4.Text & " " & cbvalue4.Text)
                    FullParam = FullParam & " " & cbandor3.Text & " " & cbparam4.Text & " " & cbop4.Text & " " & cbvalue4.Text
                Else
                    auswertungen.ParamCollection.Add(cbparam4.Text & " " & cbop4.Text & " " & cbvalue4.Text)

                    FullParam = cbparam1.Text & " " & cbop1.Text & " " & cbvalue1.Text
                    SQLWhere = SQLWhere & If(SQLWhere <> "", " and ", "") & get_where(4, False, "", "", "", "")
                End If
            Else
                Set_Fixparameter(4, FullParam)
            End If
        End If

        If cbparam5.Text <> "" And cbop5.Text <> "" And cbvalue5.Text <> "" Then
            If cbparam5.Enabled = True Then

                If cbandor4.Text <> "" Then
                    If cbandor4.Text = "und" Then
                        SQLWhere = SQLWhere & " and " & get_where(5, False, "", "", "", "")
                    End If
                    If cbandor4.Text = "oder" Then
                        SQLWhere = SQLWhere & " or " & get_where(5, False, "", "", "", "")
                    End If
                    auswertungen.ParamCollection.Add(cbandor4.Text & " " & cbparam5.Text & " " & cbop5.Text & " " & cbvalue5.Text)

                    FullParam = FullParam & " " & cbandor4.Text & " " & cbparam5.Text & " " & cbop5.Text & " " & cbvalue5.Text
                Else
                    auswertungen.ParamCollection.Add(cbparam5.Text & " " & cbop5.Text & " " & cbvalue5.Text)

                    FullParam = cbparam1.Text & " " & cbop1.Text & " " & cbvalue1.Text
                    SQLWhere = SQLWhere & If(SQLWhere <> "", " and ", "") & get_where(5, False, "", "", "", "")
                End If
            Else
                Set_Fixparameter(5, FullParam)
            End If
        End If

        If cbparam6.Text <> "" And cbop6.Text <> "" And cbvalue6.Text <> "" Then
            If cbparam6.Enabled = True Then

                If cbandor5.Text <> "" Then
                    If cbandor5.Text = "und" Then
                        SQLWhere = SQLWhere & " and " & get_where(6, False, "", "", "", "")
                    End If
                    If cbandor5.Text = "oder" Then
                        SQLWhere = SQLWhere & " or " & get_where(6, False, "", "", "", "")
                    End If
                    auswertungen.ParamCollection.Add(cbandor5.Text & " " & cbparam6.Text & " " & cbop6.Text & " " & cbvalue6.Text)

                    FullParam = FullParam & " " & cbandor5.Text & " " & cbparam6.Text & " " & cbop6.Text & " " & cbvalue6.Text
                Else
                    auswertungen.ParamCollection.Add(cbparam6.Text & " " & cbop6.Text & " " & cbvalue6.Text)

                    FullParam = cbparam1.Text & " " & cbop1.Text & " " & cbvalue1.Text
                    SQLWhere = SQLWhere & If(SQLWhere <> "", " and ", "") & get_where(6, False, "", "", "", "")
                End If
            Else
                Set_Fixparameter(6, FullParam)
            End If
        End If

        If cbparam7.Text <> "" And cbop7.Text <> "" And cbvalue7.Text <> "" Then
            If cbparam7.Enabled = True Then

                If cbandor6.Text <> "" Then
                    If cbandor6.Text = "und" Then
                        SQLWhere = SQLWhere & " and " & get_where(7, False, "", "", "", "")
                    End If
                    If cbandor6.Text = "oder" Then
                        SQLWhere = SQLWhere & " or " & get_where(7, False, "", "", "", "")
                    End If
                    auswertungen.ParamCollection.Add(cbandor6.Text & " " & cbparam7.Text & " " & cbop7.Text & " " & cbvalue7.Text)

                    FullParam = FullParam & " " & cbandor6.Text & " " & cbparam7.Text & " " & cbop7.Text & " " & cbvalue7.Text
                Else
                    auswertungen.ParamCollection.Add(cbparam7.Text & " " & cbop7.Text & " " & cbvalue7.Text)

                    FullParam = cbparam1.Text & " " & cbop1.Text & " " & cbvalue1.Text
                    SQLWhere = SQLWhere & If(SQLWhere <> "", " and ", "") & get_where(7, False, "", "", "", "")
                End If
            Else
                Set_Fixparameter(7, FullParam)
            End If
        End If

        ' When "(CurrentUser)" is found past the first character of the stored report SQL, the
        ' clause is limited to the current user's rows. The existing clause is wrapped in
        ' parentheses so that an "or" inside it cannot bypass the ForUserID condition. Single
        ' quotes in the user name are doubled for the SQL literal.
        If auswertungen.Auswertung.sSQL.ToString.IndexOf("(CurrentUser)") > 0 Then
            CurrentUser = Get_Username()
            If SQLWhere = "" Then
                SQLWhere = " ForUserID='" & Replace(Get_Username(), "'", "''") & "'"
            Else
                SQLWhere = "(" & SQLWhere & ") AND ForUserID='" & Replace(Get_Username(), "'", "''") & "'"
            End If
        End If

        ' A hand-edited clause replaces everything built above, including the user condition. The
        ' fixed parameters added by Set_Fixparameter stay in ParamCollection.
        If WhereModified Then SQLWhere = HandWhere

        ' Set SQLWhere on rpt
        If SQLWhere <> "" Then

            ' VB Collection.Add takes (Item, Key, Before). Passing Before = 1 puts "@sqlwhere"
            ' ahead of the fixed parameters, so it is always the first entry.
            If ParamCollection.Count > 0 Then
                ParamCollection.Add(New Auswertung.RptParams("@sqlwhere", SQLWhere), , 1)
            Else
                ParamCollection.Add(New Auswertung.RptParams("@sqlwhere", SQLWhere))
            End If

        End If


        ' The accumulated readable summary is handed to auswertungen, including any text
        ' Set_Fixparameter appended.
        auswertungen.FullParam = FullParam

    End Sub

    ''' <summary>
    ''' Set_Fixparameter reads row Itemnr's combo boxes by name and matches the parameter text
    ''' against the "bezeichnung" column of AuswertungParameter. For each matching definition it
    ''' adds a report parameter to ParamCollection and a display line to
    ''' auswertungen.ParamCollection. For non-DATEPART types it also extends s.
    ''' </summary>
    Private Sub Set_Fixparameter(ByVal Itemnr As Integer, ByRef s As String)

        Dim cbparam As String
        Dim cbop As String
        Dim cbvalue As String = ""
        Dim sqlvalue As String

        CtrlList.Clear()
        ' CtrlList is shared, so it is cleared before each lookup. If several controls match the
        ' name, the text of the last one wins.
        GetControl(Me, "cbparam" & Itemnr.ToString, CtrlList, False)
        For Each Item As ComboBox In CtrlList
            cbparam = Item.Text
        Next

        CtrlList.Clear()
        GetControl(Me, "cbop" & Itemnr.ToString, CtrlList, False)
        For Each Item As ComboBox In CtrlList
            cbop = Item.Text
        Next

        Dim useSelectedValue As Boolean = False

        ' Parameters typed "INT;VARCHAR" (compared case-insensitively) pass the combo's
        ' SelectedValue to SQL while showing its Text. For example, the list shows a name but
        ' sends its id.
        For Each row As DataRow In auswertungen.AuswertungParameter.Rows
            If row("bezeichnung") = cbparam Then
                If UCase(row("Paramtype")) = "INT;VARCHAR" Then
                    useSelectedValue = True
                End If
            End If
        Next

        CtrlList.Clear()
        GetControl(Me, "cbvalue" & Itemnr.ToString, CtrlList, False)
        For Each Item As ComboBox In CtrlList
            If useSelectedValue = True Then
                sqlvalue = Item.SelectedValue
                cbvalue = Item.Text
            Else
                sqlvalue = Item.Text
                cbvalue = Item.Text
            End If
        Next


        For Each row As DataRow In auswertungen.AuswertungParameter.Rows
            If row("bezeichnung") = cbparam Then
                ' get_where_fix receives -1 and True, so the condition is built from the
                ' definition's DBfeldname, Operator and paramtype plus the chosen value, rather
                ' than from a form row.
                Dim sValue As String = get_where_fix(-1, True, row("DBfeldname"), row("Operator"), sqlvalue, row("paramtype"))

                ' DATEPART definitions feed two report parameters whose names come from param_name
                ' split on ";". For example, "a;b" gives a and b, which receive the form fields
                ' paramvalue1 and paramvalue2 instead of sValue. They are not added to s.
                If UCase(row("Paramtype")) = "DATEPART" Then

                    Dim paramNames() As String = row("param_name").ToString.Split(";")

                    ParamCollection.Add(New Auswertung.RptParams(paramNames(0), paramvalue1))
                    ParamCollection.Add(New Auswertung.RptParams(paramNames(1), paramvalue2))
                    auswertungen.ParamCollection.Add(cbparam & " " & cbop & " " & sqlvalue)


                Else

                    ParamCollection.Add(New Auswertung.RptParams(row("Param_Name"), sValue))
                    auswertungen.ParamCollection.Add(" " & row("Bezeichnung").ToString & " " & cbop & " " & cbvalue)

                    ' Fixed parameters are always shown joined with "und" in the summary, behind
                    ' the same literal line-break text used for row 2.
                    s = s & "' & Chr(10) & Chr(13) & 'und " & row("Bezeichnung").ToString & " " & cbop & " " & cbvalue
                End If
            End If
        Next

    End Sub

#End Region

End Class
