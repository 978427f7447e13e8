Imports System.Data.SqlClient

Namespace QUAVAREL.VV.Utils
''' <summary>
''' Applies the signed-in employee's rights to a form. Each right names a form, a control (object) of
''' it and whether that control is enabled and visible; a control without a right stays as it is.
''' </summary>
Public Class MySecurity
    Public Sub Set_Form_Security(ByVal frm As Form)
        Load_Data()
        Dim ctls As New ControlsCollection(frm)
        For Each right As DataRow In Globals.SecurityDaten.Tables("Security").Rows
            If String.Equals(CStr(right("form")), frm.Name, StringComparison.OrdinalIgnoreCase) Then
                For Each ctl As Control In ctls.Controls
                    If String.Equals(ctl.Name, CStr(right("object")), StringComparison.OrdinalIgnoreCase) Then
                        ctl.Enabled = CBool(right("enabled"))
                        ctl.Visible = CBool(right("visible"))
                    End If
                Next
            End If
        Next
    End Sub

    ''' <summary>
    ''' Loads the rights once, like clsToolTips.Load_Data; later changes are not picked up.
    ''' </summary>
    Private Sub Load_Data()
        If Globals.SecurityDaten.Tables.Contains("Security") Then Exit Sub
        Dim dt As DataTable = conn.Run_Procedure("dbo.my_security_get_data", New SqlParameter("@mitarbeiternr", clsmitarbeiter.iMitarbeiternr))
        dt.TableName = "Security"
        Globals.SecurityDaten.Tables.Add(dt)
    End Sub
End Class
End Namespace
