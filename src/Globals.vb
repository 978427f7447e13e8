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

    ''' <summary>
    ''' Fills the globals from the connection file, named by the first argument or else lying beside
    ''' the program: its first line is the connection string, its second the TXP database's. Then
    ''' loads the signed-in employee; for an unknown user it says so and returns False.
    ''' </summary>
    Public Function Init_Globals(ByVal args As IList(Of String)) As Boolean
        If args.Count > 0 Then ConnectionFileName = args(0) Else ConnectionFileName = ApplicationPath() & "Reporting20.conn"
        sConnectionString = System.IO.File.ReadAllLines(ConnectionFileName)(0)
        conn.scoDBConnection.ConnectionString = sConnectionString
        Dim csb As New SqlClient.SqlConnectionStringBuilder(sConnectionString)
        LoginInfo.Server = csb.DataSource
        LoginInfo.Db = csb.InitialCatalog
        LoginInfo.UserId = csb.UserID
        LoginInfo.Password = csb.Password

        Dim user As String = System.Security.Principal.WindowsIdentity.GetCurrent.Name
        clsmitarbeiter.cpMainConnectionProvider = conn
        clsmitarbeiter.sLogin = user.Substring(user.IndexOf("\") + 1)
        clsmitarbeiter.SelectOneWLogin()
        If clsmitarbeiter.iMitarbeiternr.IsNull Then
            MsgBox("Der Benutzer " & clsmitarbeiter.sLogin.Value & " ist nicht als Mitarbeiter erfasst.", MsgBoxStyle.Critical)
            Return False
        End If
        Return True
    End Function

End Module
