' Shows a Crystal Reports file in a viewer form. A caller passes a folder, a file name and a
' parameter string to show_reportWithParameter. It loads the report and converts each name=value
' pair to the type of the named parameter before applying it. It then points the main report and
' every subreport found in its sections at the server, database and credentials held in LoginInfo,
' and makes the report the viewer's source. Closing the form, which any toolbar button does,
' closes that report.
Imports CrystalDecisions.CrystalReports.Engine
Public Class frmReportViewer
    Inherits System.Windows.Forms.Form

    Public Sub New()
        MyBase.New()

        'Dieser Aufruf ist für den Windows Form-Designer erforderlich.
        InitializeComponent()

    End Sub

    Private m_sWindowTitel As String
    Property WindowTitel() As String
        Get
            Return Me.m_sWindowTitel
        End Get
        Set(ByVal Value As String)
            Me.m_sWindowTitel = Value
        End Set
    End Property

    Private i As Integer
    Private s As String
    Private tbCurrent As CrystalDecisions.CrystalReports.Engine.Table
    Private tliCurrent As CrystalDecisions.Shared.TableLogOnInfo

    Private rpt As New CrystalDecisions.CrystalReports.Engine.ReportDocument
    'Neue Version Parameter als IDISCRATE
    Private crParameterValues As CrystalDecisions.Shared.ParameterValues
    Private crParameterDiscreteValue As CrystalDecisions.Shared.ParameterDiscreteValue
    Private crParameterFieldDefinitions As CrystalDecisions.CrystalReports.Engine.ParameterFieldDefinitions
    Private crParameterFieldDefinition As CrystalDecisions.CrystalReports.Engine.ParameterFieldDefinition

    Private Sub frmReportViewer_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

    End Sub

    ''' <summary>
    ''' The result is fError, which nothing here sets, so it is False whenever the function returns;
    ''' bad input ends in an exception instead, for example CDbl on text that is no number.
    ''' </summary>
    Public Function show_reportWithParameter(ByVal sreportpath As String, ByVal ReportName As String, ByVal param As String) As Boolean
        'NUR eben für PARAN.AMELLOS PARAMETER MÖGLICH!!!
        'param-format:
        'parameterfeld1=text & parameterfeld2=zahl & parameterfeld3=boolean
        Dim fError As Boolean
        ' Starting empty gives UBound -1, so the loop below runs zero times when param is blank.
        Dim aPara() As String = {}
        Dim i As Integer
        Dim tliCurrent As CrystalDecisions.Shared.TableLogOnInfo

        'begin neu#
        Dim Rpt As New CrystalDecisions.CrystalReports.Engine.ReportDocument
        ' Folder and file name are joined as they stand, so sreportpath needs its trailing
        ' separator: "C:\Reports\" and "Kasse.rpt" give "C:\Reports\Kasse.rpt".
        Rpt.Load(sreportpath & ReportName)

        Dim crParameterFieldDefinitions As CrystalDecisions.CrystalReports.Engine.ParameterFieldDefinitions
        Dim crParameterFieldDefinition As CrystalDecisions.CrystalReports.Engine.ParameterFieldDefinition
        Dim crParameterValues As CrystalDecisions.Shared.ParameterValues
        Dim crParameterDiscreteValue As CrystalDecisions.Shared.ParameterDiscreteValue
        'imEmpel: FPM_KASHAUPT

        'Parameterfelder können nur nach dem LOAD des Reports abgefragt werden
        crParameterFieldDefinitions = Rpt.DataDefinition.ParameterFields

        'Parameter ermitteln
        If Trim(param) <> "" Then
            ' Splitting on "&" gives one element per pair, so "a=1&b=x" yields "a=1" and "b=x",
            ' and a trailing "&" adds an empty element.
            aPara = param.Split("&")
            If aPara.Length = 0 Then
                param = param & "&"
                aPara = param.Split("&")
            End If
        End If
        ' A blank param sets no parameter.
        For i = 0 To UBound(aPara)
            ' Names and values are trimmed, so "a=1 & b=2" yields the name "b" and the value "1".
            ' In "a=b=c" the value is "b".
            Dim aP() As String = aPara(i).Split("=")
            ' A pair without "=", such as the empty one after a trailing "&", is skipped.
            If aP.Length > 1 Then
                ' The trimmed name must match a parameter field of the loaded report.
                crParameterFieldDefinition = crParameterFieldDefinitions.Item(Trim(aP(0)))
                crParameterValues = crParameterFieldDefinition.CurrentValues
                crParameterDiscreteValue = New CrystalDecisions.Shared.ParameterDiscreteValue
                ' The value takes the parameter's type: a number, a yes/no value, or text.
                Dim sValue As String = Trim(aP(1))
                Select Case crParameterFieldDefinition.ParameterValueKind
                    Case CrystalDecisions.Shared.ParameterValueKind.NumberParameter, CrystalDecisions.Shared.ParameterValueKind.CurrencyParameter
                        ' CDbl reads the text in the current culture, so under a German culture
                        ' "12,5" becomes 12.5.
                        crParameterDiscreteValue.Value = CDbl(sValue)
                    Case CrystalDecisions.Shared.ParameterValueKind.BooleanParameter
                        ' CBool accepts "True" and "False" as well as numbers, so "0" gives False
                        ' and "1" gives True.
                        crParameterDiscreteValue.Value = CBool(sValue)
                    Case Else
                        crParameterDiscreteValue.Value = sValue
                End Select
                crParameterValues.Add(crParameterDiscreteValue)
                ' The value is added to the field's current values, and ApplyCurrentValues hands
                ' that collection back to the report.
                crParameterFieldDefinition.ApplyCurrentValues(crParameterValues)
            End If

        Next

        'end neu


        tliCurrent = New CrystalDecisions.Shared.TableLogOnInfo
        tliCurrent.ConnectionInfo.UserID = LoginInfo.UserId
        tliCurrent.ConnectionInfo.Password = LoginInfo.Password
        tliCurrent.ConnectionInfo.ServerName = LoginInfo.Server
        tliCurrent.ConnectionInfo.DatabaseName = LoginInfo.Db

        Dim mydatasourceConnections As CrystalDecisions.Shared.DataSourceConnections
        Dim myconnectioninfo As CrystalDecisions.Shared.IConnectionInfo

        mydatasourceConnections = Rpt.DataSourceConnections
        ' Only the first data source connection is taken, so the report needs at least one.
        myconnectioninfo = mydatasourceConnections(0)

        myconnectioninfo.SetConnection(LoginInfo.Server, LoginInfo.Db, LoginInfo.UserId, LoginInfo.Password)

        'Subreports ausfindig machen und ebenso setzen
        Dim mySubreportDocument As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Dim mySubreportObject As CrystalDecisions.CrystalReports.Engine.SubreportObject
        Dim mySubdatasourceConnections As CrystalDecisions.Shared.DataSourceConnections
        Dim mySubconnectioninfo As CrystalDecisions.Shared.IConnectionInfo

        ' Each subreport has its own data source connections, so every object of every section is
        ' checked, and each subreport object is opened by its name to set its first connection the
        ' same way.
        For i = 0 To Rpt.ReportDefinition.Sections.Count - 1
            For j = 0 To Rpt.ReportDefinition.Sections(i).ReportObjects.Count - 1
                With Rpt.ReportDefinition.Sections(i)
                    If .ReportObjects(j).Kind = CrystalDecisions.Shared.ReportObjectKind.SubreportObject Then
                        mySubreportObject = .ReportObjects(j)
                        mySubreportDocument = mySubreportObject.OpenSubreport(mySubreportObject.SubreportName)
                        mySubdatasourceConnections = mySubreportDocument.DataSourceConnections
                        mySubconnectioninfo = mySubdatasourceConnections(0)
                        mySubconnectioninfo.SetConnection(LoginInfo.Server, LoginInfo.Db, LoginInfo.UserId, LoginInfo.Password)
                    End If
                End With
            Next
        Next
        ' The source is assigned last, after parameters and connections are set on Rpt.
        CrystalReportViewer1.ReportSource = Rpt
        Return fError
    End Function
    ''' <summary>
    ''' ReportSource is Nothing when no report was shown, and the ?. then skips Close.
    ''' </summary>
    Private Sub frmReportViewer_FormClosed(ByVal sender As Object, ByVal e As FormClosedEventArgs) Handles Me.FormClosed
        ' Closing the report releases what the engine holds for it and its subreports.
        CType(CrystalReportViewer1.ReportSource, ReportDocument)?.Close()
    End Sub

    Private Sub ToolBar1_ButtonClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolBarButtonClickEventArgs) Handles ToolBar1.ButtonClick
        ' The handler does not check which button was clicked, so any button closes the form and
        ' so runs FormClosed.
        Me.Close()
    End Sub

End Class
