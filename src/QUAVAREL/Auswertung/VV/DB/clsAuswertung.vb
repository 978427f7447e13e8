Imports System.Data.SqlClient
Imports System.Data.SqlTypes
Imports Reporting20.QUAVAREL.VV.DB

Namespace QUAVAREL.Auswertung.VV.DB
''' <summary>
''' One report (Auswertung): SelectOne reads the row of iAuswertungNr.
''' </summary>
Public Class clsAuswertung
    ''' <summary>
    ''' Must be set before SelectOne or any other call, because each call runs its procedure through
    ''' this provider and, after OpenConnection, inside its open transaction.
    ''' </summary>
    Public Property cpMainConnectionProvider As clsConnectionProvider
    Public Property iAuswertungNr As SqlInt32
    Public Property sSQL As SqlString
    Public Property bTXP_Auswertung As SqlBoolean
    Public Property bCR_Report As SqlBoolean
    Public Property bCSV_Report As SqlBoolean

    ''' <summary>
    ''' Looks up the row of iAuswertungNr and copies its SQL text and its three output flags into
    ''' the properties. A NULL in any of those columns makes the conversion throw.
    ''' </summary>
    Public Function SelectOne() As DataTable
        Dim dt As DataTable = cpMainConnectionProvider.Run_Procedure("dbo.pr_Auswertung_SelectOne", New SqlParameter("@iAuswertungNr", iAuswertungNr))
        ' A missing row raises an exception before any property is written, so all four keep their
        ' values from the previous report.
        If dt.Rows.Count = 0 Then Throw New Exception("clsAuswertung::SelectOne::Auswertung " & iAuswertungNr.ToString & " nicht gefunden.")
        With dt.Rows(0)
            sSQL = CStr(.Item("SQL"))
            bTXP_Auswertung = CBool(.Item("TXP_Auswertung"))
            bCR_Report = CBool(.Item("CR_Report"))
            bCSV_Report = CBool(.Item("CSV_Report"))
        End With
        Return dt
    End Function
End Class
End Namespace
