' Stand-in for Crystal Reports (CrystalDecisions.Shared): only what Reporting20 calls.
Namespace CrystalDecisions.Shared

    Public Enum ReportObjectKind
        FieldObject
        TextObject
        SubreportObject
    End Enum

    ''' <summary>
    ''' Lacks the Time and DateTime kinds that Crystal Reports defines, so a report line naming
    ''' either makes Enum.Parse in Load throw.
    ''' </summary>
    Public Enum ParameterValueKind
        NumberParameter
        CurrencyParameter
        BooleanParameter
        DateParameter
        StringParameter
    End Enum

    Public Class ParameterDiscreteValue
        Public Property Value As Object
    End Class

    Public Class ParameterValues
        Inherits List(Of ParameterDiscreteValue)
    End Class

    Public Class ParameterField
        Public Property Name As String
        Public Property ParameterValueKind As ParameterValueKind = ParameterValueKind.StringParameter
        Public Property CurrentValues As New ParameterValues
    End Class

    Public Class ParameterFields
        Inherits List(Of ParameterField)
    End Class

    Public Interface IConnectionInfo
        Sub SetConnection(ByVal server As String, ByVal database As String, ByVal user As String, ByVal password As String)
    End Interface

    Public Class ConnectionInfo
        Implements IConnectionInfo
        Public Property ServerName As String
        Public Property DatabaseName As String
        Public Property UserID As String
        Public Property Password As String

        Public Sub SetConnection(ByVal server As String, ByVal database As String, ByVal user As String, ByVal password As String) Implements IConnectionInfo.SetConnection
            ServerName = server
            DatabaseName = database
            UserID = user
            Me.Password = password
        End Sub
    End Class

    Public Class DataSourceConnections
        Inherits List(Of IConnectionInfo)
    End Class

    Public Class TableLogOnInfo
        Public Property ConnectionInfo As New ConnectionInfo
    End Class

End Namespace
