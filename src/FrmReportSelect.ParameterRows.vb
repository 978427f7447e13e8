' Drives the seven rows of parameter combo boxes on the report selection form. Each row is a name
' box (cbparam), an operator box (cbop), a value box (cbvalue) and a join box (cbandor), addressed
' by the row number appended to the prefix. Every step finds its boxes by name through GetControl
' into the shared CtrlList, which is cleared before each lookup. Init_Params places the fixed
' parameters of auswertungen.AuswertungParameter first and opens the next free row, while
' Setup_Fix_Param shows every parameter row as locked with its default value. Picking a name in a
' free row makes the SelectedIndexChanged handler reload that row's operators and values from the
' matching parameter row.
Imports System.Data
Imports CrystalDecisions.Shared
Imports CrystalDecisions.CrystalReports.Engine
Imports System.Data.Odbc
Imports Reporting20.QUAVAREL.Auswertung
Imports XLSLib.XLSDoc

Partial Public Class FrmReportSelect
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' Binds every combo box found under ctrlname to the one table get_rptparam_values returns for
    ''' inhalt, showing column "Bezeichnung" and using "keyvalue" as the selected value.
    ''' </summary>
    Private Sub SetControl_Tabledata(ByVal ctrlname As String, ByVal visible As Boolean, ByVal enabled As Boolean, ByVal inhalt As String)
        Dim Tbl As DataTable = auswertungen.get_rptparam_values(inhalt)
        CtrlList.Clear()
        GetControl(Me, ctrlname, CtrlList, False)
        For Each ctlcombo As ComboBox In CtrlList
            ' An exception on one box is swallowed, so the remaining matched boxes are still
            ' processed.
            Try
                ctlcombo.Items.Clear()
                ctlcombo.Enabled = enabled
                ctlcombo.Visible = visible
                ' DataSource is reset to Nothing first so the new table replaces any earlier
                ' binding.
                ctlcombo.DataSource = Nothing
                ctlcombo.DataSource = Tbl
                ctlcombo.DisplayMember = "Bezeichnung"
                ctlcombo.ValueMember = "keyvalue"
            Catch ex As Exception
            End Try
        Next
    End Sub


    ''' <summary>
    ''' Splits values at ';' and appends each part to the box named name plus int; e.g. "cbvalue",
    ''' 2, "ja;nein" adds "ja" and "nein" to cbvalue2.
    ''' </summary>
    Public Sub Set_Value(ByVal name As String, ByVal int As Integer, ByVal values As String)
        Dim words() As String = values.Split(";"c)
        CtrlList.Clear()
        GetControl(Me, name & int.ToString, CtrlList, False)
        For Each combo As ComboBox In CtrlList
            For Each word As String In words
                combo.Items.Add(word)
            Next
            combo.Enabled = True
            ' Items are appended without clearing, so Items(0) is the box's first item overall; an
            ' empty values string still yields one empty item, so index 0 exists.
            combo.SelectedItem = combo.Items(0)
        Next
    End Sub

    ''' <summary>
    ''' Enables the boxes named name &amp; Int without touching their contents; used to open the
    ''' first free row.
    ''' </summary>
    Public Sub Enable_Combo(ByVal name As String, ByVal Int As Integer)
        CtrlList.Clear()
        GetControl(Me, name & Int.ToString, CtrlList, False)
        For Each combo As ComboBox In CtrlList
            combo.Enabled = True
        Next
    End Sub


    ''' <summary>
    ''' With Initialize_ComboBox False the selection in ComboboxMAParameter is kept; everything else
    ''' is rebuilt from AuswertungParameter.
    ''' </summary>
    Private Sub Init_Params(Optional ByVal Initialize_ComboBox As Boolean = True)
        Dim cnt As Integer
        Dim s As String
        If Initialize_ComboBox = True Then
            ComboboxMAParameter.SelectedIndex = -1
        End If
        'Löschen aller ComboBoxen
        CtrlList.Clear()
        ' The Try keeps one failing box from stopping the reset of the others.
        GetControl(Me, "cb*", CtrlList, False)
        For Each Ctlcombo As ComboBox In CtrlList
            Try
                Ctlcombo.DataSource = Nothing
                Ctlcombo.Items.Clear()
                Ctlcombo.Enabled = False
                Ctlcombo.Text = ""
            Catch ex As Exception

            End Try
        Next

        'Aufbauen erste Zeile Parameter
        For i As Integer = 1 To 6
            ' Join boxes 1 to 6 start visible and enabled; fixed rows with a long default hide
            ' their own join box below.
            SetControl("cbandor" & i.ToString, True, True, "")
        Next

        'ComboBox aufbauen
        cnt = 0
        For Each row As DataRow In auswertungen.AuswertungParameter.Rows
            If row.Item("Fix") = True Then
                ' cnt counts only Fix rows, so fixed parameters fill rows 1, 2, ... consecutively
                ' whatever their position in the table.
                cnt = cnt + 1
                'ComboBox aufbauen
                SetControl("cbparam" & cnt.ToString, True, False, CStr(row.Item("Bezeichnung")))
                ' A fixed row's name and operator are shown but disabled; only the value box
                ' follows the row's editable flag.
                SetControl("cbop" & cnt.ToString, True, False, CStr(row.Item("FixOperator")))
                ' Defaultvalue picks the fill: longer than 3 characters and starting with "@" goes
                ' through Get_Param1, starting with "SP_" in any case binds the procedure result,
                ' anything else is treated as a ';' list. Values of 1 to 3 characters always take
                ' the list path, so "@AB" stays literal.
                If Len(row.Item("defaultvalue")) > 0 Then
                    If Len(row.Item("Defaultvalue")) > 3 Then
                        If (row.Item("defaultvalue").ToString.Substring(0, 1) = "@") Then
                            s = Get_Param1(CStr(row.Item("defaultvalue")))
                            SetControl("cbvalue" & cnt.ToString, True, CBool(row.Item("editable")), s)
                        Else
                            If UCase(row.Item("defaultvalue").ToString.Substring(0, 3)) = "SP_" Then  'Ausführung der Store Prozedur
                                SetControl_Tabledata("cbvalue" & cnt.ToString, True, CBool(row.Item("editable")), CStr(row.Item("defaultvalue")))
                            Else
                                s = CStr(row.Item("defaultvalue"))
                                SetControl("cbvalue" & cnt.ToString, True, CBool(row.Item("editable")), s)
                                Set_Value("cbvalue", cnt, s)
                            End If
                        End If
                        ' Only the longer-than-3 branch hides the row's join box; shorter or empty
                        ' defaults leave it as the first loop set it.
                        SetControl("cbandor" & cnt.ToString, False, False, "")
                    Else
                        s = CStr(row.Item("defaultvalue"))
                        SetControl("cbvalue" & cnt.ToString, True, CBool(row.Item("editable")), s)
                        Set_Value("cbvalue", cnt, s)
                    End If
                Else
                    s = CStr(row.Item("defaultvalue"))
                    SetControl("cbvalue" & cnt.ToString, True, CBool(row.Item("editable")), s)
                    Set_Value("cbvalue", cnt, s)
                End If
            End If
        Next row
        ' x keeps the number of fixed rows because cnt is reused as the loop variable below.
        Dim x As Integer = cnt
        'Löschen aller restlichen ComboBoxen
        For cnt = x + 1 To 7
            CtrlList.Clear()
            GetControl(Me, "cb*" & cnt.ToString, CtrlList, False)
            For Each Ctlcombo As ComboBox In CtrlList
                Try
                    Ctlcombo.DataSource = Nothing
                    Ctlcombo.Items.Clear()
                    Ctlcombo.Enabled = False
                    Ctlcombo.Text = ""
                Catch ex As Exception

                End Try
            Next

        Next


        'comboboxen befuellen
        For cnt = x + 1 To 7
            CtrlList.Clear()
            GetControl(Me, "cbandor" & cnt.ToString, CtrlList, False)
            For Each ctlcombo As ComboBox In CtrlList
                ctlcombo.Items.Clear()
                ctlcombo.Items.Add("und")
                ctlcombo.Items.Add("oder")
            Next

        Next

        'Setzen der Comboboxen
        Enable_Combo("cbparam", x + 1)
        Enable_Combo("cbop", x + 1)
        Enable_Combo("cbvalue", x + 1)
        Enable_Combo("cbandor", x + 1)

        'Füllen der Comboboxen
        For cnt = x + 1 To 7
            CtrlList.Clear()
            GetControl(Me, "cbparam" & cnt.ToString, CtrlList, False)
            For Each ctlcombo As ComboBox In CtrlList
                For Each row As DataRow In auswertungen.AuswertungParameter.Rows
                    If row.Item("Fix") = False Then
                        ctlcombo.Items.Add(row.Item("Bezeichnung"))
                    End If
                Next row
            Next
        Next

    End Sub

    ''' <summary>
    ''' Shows each row of AuswertungParameter, fixed or not, as a locked row, row n taking the n-th
    ''' table row; join boxes and Label6 are hidden because rows are not combined here.
    ''' </summary>
    Private Sub Setup_Fix_Param()
        For cnt As Integer = 1 To 7
            CtrlList.Clear()
            ' cbpa boxes stay hidden; below they carry each row's Param_Name as text.
            GetControl(Me, "cbpa" & cnt.ToString, CtrlList, False)
            For Each Ctlcombo As ComboBox In CtrlList
                Ctlcombo.Visible = False
            Next

        Next
        CtrlList.Clear()
        GetControl(Me, "cbandor*", CtrlList, False)
        For Each Ctlcombo As ComboBox In CtrlList
            Try
                Ctlcombo.DataSource = Nothing
                Ctlcombo.Items.Clear()
                Ctlcombo.Enabled = False
                Ctlcombo.Text = ""
                Ctlcombo.Visible = False
            Catch ex As Exception

            End Try
        Next
        Me.Label6.Visible = False

        Dim count As Integer = 0
        For Each dr As DataRow In auswertungen.AuswertungParameter.Rows

            ' count grows for each table row without checking Fix, so the box number equals the
            ' table position.
            count += 1
            CtrlList.Clear()
            GetControl(Me, "cbparam" & count.ToString, CtrlList, False)
            For Each ctlcombo1 As ComboBox In CtrlList
                ctlcombo1.Enabled = False
                ctlcombo1.Text = CStr(dr.Item("Bezeichnung"))
            Next
            CtrlList.Clear()
            GetControl(Me, "cbop" & count.ToString, CtrlList, False)
            For Each ctlcombo1 As ComboBox In CtrlList
                ctlcombo1.Enabled = False
                ctlcombo1.Text = CStr(dr.Item("FixOperator"))
            Next
            CtrlList.Clear()
            GetControl(Me, "cbpa" & count.ToString, CtrlList, False)
            For Each ctlcombo1 As ComboBox In CtrlList
                ctlcombo1.Enabled = False
                ctlcombo1.Visible = False
                ctlcombo1.Text = CStr(dr.Item("Param_Name"))
            Next

            CtrlList.Clear()
            GetControl(Me, "cbvalue" & count.ToString, CtrlList, False)
            For Each ctlcombo1 As ComboBox In CtrlList

                ' The default is set as text after the value list is filled, so binding the list
                ' does not replace it. Editable alone decides whether the value can be changed.
                If dr.Item("Editable") = False Then ctlcombo1.Enabled = False Else ctlcombo1.Enabled = True
                If dr.Item("Feldbezug").ToString <> "" Then 'Abfüllen der Comboboxen
                    ' An "SP_" prefix binds the procedure result, otherwise Feldbezug is split at
                    ' ';'; an empty Feldbezug leaves the box's items as they were.
                    If UCase(Strings.Left(dr.Item("feldbezug").ToString, 3)) = "SP_" Then  'Ausführung der Store Prozedur
                        Dim tblGlobal As DataTable = auswertungen.get_rptparam_values(CStr(dr.Item("Feldbezug")))
                        ctlcombo1.DataSource = Nothing
                        ctlcombo1.Items.Clear()
                        ctlcombo1.DataSource = tblGlobal
                        ctlcombo1.DisplayMember = "Bezeichnung"
                        ctlcombo1.ValueMember = "KeyValue"
                    ElseIf dr.Item("Feldbezug").ToString <> "" Then 'Aufbauen Values für Combobox Lookup
                        Dim words() As String = dr.Item("Feldbezug").ToString.Split(";"c)
                        ctlcombo1.DataSource = Nothing
                        ctlcombo1.Items.Clear()


                        For Each word As String In words
                            ctlcombo1.Items.Add(word)
                        Next
                    End If
                End If
                ctlcombo1.Text = Set_DefaultValue(CStr(dr.Item("Defaultvalue")))

            Next
        Next dr

    End Sub

    ''' <summary>
    ''' Returns Get_Param1's result for the raw default unchanged.
    ''' </summary>
    Private Function Set_DefaultValue(ByVal Inputvalue As String) As String
        Set_DefaultValue = Get_Param1(Inputvalue)
    End Function

    ''' <summary>
    ''' Shared by all seven name boxes and skipped while On_Load is True; a new name clears
    ''' WhereModified and hides PictureBox1.
    ''' </summary>
    Private Sub cbparam1_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles cbparam7.SelectedIndexChanged, cbparam6.SelectedIndexChanged, cbparam5.SelectedIndexChanged, cbparam4.SelectedIndexChanged, cbparam3.SelectedIndexChanged, cbparam2.SelectedIndexChanged, cbparam1.SelectedIndexChanged
        Dim SN As String
        If On_Load = True Then Exit Sub

        WhereModified = False

        Me.PictureBox1.Visible = False
        ' e.g. "cbparam4" gives "4", which then addresses cbop4 and cbvalue4.
        SN = ParamNr(CStr(sender.name)) 'Holt die Nummer der Box aus Name


        ' dr and splits are not declared here, so the handler overwrites shared fields.
        dr = Findrow(CStr(sender.text)) 'Sucht den Datensatz der zu Text gehört
        'Löschen der power combobox und Ausfüllen mit values aus dataset in dr
        CtrlList.Clear()
        GetControl(Me, "cbop" & SN, CtrlList, False)
        For Each ctlcombo As ComboBox In CtrlList
            ctlcombo.Items.Clear()
            ' The operator list is split at ';' and the first entry preselected; "=;<>" shows "="
            ' and "<>" with "=" selected.
            splits = dr.Item("Operator").ToString.Split(";"c)
            For Each op As String In splits
                ctlcombo.Items.Add(op)
            Next op
            ctlcombo.SelectedIndex = 0
        Next
        ' With an empty Feldbezug the value box keeps its previous items.
        If dr.Item("Feldbezug").ToString <> "" Then 'Abfüllen der Comboboxen
            If UCase(Strings.Left(dr.Item("feldbezug").ToString, 3)) = "SP_" Then  'Ausführung der Store Prozedur
                Dim tblGlobal As DataTable = auswertungen.get_rptparam_values(CStr(dr.Item("Feldbezug")))


                CtrlList.Clear()
                GetControl(Me, "cbvalue" & SN, CtrlList, False)
                For Each ctlcombo As ComboBox In CtrlList
                    ctlcombo.DataSource = Nothing
                    ctlcombo.Items.Clear()
                    ctlcombo.DataSource = tblGlobal
                    ctlcombo.DisplayMember = "Bezeichnung"
                    ctlcombo.ValueMember = "KeyValue"
                Next
            ElseIf dr.Item("Feldbezug").ToString <> "" Then 'Aufbauen Values für Combobox Lookup
                Dim words() As String = dr.Item("Feldbezug").ToString.Split(";"c)
                CtrlList.Clear()
                GetControl(Me, "cbvalue" & SN, CtrlList, False)
                For Each ctlcombo As ComboBox In CtrlList
                    ctlcombo.DataSource = Nothing
                    ctlcombo.Items.Clear()
                    For Each word As String In words
                        ctlcombo.Items.Add(word)
                    Next
                Next
            End If

        End If


    End Sub

    ''' <summary>
    ''' Linear search returning the first row whose Bezeichnung equals key; with duplicates the
    ''' first wins, and without a match the function returns Nothing.
    ''' </summary>
    Private Function Findrow(ByVal key As String) As DataRow
        For Each row As DataRow In auswertungen.AuswertungParameter.Rows
            If row.Item("Bezeichnung") = key Then
                Return row
            End If
        Next row
    End Function

    ''' <summary>
    ''' Returns only the last character, so the numbering works for single-digit box numbers 1 to 7.
    ''' </summary>
    Private Function ParamNr(ByVal s As String) As String
        Return s.Substring(Len(s) - 1, 1)
    End Function

End Class
