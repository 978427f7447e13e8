Imports System.Data.SqlClient

Namespace QUAVAREL.VV.Utils
''' <summary>
''' Reads the documents that the database keeps, such as the report files of the Auswertungen.
''' </summary>
Public Class MyDocMgmt
    ''' <summary>
    ''' Writes the report file of the Auswertung into sZielverzeichnis, or into the temp folder when it
    ''' is empty, and returns its path.
    ''' </summary>
    Public Function Get_RptDatei(ByVal Auswertungnr As Integer, ByVal sZielverzeichnis As String) As String
        Dim dt As DataTable = conn.Run_Procedure("dbo.sp_rpt_get_rptdatei", New SqlParameter("@Auswertungnr", Auswertungnr))
        If dt.Rows.Count = 0 Then Throw New Exception("MyDocMgmt::Get_RptDatei::Keine Berichtsdatei für Auswertung " & Auswertungnr)
        If sZielverzeichnis = "" Then sZielverzeichnis = IO.Path.GetTempPath()
        Dim sDatei As String = IO.Path.Combine(sZielverzeichnis, CStr(dt.Rows(0)("Dateiname")))
        IO.File.WriteAllBytes(sDatei, CType(dt.Rows(0)("Datei"), Byte()))
        Return sDatei
    End Function
End Class
End Namespace
