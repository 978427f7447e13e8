Imports Reporting20.QUAVAREL.VV.DB
Module Globals


    Public Class MyLoginInfo
        Public UserId As String
        Public Password As String
        Public Server As String
        Public Db As String
    End Class
    Public Version As String = "1.18"
    Public Versionsdatum As String = "5. September 2010"
    Public LoginInfo As New MyLoginInfo
    Public Applikationsdaten As DataTable
    Public AppldataRow As Integer
    Public clsmitarbeiter As New clsMitarbeiter
    Public clsapplication As New clsApplication
    Public sConnectionString As String
    Public conn As New clsConnectionProvider
    Public ConnectionFileName As String = ""
    Public SecurityDaten As New DataSet
    Public Spaltendaten As New DataTable
    Public ToolTipDaten As New DataSet
    Public Set_ToolTips As Boolean = False
    Public WithEvents MyEventHanlder As New MyGenericEventHandler
    'Gibt das Installationsverzeichnis des Programms zurück
    Public Function ApplicationPath() As String
        Return System.IO.Path.GetDirectoryName(Reflection.Assembly.GetEntryAssembly.Location) & "\"
    End Function

End Module
