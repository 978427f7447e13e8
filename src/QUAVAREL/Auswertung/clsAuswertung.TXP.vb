Namespace QUAVAREL.Auswertung
Partial Public Class clsAuswertung
    ''' <summary>
    ''' The TXP database's connection string: the second line of the connection file.
    ''' </summary>
    Private Function Get_TXP_Connection() As String
        Return IO.File.ReadAllLines(ConnectionFileName)(1)
    End Function
End Class
End Namespace
