' Stand-in for Crystal Reports (CrystalDecisions.CrystalReports.Engine). A report file here is plain
' text, one definition a line: "Formula <name>", "Parameter <name> [Number|Currency|Boolean|Date]"
' (without a kind it takes text) or "Subreport <name>". No layout is rendered: the document keeps
' its data, formula texts, parameters and connections.
Imports System.IO
Imports CrystalDecisions.Shared

Namespace CrystalDecisions.CrystalReports.Engine

    Public Class FormulaFieldDefinition
        Public Property Name As String
        Public Property Text As String = ""
    End Class

    Public Class FormulaFieldDefinitions
        Inherits List(Of FormulaFieldDefinition)

        Default Public Overloads ReadOnly Property Item(ByVal name As String) As FormulaFieldDefinition
            Get
                Dim found = Find(Function(f) String.Equals(f.Name, name, StringComparison.OrdinalIgnoreCase))
                If found Is Nothing Then Throw New ArgumentException("Formelfeld nicht gefunden: " & name)
                Return found
            End Get
        End Property
    End Class

    Public Class ParameterFieldDefinition
        Private ReadOnly m_field As ParameterField

        Friend Sub New(ByVal field As ParameterField)
            m_field = field
        End Sub

        Public ReadOnly Property CurrentValues As ParameterValues
            Get
                Return m_field.CurrentValues
            End Get
        End Property

        Public ReadOnly Property ParameterValueKind As ParameterValueKind
            Get
                Return m_field.ParameterValueKind
            End Get
        End Property

        Public Sub ApplyCurrentValues(ByVal values As ParameterValues)
            m_field.CurrentValues = values
        End Sub
    End Class

    Public Class ParameterFieldDefinitions
        Private ReadOnly m_fields As ParameterFields

        Friend Sub New(ByVal fields As ParameterFields)
            m_fields = fields
        End Sub

        Default Public ReadOnly Property Item(ByVal name As String) As ParameterFieldDefinition
            Get
                Dim found = m_fields.Find(Function(f) String.Equals(f.Name, name, StringComparison.OrdinalIgnoreCase))
                If found Is Nothing Then Throw New ArgumentException("Parameterfeld nicht gefunden: " & name)
                Return New ParameterFieldDefinition(found)
            End Get
        End Property
    End Class

    Public Class DataDefinition
        Public ReadOnly Property FormulaFields As New FormulaFieldDefinitions
        Public ReadOnly Property ParameterFields As ParameterFieldDefinitions

        Friend Sub New(ByVal fields As ParameterFields)
            ParameterFields = New ParameterFieldDefinitions(fields)
        End Sub
    End Class

    Public Class ReportObject
        Public Property Kind As ReportObjectKind
    End Class

    Public Class SubreportObject
        Inherits ReportObject
        Private ReadOnly m_report As ReportDocument

        Friend Sub New(ByVal name As String, ByVal report As ReportDocument)
            Kind = ReportObjectKind.SubreportObject
            SubreportName = name
            m_report = report
        End Sub

        Public ReadOnly Property SubreportName As String

        Public Function OpenSubreport(ByVal name As String) As ReportDocument
            If name <> SubreportName Then Throw New ArgumentException("Unterbericht nicht gefunden: " & name)
            Return m_report
        End Function
    End Class

    Public Class Section
        Public ReadOnly Property ReportObjects As New List(Of ReportObject)
    End Class

    Public Class ReportDefinition
        ''' <summary>
        ''' All subreports from Load go into this single section, while Crystal Reports spreads
        ''' report objects over the sections of the report layout.
        ''' </summary>
        Public ReadOnly Property Sections As New List(Of Section) From {New Section}
    End Class

    ''' <summary>
    ''' Has no members here, while the Crystal Reports Table offers LogOnInfo and ApplyLogOnInfo.
    ''' </summary>
    Public Class Table
    End Class

    Public Class ReportDocument
        Public ReadOnly Property ParameterFields As New ParameterFields
        Public ReadOnly Property DataDefinition As DataDefinition
        Public ReadOnly Property ReportDefinition As New ReportDefinition
        Public ReadOnly Property DataSourceConnections As New DataSourceConnections From {New ConnectionInfo}
        Public ReadOnly Property DataSource As DataTable
        Public ReadOnly Property IsLoaded As Boolean

        Public Sub New()
            DataDefinition = New DataDefinition(ParameterFields)
        End Sub

        Public Sub Load(ByVal filename As String)
            If Not File.Exists(filename) Then Throw New FileNotFoundException("Berichtsdatei nicht gefunden: " & filename, filename)
            For Each line As String In File.ReadAllLines(filename)
                Dim parts = line.Trim().Split({" "c}, 2)
                If parts.Length < 2 Then Continue For
                Select Case parts(0)
                    Case "Formula"
                        DataDefinition.FormulaFields.Add(New FormulaFieldDefinition With {.Name = parts(1)})
                    Case "Parameter"
                        Dim p = parts(1).Split(" "c)
                        Dim field As New ParameterField With {.Name = p(0)}
                        If p.Length > 1 Then field.ParameterValueKind = CType([Enum].Parse(GetType(ParameterValueKind), p(1) & "Parameter"), ParameterValueKind)
                        ParameterFields.Add(field)
                    Case "Subreport"
                        ' Each subreport gets a new document that is never loaded, so
                        ' OpenSubreport returns one with no formula or parameter fields, unlike
                        ' Crystal Reports, where a subreport carries its own fields.
                        ReportDefinition.Sections(0).ReportObjects.Add(New SubreportObject(parts(1), New ReportDocument))
                End Select
            Next
            _IsLoaded = True
        End Sub

        ''' <summary>Releases what Load and SetDataSource gave the document.</summary>
        Public Sub Close()
            DataDefinition.FormulaFields.Clear()
            ParameterFields.Clear()
            ReportDefinition.Sections(0).ReportObjects.Clear()
            _DataSource = Nothing
            _IsLoaded = False
        End Sub

        Public Sub SetDataSource(ByVal data As DataTable)
            _DataSource = data
        End Sub
    End Class

End Namespace
