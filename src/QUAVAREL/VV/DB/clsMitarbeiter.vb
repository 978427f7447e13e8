Imports System.Data.SqlClient
Imports System.Data.SqlTypes

Namespace QUAVAREL.VV.DB
Public Class clsMitarbeiter
    Public Property cpMainConnectionProvider As clsConnectionProvider
    Public Property iMitarbeiternr As SqlInt32
    Public Property sLogin As SqlString

    ''' <summary>
    ''' Reads the employee whose login is sLogin. iMitarbeiternr stays Null when there is none.
    ''' </summary>
    Public Function SelectOneWLogin() As DataTable
        Dim dt As DataTable = cpMainConnectionProvider.Run_Procedure("dbo.pr_Mitarbeiter_SelectOneWLogin", New SqlParameter("@sLogin", sLogin))
        iMitarbeiternr = SqlInt32.Null
        If dt.Rows.Count > 0 Then iMitarbeiternr = CInt(dt.Rows(0)("Mitarbeiternr"))
        Return dt
    End Function
End Class
End Namespace
