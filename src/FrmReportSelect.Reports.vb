' Runs the report-selection form: it loads the report tree, and when a node is selected it loads
' that report's definition and enables only the outputs and parameter groups that report supports.
' Both output buttons follow one path. Get_SQLWhere builds the WHERE clause,
' auswertungen.Get_Auswertungsdaten runs the stored SQL with ParamCollection, and the result opens
' either in a grid window (frmAuswertung) or a report window (frmcrreporting) under the same MDI
' parent. When bTXP_Auswertung is set, the TXP helpers take over and pass True as a third
' argument. GetControl and SetControl find and reset controls by wildcard name.
Imports System.Data.SqlClient
Imports System.Security.Principal
Imports Reporting20.QUAVAREL.VV.Utils
Imports Reporting20.QUAVAREL.DB.DBAccess


Partial Public Class FrmReportSelect : Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' There is no Handles clause here; the menu item and toolbar button below route to this
    ''' handler.
    ''' </summary>
    Private Sub btnAbbruch_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Me.Close()
    End Sub

    Private Sub BeendenToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BeendenToolStripMenuItem.Click
        Call Me.btnAbbruch_Click(sender, e)
    End Sub

    Private Sub TSBtnQuit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TSBtnQuit.Click
        Call Me.btnAbbruch_Click(sender, e)
    End Sub

    Private Function Get_Username() As String

        Dim user As String
        user = ouser.Identity.Name
        Get_Username = user.Substring(user.IndexOf("\") + 1)
    End Function

    Private Sub FrmReportSelect_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Try
            Try
                ' Tooltip errors are swallowed on their own so the tree still loads.
                tt.Set_ToolTips(Me)
            Catch

            End Try

            Call auswertungen.Get_Auswertungen(TreeAuswertungen)

            TreeAuswertungen.CollapseAll()
            ' Selecting the first node raises AfterSelect, which loads that report. If the tree is
            ' empty, Item(0) throws, the outer Catch swallows it, and form security is not
            ' applied.
            TreeAuswertungen.SelectedNode = TreeAuswertungen.Nodes.Item(0)

            ' Security runs after AfterSelect has set the enabled states, so it has the last word
            ' on them.
            sec.Set_Form_Security(Me)

        Catch
        End Try

    End Sub

    Private Sub btnAufbereiten_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAufbereitenCSV.Click

        Cursor = Cursors.WaitCursor

        If auswertungen.Auswertung.bTXP_Auswertung.Value Then

            Call TXP_Auswertung()
            Cursor = Cursors.Default

        Else

            ' If the WHERE clause was changed, Get_SQLWhere keeps it and does not rebuild it from the
            ' parameters.
            Call Get_SQLWhere()

            ' With no third argument, the data is fetched the same way as the TXP path except for
            ' the True flag that path passes.
            Auswertungsdaten = auswertungen.Get_Auswertungsdaten(auswertungen.Auswertung.sSQL.Value, ParamCollection)


            Dim newfrmAuswertung As New frmAuswertung(TreeAuswertungen.SelectedNode.Text, Auswertungsdaten)
            newfrmAuswertung.MdiParent = Me.MdiParent

            ' The cursor is restored before Show, so it is not left waiting while the new window
            ' opens.
            Cursor = Cursors.Default

            newfrmAuswertung.Show()

        End If

    End Sub

    Private Sub BtnAufbereitenCR_Click(sender As Object, e As EventArgs) Handles BtnAufbereitenCR.Click

        Cursor = Cursors.WaitCursor

        ' The titles are copied into auswertungen before branching, so both the TXP path and the
        ' normal path see them; frmcrreporting receives the whole auswertungen object.
        auswertungen.TitelZeile1 = txtTitel1.Text
        auswertungen.TitelZeile2 = txtTitel2.Text

        If auswertungen.Auswertung.bTXP_Auswertung.Value Then


            Call TXP_AuswertungCR()
            Cursor = Cursors.Default

        Else

            Call Get_SQLWhere()

            Auswertungsdaten = auswertungen.Get_Auswertungsdaten(auswertungen.Auswertung.sSQL.Value, ParamCollection)
            ' Passes the report number, the shared auswertungen object, the print-parameters
            ' checkbox state and CurrentUser.
            Dim newfrmAuswertung As New frmcrreporting(Auswertungsdaten, auswertungen.Auswertung.iAuswertungNr.Value, auswertungen, checkboxprintparam.Checked, CurrentUser)

            newfrmAuswertung.Text = "Auswertung " & TreeAuswertungen.SelectedNode.Text
            newfrmAuswertung.MdiParent = Me.MdiParent

            Cursor = Cursors.Default

            newfrmAuswertung.Show()

        End If

    End Sub



    ''' <summary>
    ''' Works like the non-TXP CSV path but passes True to Get_Auswertungsdaten. The caller restores
    ''' the cursor.
    ''' </summary>
    Private Sub TXP_Auswertung()

        Call Get_SQLWhere()

        Auswertungsdaten = auswertungen.Get_Auswertungsdaten(auswertungen.Auswertung.sSQL.Value, ParamCollection, True)

        Dim newfrmAuswertung As New frmAuswertung(TreeAuswertungen.SelectedNode.Text, Auswertungsdaten)
        newfrmAuswertung.Text = "Auswertung " & TreeAuswertungen.SelectedNode.Text
        newfrmAuswertung.MdiParent = Me.MdiParent

        newfrmAuswertung.Show()

    End Sub

    ''' <summary>
    ''' Unlike TXP_Auswertung, this sets no caption and restores the cursor itself before Show.
    ''' </summary>
    Private Sub TXP_AuswertungCR()

        Call Get_SQLWhere()

        Auswertungsdaten = auswertungen.Get_Auswertungsdaten(auswertungen.Auswertung.sSQL.Value, ParamCollection, True)

        Dim newfrmAuswertung As New frmcrreporting(Auswertungsdaten, auswertungen.Auswertung.iAuswertungNr.Value, auswertungen, checkboxprintparam.Checked, CurrentUser)
        newfrmAuswertung.MdiParent = Me.MdiParent
        Cursor = Cursors.Default
        newfrmAuswertung.Show()

    End Sub



    Private Sub TreeAuswertungen_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles TreeAuswertungen.DoubleClick

    End Sub

    Private Sub TreeAuswertungen_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles TreeAuswertungen.MouseDown

        Try

            With e

                ' The click point is copied into the shared selectPoint so the node under the
                ' pointer can be looked up.
                selectPoint.Y = .Y
                selectPoint.X = .X
                ' The node under the pointer is selected on any mouse button. A click on empty
                ' space keeps the selection.
                Select_Node(TreeAuswertungen.GetNodeAt(selectPoint))

            End With

        Catch ex As Exception

            MsgBox(ex.Message)

        End Try

    End Sub

    Private Sub TreeAuswertungen_AfterSelect(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles TreeAuswertungen.AfterSelect

        ' On_Load stays True while the controls are refilled. Clearing WhereModified makes the
        ' next Get_SQLWhere rebuild the clause from the new report's parameters.
        On_Load = True
        WhereModified = False

        PictureBox1.Visible = False

        Try
            txtTitel1.Text = TreeAuswertungen.SelectedNode.Text
            txtTitel2.Text = ""
            checkboxprintparam.Checked = True
            txtbeschreibung.Text = TreeAuswertungen.SelectedNode.ToolTipText
            DescriptionToolTip.SetToolTip(Me.txtbeschreibung, txtbeschreibung.Text)

            ' Tag holds the report number. Nodes below 1 get every action disabled and leave
            ' early, so On_Load must be reset here as well.
            If TreeAuswertungen.SelectedNode.Tag < 1 Then
                GrpParameter.Enabled = False
                BtnAufbereitenCR.Enabled = False
                btnAufbereitenCSV.Enabled = False
                grpcr.Enabled = False
                grpdb.Enabled = False
                On_Load = False
                Exit Sub
            End If


            ' This call fills the Auswertung, MitarbeiterAuswertungsparameter and
            ' AuswertungParameter data that the rest of this handler reads.
            Call auswertungen.Get_Auswertung(TreeAuswertungen.SelectedNode.Tag)

            If auswertungen.MitarbeiterAuswertungsparameter.Rows.Count > 0 Then
                ComboboxMAParameter.Visible = True
                Try
                    ' The combo is unbound first so it drops the previous report's list.
                    ' SelectedIndex -1 leaves nothing chosen. A binding error is swallowed and the
                    ' combo stays visible.
                    ComboboxMAParameter.DataSource = Nothing
                    ComboboxMAParameter.DataSource = auswertungen.MitarbeiterAuswertungsparameter

                    ComboboxMAParameter.DisplayMember = "Beschreibung"
                    ComboboxMAParameter.ValueMember = "Mitarbeiter_AuswertungsparameterNr"
                    ComboboxMAParameter.SelectedIndex = -1

                Catch ex As Exception


                End Try

            Else
                ComboboxMAParameter.Visible = False

            End If

            If auswertungen.AuswertungParameter.Rows.Count = 0 Then
                GrpParameter.Enabled = False
            Else
                GrpParameter.Enabled = True
            End If

            If auswertungen.Auswertung.bCR_Report.Value Then
                BtnAufbereitenCR.Enabled = True
                grpcr.Enabled = True
            Else
                BtnAufbereitenCR.Enabled = False
                grpcr.Enabled = False

            End If

            If auswertungen.Auswertung.bCSV_Report.Value Then
                btnAufbereitenCSV.Enabled = True
                grpdb.Enabled = True
            Else
                btnAufbereitenCSV.Enabled = False
                grpdb.Enabled = False

            End If

            ' The parameter controls are set up only after the new report's parameter tables are
            ' loaded.
            Call Init_Params(True)

            sec.Set_Form_Security(Me)

        Catch ex As Exception

            MsgBox(ex.Message)

        End Try

        ' The Catch does not exit, so On_Load is reset after an error too.
        On_Load = False


    End Sub


    ''' <summary>
    ''' Searches the child controls recursively, depth-first, and compares names without regard to
    ''' case. A Nothing key matches all controls, "*abc" matches names ending in "abc", "abc*"
    ''' matches names starting with "abc", and anything else must match exactly. Matches are
    ''' appended to L. The result is True whenever L is non-empty, and that includes entries L held
    ''' before the call.
    ''' </summary>
    Private Function GetControl(ByVal BaseControl As Control, ByVal Key As String, ByRef L As List(Of Control), Optional ByVal ReturnAtFirstElement As Boolean = False) As Boolean

        If L Is Nothing Then L = New List(Of Control)
        Dim FoundCtl As Control
        Dim FoundAtFirstElement As Boolean = False
        Dim bfound As Boolean

        If Not Key Is Nothing Then Key = Key.ToLower()

        If BaseControl.HasChildren Then
            For Each FoundCtl In BaseControl.Controls

                bfound = False

                If Key Is Nothing Then
                    bfound = True
                ElseIf FoundCtl.Name.Length >= Key.Length Then
                    Key = Key.ToLower()

                    If Key.StartsWith("*") Then
                        ' For "*kunde" and "cboKunde": Substring(1) is "kunde", and the name's
                        ' Substring(8 - 5, 5) is "kunde", so the control matches.
                        If Key.Substring(1) = FoundCtl.Name.ToLower().Substring(FoundCtl.Name.Length - (Key.Length - 1), Key.Length - 1) Then
                            'firstsign is a joker, look inside the ctlname (=at last element)
                            bfound = True
                        End If
                    ElseIf Key.EndsWith("*") Then
                        If Key.Substring(0, Key.Length - 1) = FoundCtl.Name.ToLower().Substring(0, Key.Length - 1) Then
                            'look at first n,1 elements
                            bfound = True
                        End If
                    Else
                        'no joker
                        If Key = FoundCtl.Name.ToLower() Then
                            'perfect match
                            bfound = True
                        End If

                    End If
                End If

                If bfound Then
                    L.Add(FoundCtl)

                    If ReturnAtFirstElement Then
                        FoundAtFirstElement = True
                    End If
                End If

                ' After a match with ReturnAtFirstElement, no further children are searched, but
                ' later siblings are still tested. Recursive calls pass no flag, so it defaults to
                ' False.
                If Not FoundAtFirstElement Then GetControl(FoundCtl, Key, L)

            Next
        End If

        If L.Count - 1 > -1 Then
            Return True
        Else
            Return False
        End If

    End Function


    Private Sub SetControl(ByVal ctrlname As String, ByVal visible As Boolean, ByVal enabled As Boolean, ByVal inahalt As String)
        Dim ctrl As ComboBox

        ' CtrlList is shared state, so it is cleared first; otherwise GetControl would keep the
        ' earlier matches.
        CtrlList.Clear()

        Call GetControl(Me, ctrlname, CtrlList)


        ' Every matched control must be a ComboBox, because the loop variable is typed ComboBox
        ' and the cast happens outside the Try.
        For Each ctrl In CtrlList

            Try

                ' DataSource is cleared before Items.Clear, because WinForms does not allow the
                ' Items of a bound ComboBox to be changed.
                ctrl.DataSource = Nothing
                ctrl.Items.Clear()
                ctrl.Enabled = enabled
                ctrl.Visible = visible
                ctrl.Text = inahalt


            Catch ex As Exception

            End Try

        Next
    End Sub


End Class
