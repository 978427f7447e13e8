' Attaches tooltips to a form's controls from a table that is loaded once and kept in Globals.
' Set_ToolTips shows the stored texts of active rows for the form or for 'Allgemein'.
' Edit_ToolTips instead labels each named control "form|control", so the Popup handler can pass
' both names to the shared event handler. Both call Load_Data first and then GetControl, which
' walks the control tree recursively and appends matches to the reused list l.
Namespace QUAVAREL.VV.Utils
Public Class clsToolTips
    Public WithEvents MyTooltip As ToolTip = New System.Windows.Forms.ToolTip
    ''' <summary>
    ''' Taken from Globals.ToolTipDaten when the instance is created; Load_Data queries the database
    ''' only while this dataset has no table.
    ''' </summary>
    Dim ToolTipData As System.Data.DataSet = Globals.ToolTipDaten
    Dim connection As New SqlClient.SqlConnection
    Dim da As New SqlClient.SqlDataAdapter("", connection)
    Dim l As New List(Of Control)
    Private WithEvents evh As MyGenericEventHandler = Globals.MyEventHanlder
    Public Function Edit_ToolTips(ByRef frm As Form, ByRef ctlcol As Collection)
        Load_Data()
        l.Clear()
        ' Key "*" matches every control with a non-empty name, because the suffix to compare is
        ' empty.
        GetControl(frm, "*", l)


        For Each ctl As Control In l
            Try

                MyTooltip.SetToolTip(ctl, frm.Name & "|" & ctl.Name)
                ' The one tooltip has a single Tag, so it holds one form name for all controls;
                ' the Popup handler passes it on together with the hovered control's name.
                MyTooltip.Tag = frm.Name
            Catch ex As Exception

                MsgBox(ex.Message)
            End Try

        Next
    End Function
    Private Sub MyTooltip_Popup(sender As Object, e As System.Windows.Forms.PopupEventArgs) Handles MyTooltip.Popup
        evh.Edit_Tooltip(MyTooltip.Tag, e.AssociatedControl.Name)
    End Sub
    Public Function Set_ToolTips(ByRef frm As Form)
        Load_Data()
        MyTooltip.IsBalloon = True
        MyTooltip.UseFading = True
        MyTooltip.UseAnimation = True

        ' Rows for 'Allgemein' apply to every form passed in, so their Controlname patterns are
        ' looked up on each form.
        Dim dv As New DataView(ToolTipData.Tables(0), "Aktiv = 1 and (Formularname='" & frm.Name & "' or Formularname='Allgemein')", "", DataViewRowState.CurrentRows)
        For Each drv As DataRowView In dv
            l.Clear()
            ' l is cleared first because GetControl appends; a pattern in Controlname can put one
            ' text on several controls.
            GetControl(frm, drv("Controlname"), l)
            Try
                For Each ctl As Control In l

                    Try
                        MyTooltip.SetToolTip(ctl, drv("ToolTip"))

                    Catch

                    End Try

                Next
            Catch ex As Exception

            End Try

        Next

    End Function
    Private Sub Load_Data()
        Try
            ' Loads only while the dataset has no table, so once a fill has succeeded, later calls
            ' reuse the cached rows.
            If ToolTipData.Tables.Count < 1 Then
                ToolTipData.Tables.Clear()
            Else
                Exit Sub
            End If
        Catch ex As Exception

        End Try

        ToolTipData.Tables.Clear()
        Dim cmd As New SqlClient.SqlCommand
        cmd.CommandText = "dbo.my_tooltip_get_data"
        cmd.CommandType = CommandType.StoredProcedure
        cmd.Connection = connection
        Try
            With connection
                .ConnectionString = Globals.sConnectionString
                .Open()

            End With
            da.SelectCommand = cmd
            da.Fill(ToolTipData, "Tooltips")
            Globals.SecurityDaten.Tables.Add(ToolTipData.Tables(0).Copy)
        Catch ex As Exception
            '=== Fehler!!

        Finally
            connection.Close()
            da.Dispose()
            cmd.Dispose()
        End Try
    End Sub
    Private Function GetControl(ByVal BaseControl As Control, ByVal Key As String, ByRef lst As List(Of Control), Optional ByVal ReturnAtFirstElement As Boolean = False) As Boolean
        If lst Is Nothing Then lst = New List(Of Control)

        Dim flgCancel As Boolean = False
        '== Wir arbeiten nur mit Kleinschreibungen
        If Not Key Is Nothing Then
            Key = Key.ToLower
        End If
        '== Wir arbeiten nur mit Kleinschreibungen

        If BaseControl.HasChildren Then
            For Each FoundControl As Control In BaseControl.Controls
                Dim flgAusgabe As Boolean = False

                If Key Is Nothing Then
                    flgAusgabe = True
                Else
                    ' Names shorter than the key never match, which also keeps the Substring calls
                    ' below in range.
                    If FoundControl.Name.Length >= Key.Length Then

                        '== Wir arbeiten nur mit Kleinschreibungen
                        Key = Key.ToLower
                        '== Wir arbeiten nur mit Kleinschreibungen

                        If Key.StartsWith("*") Then
                            ' For example, "*save" against "btnSave" compares "save" with
                            ' Substring(3, 4), which is "save".
                            If Key.Substring(1) = FoundControl.Name.ToLower.Substring(FoundControl.Name.Length - (Key.Length - 1), Key.Length - 1) Then
                                flgAusgabe = True
                            End If
                        Else
                            If Key.EndsWith("*") Then
                                ' For example, "btn*" matches "btnSave", whose first three
                                ' characters are "btn".
                                If Key.Substring(0, Key.Length - 1) = FoundControl.Name.ToLower.Substring(0, Key.Length - 1) Then
                                    flgAusgabe = True
                                End If
                            Else
                                If Key = FoundControl.Name.ToLower Then
                                    flgAusgabe = True
                                End If
                            End If
                        End If
                    End If
                End If

                If flgAusgabe Then
                    lst.Add(FoundControl)

                    If ReturnAtFirstElement Then
                        flgCancel = True
                    End If
                End If


                ' Descends into every child, matched or not. With ReturnAtFirstElement, a match
                ' only stops further descent on this level, and later siblings are still tested
                ' and added. Recursive calls use the default False.
                If Not flgCancel Then
                    GetControl(FoundControl, Key, lst)
                End If

            Next
        End If

        ' True when the list holds any control, including ones that were added before this call.
        If lst.Count - 1 > -1 Then

            Return True
        Else
            Return False
        End If

    End Function

End Class
End Namespace
