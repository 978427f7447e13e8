' Loads the current employee's reports from SQL Server stored procedures into a WinForms TreeView,
' fetches a chosen report's parameters and saved per-employee parameter sets, runs report
' procedures with string parameters, and searches the tree by name. Get_Auswertungen fills the
' Auswertungen data set, keeps a copy in treedata_for_search, and builds nodes through a
' self-relation from id to Parentid. Get_Auswertung sets the Auswertung object that
' Delete_Parameter later reuses, so it must run first. For searching, SearchNode collects matching
' rows as nodes of Treesearch, and the Find methods step through those hits and locate each one in
' the visible tree by its Tag.
Imports System.Data.SqlClient

Namespace QUAVAREL.Auswertung
Partial Public Class clsAuswertung
    ''' <summary>
    ''' Holds the last result of Read_Auswertungen as its only table, at index 0.
    ''' </summary>
    Dim Auswertungen As New DataSet
    ''' <summary>
    ''' One data object reused by Save_MAParameter and Delete_Parameter, so values set by an earlier
    ''' call stay in its fields.
    ''' </summary>
    Private Mitarbeiter_Auswerungsparameter As New VV.DB.clsMitarbeiter_Auswertungsparameter
    Public AuswertungParameter As New DataTable
    Public Auswertung As New VV.DB.clsAuswertung
    Public MitarbeiterAuswertungsparameter As New DataTable
    Private sheader1 As String
    Private sheader2 As String
    Private scparamcollection As New Collection
    Private mFullparam As String
    ''' <summary>
    ''' Copy of the report rows taken in Get_Auswertungen. SearchNode scans this table rather than
    ''' the tree, so it has no rows until Get_Auswertungen has run.
    ''' </summary>
    Public treedata_for_search As New DataTable
    Private FoundNode As Integer = 0
    Private Searchstring As String = ""
    ''' <summary>
    ''' Serves only as an ordered list of search hits held as root nodes. Its SelectedNode is the
    ''' current position used by FindFirst, FindNextNode, FindPrevNode and FindLastNode.
    ''' </summary>
    Public Treesearch As New TreeView

    Public Property TitelZeile1() As String
        Get
            Return sheader1
        End Get
        Set(ByVal Value As String)
            sheader1 = Value
        End Set
    End Property
    Public Property TitelZeile2() As String
        Get
            Return sheader2
        End Get
        Set(ByVal Value As String)
            sheader2 = Value
        End Set
    End Property
    Public Property ParamCollection() As Collection
        Get
            Return scparamcollection
        End Get
        Set(ByVal Value As Collection)
            scparamcollection = Value
        End Set
    End Property
    Public Property FullParam() As String
        Get
            Return mFullparam
        End Get
        Set(ByVal Value As String)
            mFullparam = Value
        End Set
    End Property
    ''' <summary>
    ''' The search copy is taken from the freshly read table before Load_Treeview runs. Nodes are
    ''' appended to tree without clearing it first.
    ''' </summary>
    Public Sub Get_Auswertungen(ByRef tree As TreeView)
        ' Get Auswertungen
        Read_Auswertungen()
        treedata_for_search = Auswertungen.Tables(0).Copy
        Load_Treeview(Auswertungen, tree)
    End Sub
    ''' <summary>
    ''' Runs the report list procedure for the employee in clsmitarbeiter. Callers get the result
    ''' through the Auswertungen field, not through a return value.
    ''' </summary>
    Private Function Read_Auswertungen() As DataTable
        Dim scmd As SqlCommand = New SqlCommand
        Dim sdtAuswertungen As New DataTable
        Dim sdap As New SqlDataAdapter(scmd)

        With scmd
            .CommandText = "dbo.sp_Auswertung_Get_Auswertungen"
            .CommandType = CommandType.StoredProcedure
            .Connection = conn.scoDBConnection
            Try
                .Parameters.Add(New SqlParameter("@mitarbeiternr", SqlDbType.Int, _
                    4, ParameterDirection.Input, True, 10, 0, _
                    "", DataRowVersion.Proposed, _
                    clsmitarbeiter.iMitarbeiternr.Value))
                sdap.Fill(sdtAuswertungen)
                ' Fill runs first, so if it throws, the previous table stays in Auswertungen.
                ' Clearing before adding keeps the new table at index 0, where the other methods
                ' read it.
                Auswertungen.Tables.Clear()
                Auswertungen.Tables.Add(sdtAuswertungen)
            Catch ex As Exception
                ' The procedure name is prefixed to the message, and the original exception is
                ' kept as the inner exception.
                Throw New Exception("clsAuswertung::" & scmd.CommandText & "::Error occured." & ex.Message, ex)
            Finally
                scmd.Dispose()
                sdap.Dispose()
            End Try
        End With
    End Function
    ''' <summary>
    ''' Works on a copy of the table, so the self-relation added here never touches Auswertungen. A
    ''' Nothing data set adds no nodes.
    ''' </summary>
    Private Sub Load_Treeview(ByVal oSourceData As DataSet, ByRef tree As TreeView)
        If Not oSourceData Is Nothing Then
            'get Default View of table
            Dim oView As DataView = oSourceData.Tables(0).DefaultView
            'get Table from dataview
            Dim oTable As DataTable = oView.Table
            'create new dataset
            Dim oDataset As DataSet = New DataSet
            'add a copy of the datatable to new dataset
            ' add a relation between the primary key and the parentid
            oDataset.Tables.Add(oTable.Copy())
            ' RecursivelyLoadTree looks this relation up by name, so both spellings must stay
            ' identical. It has no constraints, because no row holds the roots' Parentid 0.
            If Not oDataset.Relations.Contains("SelfRefenceRelation") Then
                oDataset.Relations.Add("SelfRefenceRelation", _
                    oDataset.Tables(0).Columns("id"), _
                    oDataset.Tables(0).Columns("Parentid"), False)
            End If
            oTable.Dispose()
            oTable = Nothing
            'load the dataset into the Treeview
            LoadTreeView(oDataset, tree)
            oDataset.Dispose()
            oDataset = Nothing
        End If
    End Sub
    ''' <summary>
    ''' Only rows whose Parentid is not null and equals 0 become roots. All other rows appear only
    ''' if their Parentid chain leads back to such a root through RecursivelyLoadTree.
    ''' </summary>
    Private Sub LoadTreeView(ByVal oDS As DataSet, ByRef oTreeview As TreeView)
        Dim oRow As DataRow
        Dim oNode As TreeNode
        For Each oRow In oDS.Tables(0).Rows
            If Not oRow.IsNull("Parentid") Then
                ' Example: a row with id 5 and Parentid 0 becomes a root, and a row with id 7 and
                ' Parentid 5 is then added beneath it by the relation lookup.
                If oRow("Parentid") = 0 Then
                    oNode = New TreeNode
                    oNode.Text = oRow("Bezeichnung").ToString
                    ' The Tag is stored as text. FindNode later compares it late-bound with an
                    ' Integer, so the tag "12" still equals 12.
                    oNode.Tag = oRow("auswertungnr").ToString
                    oNode.ToolTipText = oRow("Beschreibung").ToString
                    oNode.ImageIndex = 0
                    oNode.SelectedImageIndex = 0
                    oNode.StateImageIndex = 0
                    oTreeview.Nodes.Add(oNode)
                    RecursivelyLoadTree(oRow, oNode)
                End If
            End If
        Next
        oDS.Dispose()
        oDS = Nothing
    End Sub
    ''' <summary>
    ''' Depth-first: each child node is filled completely before its next sibling. The id and
    ''' Parentid data must form no cycle, or the recursion never ends.
    ''' </summary>
    Private Sub RecursivelyLoadTree(ByVal oDataRow As DataRow, ByRef oNode As TreeNode)
        Dim oChildRows() As DataRow
        Dim oChildRow As DataRow
        Dim oChildNode As TreeNode
        Dim i As Integer
        oChildRows = oDataRow.GetChildRows("SelfRefenceRelation")
        For i = 0 To oChildRows.Length - 1
            oChildRow = oChildRows(i)
            oChildNode = New TreeNode
            oChildNode.Text = oChildRow("Bezeichnung").ToString
            oChildNode.Tag = oChildRow("Auswertungnr").ToString
            ' Rows with Auswertungnr 0 get image 0, like the roots. Any other number gets image 1.
            If oChildRow("Auswertungnr") = 0 Then
                oChildNode.ImageIndex = 0
                oChildNode.SelectedImageIndex = 0
                oChildNode.StateImageIndex = 0
                oChildNode.ToolTipText = oChildRow("Beschreibung").ToString
            Else 'report
                oChildNode.ImageIndex = 1
                oChildNode.SelectedImageIndex = 1
                oChildNode.StateImageIndex = 1
                oChildNode.ToolTipText = oChildRow("Beschreibung").ToString
            End If
            oNode.Nodes.Add(oChildNode)
            RecursivelyLoadTree(oChildRow, oChildNode)
        Next
    End Sub
    ''' <summary>
    ''' Returns True only if the report and both tables loaded. Any exception gives False and can
    ''' leave the fields partly updated. For example, if Get_MAParameter fails, AuswertungParameter
    ''' is new but MitarbeiterAuswertungsparameter still holds the previous report's sets.
    ''' </summary>
    Public Function Get_Auswertung(ByVal Auswertungnr As Integer) As Boolean
        Dim bReturn As Boolean
        Try
            Auswertung.iAuswertungNr = Auswertungnr
            Auswertung.cpMainConnectionProvider = conn
            Auswertung.SelectOne()
            AuswertungParameter = Get_Auswertungsparameter(Auswertung.iAuswertungNr.Value)
            MitarbeiterAuswertungsparameter = Get_MAParameter(Auswertung.iAuswertungNr.Value)
            bReturn = True
        Catch ex As Exception
            bReturn = False
        End Try
        Return bReturn
    End Function
    Public Function Get_Auswertungsparameter(ByVal Auswertungnr As Integer) As DataTable
        Dim scmd As SqlCommand = New SqlCommand
        Dim srdap As New SqlDataAdapter(scmd)
        Dim srdt As New DataTable
        With scmd
            .CommandText = "dbo.sp_rpt_get_auswertungparameter"
            .CommandType = CommandType.StoredProcedure
            .Connection = conn.scoDBConnection
            Try
                ' The integer report number is sent as VarChar with size 50.
                .Parameters.Add(New SqlParameter("@Auswertungnr", SqlDbType.VarChar, _
                    50, ParameterDirection.Input, True, 0, 0, _
                    "", DataRowVersion.Proposed, _
                    Auswertungnr))
                srdap.Fill(srdt)
                Return srdt
            Catch ex As Exception
                Throw New Exception("frmAuswertung::" & scmd.CommandText & "::Error occured." & ex.Message, ex)
            Finally
                .Dispose()
                srdap.Dispose()
            End Try
        End With
    End Function
    ''' <summary>
    ''' sp is used as a stored procedure name as-is and is called without parameters. The whole
    ''' result set is returned.
    ''' </summary>
    Public Function get_rptparam_values(ByVal sp As String) As DataTable
        Dim scmd As SqlCommand = New SqlCommand
        Dim srdap As New SqlDataAdapter(scmd)
        Dim srdt As New DataTable
        With scmd
            .CommandText = sp
            .CommandType = CommandType.StoredProcedure
            .Connection = conn.scoDBConnection
            Try
                srdap.Fill(srdt)
                Return srdt
            Catch ex As Exception
                Throw New Exception("frmAuswertung::" & scmd.CommandText & "::Error occured." & ex.Message, ex)
            Finally
                .Dispose()
                srdap.Dispose()
            End Try
        End With
    End Function
    Public Function Get_Auswertungsdaten(ByVal sp As String, ByVal paramcollection As Collection) As DataTable
        Dim scmd As SqlCommand = New SqlCommand
        Dim srdap As New SqlDataAdapter(scmd)
        Dim srdt As New DataTable
        With scmd
            .CommandText = sp
            .CommandType = CommandType.StoredProcedure
            .Connection = conn.scoDBConnection
            'build sp dynamical
            If paramcollection.Count = 0 Then
                paramcollection.Add(New RptParams("@sqlwhere", ""))
            End If
            Try
                Dim i As Integer
                Dim rparam As RptParams
                ' Collection is 1-based, so the loop runs from 1 to Count.
                For i = 1 To paramcollection.Count
                    ' Each item must be a RptParams. Any other type fails here, and the error is
                    ' wrapped by the Catch below.
                    rparam = paramcollection.Item(i)
                    .Parameters.Add(New SqlParameter(rparam.Paramname, SqlDbType.VarChar, _
                        1024, ParameterDirection.Input, True, 0, 0, _
                        "", DataRowVersion.Proposed, rparam.paramvalue))
                Next
                srdap.Fill(srdt)
                Return srdt
            Catch ex As Exception
                Throw New Exception("frmAuswertung::" & scmd.CommandText & "::Error occured." & ex.Message, ex)
            Finally
                .Dispose()
                srdap.Dispose()
            End Try
        End With
    End Function
    ''' <summary>
    ''' Same parameter building as the overload above, but against a separate connection built from
    ''' Get_TXP_Connection. The value of txp is never read and only picks this overload.
    ''' </summary>
    Public Function Get_Auswertungsdaten(ByVal sp As String, ByVal paramcollection As Collection, ByVal txp As Boolean) As DataTable
        'build sp dynamical
        If paramcollection.Count = 0 Then
            paramcollection.Add(New RptParams("@sqlwhere", ""))
        End If
        Dim scn As New SqlConnection(Get_TXP_Connection())
        Dim scmd As SqlCommand = New SqlCommand
        Dim srdap As New SqlDataAdapter(scmd)
        Dim srdt As New DataTable
        With scmd
            .CommandText = sp
            .CommandType = CommandType.StoredProcedure
            .Connection = scn
            ' CommandTimeout is in seconds, so this allows a long-running report.
            .CommandTimeout = 30000
            Try
                Dim i As Integer
                Dim rparam As RptParams
                For i = 1 To paramcollection.Count
                    rparam = paramcollection.Item(i)
                    .Parameters.Add(New SqlParameter(rparam.Paramname, SqlDbType.VarChar, _
                        1024, ParameterDirection.Input, True, 0, 0, _
                        "", DataRowVersion.Proposed, rparam.paramvalue))
                Next
                ' Fill opens and closes the closed connection by itself. The Finally block still
                ' closes it and disposes everything, whether Fill succeeds or fails.
                srdap.Fill(srdt)
                Return srdt
            Catch ex As Exception
                Throw New Exception("frmAuswertung::" & scmd.CommandText & "::Error occured." & ex.Message, ex)
            Finally
                scn.Close()
                .Dispose()
                srdap.Dispose()
                scn.Dispose()
            End Try
        End With
    End Function
    ''' <summary>
    ''' Inserts a new parameter set for the current employee between conn.OpenConnection and
    ''' conn.CloseConnection. CloseConnection gets False when the insert fails, before the error is
    ''' rethrown, and True on success. After success, MitarbeiterAuswertungsparameter is reloaded
    ''' for auswertungnr.
    ''' </summary>
    Public Function Save_MAParameter(ByVal auswertungnr As Integer, ByVal Bezeichnung As String, _
            ByVal Parameter As String, ByVal Titel1 As String, ByVal Titel2 As String, _
            ByVal PrintParam As Boolean, ByVal sqlwhere As String)

        Mitarbeiter_Auswerungsparameter.cpMainConnectionProvider = conn
        With Mitarbeiter_Auswerungsparameter
            .iAuswertungnr = auswertungnr
            .iMitarbeiternr = clsmitarbeiter.iMitarbeiternr.Value
            .sBeschreibung = Bezeichnung
            .sParameterdaten = Parameter
            .sTitelzeile1 = Titel1
            .sTitelzeile2 = Titel2
            .sSQLWhere = sqlwhere
            If PrintParam Then
                .bParamPrint = True
            Else
                .bParamPrint = False
            End If
        End With
        conn.OpenConnection()
        Try
            Mitarbeiter_Auswerungsparameter.Insert()
        Catch
            conn.CloseConnection(False)
            Throw
        End Try
        conn.CloseConnection(True)
        MitarbeiterAuswertungsparameter = Get_MAParameter(auswertungnr)
    End Function
    ''' <summary>
    ''' Returns the saved parameter sets filtered by both the current employee and the given report
    ''' number.
    ''' </summary>
    Public Function Get_MAParameter(ByVal Auswertungnr As Integer) As DataTable
        Dim scmd As SqlCommand = New SqlCommand
        Dim srdap As New SqlDataAdapter(scmd)
        Dim srdt As New DataTable
        With scmd
            .CommandText = "dbo.sp_mitarbeiter_auswertungparamter_selectall"
            .CommandType = CommandType.StoredProcedure
            .Connection = conn.scoDBConnection
            Try
                .Parameters.Add(New SqlParameter("@mitarbeiternr", SqlDbType.Int, _
                    4, ParameterDirection.Input, True, 0, 0, _
                    "", DataRowVersion.Proposed, _
                    clsmitarbeiter.iMitarbeiternr.Value))
                .Parameters.Add(New SqlParameter("@Auswertungnr", SqlDbType.Int, _
                    4, ParameterDirection.Input, True, 0, 0, _
                    "", DataRowVersion.Proposed, _
                    Auswertungnr))
                srdap.Fill(srdt)
                Return srdt
            Catch ex As Exception
                Throw New Exception("frmAuswertung::" & scmd.CommandText & "::Error occured." & ex.Message, ex)
            Finally
                .Dispose()
                srdap.Dispose()
            End Try
        End With
    End Function
    ''' <summary>
    ''' Deletes by the set's key, then reloads the sets of the report last loaded by Get_Auswertung,
    ''' not of a report passed in.
    ''' </summary>
    Public Function Delete_Parameter(ByVal AuswertungParameterNr As Integer)
        Mitarbeiter_Auswerungsparameter.iMitarbeiter_AuswertungsparameterNr = AuswertungParameterNr
        Mitarbeiter_Auswerungsparameter.cpMainConnectionProvider = conn
        conn.OpenConnection()
        Try
            Mitarbeiter_Auswerungsparameter.Delete()
        Catch
            conn.CloseConnection(False)
            Throw
        End Try
        conn.CloseConnection(True)
        MitarbeiterAuswertungsparameter = Get_MAParameter(Auswertung.iAuswertungNr.Value)
    End Function
#Region "search treeview"
    ''' <summary>
    ''' Clears the hit list, so the Find methods find nothing until SearchNode runs again.
    ''' </summary>
    Public Function Init_Search()
        FoundNode = 0
        Searchstring = ""
        Treesearch.Nodes.Clear()
    End Function
    ''' <summary>
    ''' Case-insensitive substring match through UCase and InStr, in the row order of
    ''' treedata_for_search. Example: "umsatz" matches "Umsatz Monat". An empty search string
    ''' matches every row with a non-empty Bezeichnung.
    ''' </summary>
    Public Function SearchNode(ByRef tree As TreeView, ByVal SearchString As String) As TreeNode
        Dim acell As TreeNode
        Dim adatarow As DataRow
        Treesearch.Nodes.Clear()
        For Each adatarow In treedata_for_search.Rows
            If InStr(UCase(adatarow("Bezeichnung")), UCase(SearchString)) > 0 Then
                ' Each hit keeps the report name as its text and the report number as its Tag,
                ' which FindNode matches against the real tree.
                acell = Treesearch.Nodes.Add(adatarow("Bezeichnung"))
                acell.Tag = adatarow("Auswertungnr")
            End If
        Next
        Return FindFirst(tree)
    End Function
    ''' <summary>
    ''' Moves to the first hit and returns its node in Tree. With no hits, SelectedNode is Nothing,
    ''' the exception is swallowed and Nothing is returned.
    ''' </summary>
    Public Function FindFirst(ByRef Tree As TreeView) As TreeNode
        Try
            If Treesearch.Nodes.Count > 0 Then
                Treesearch.SelectedNode = Treesearch.Nodes(0)
            End If
            Return FindNode(Tree.Nodes, Treesearch.SelectedNode.Tag, "")
        Catch
        End Try
    End Function
    ''' <summary>
    ''' Steps to the next hit and wraps around to the first hit after the last one. Without a
    ''' selected hit, the exception is swallowed and Nothing is returned.
    ''' </summary>
    Public Function FindNextNode(ByRef tree As TreeView) As TreeNode
        Try
            Treesearch.SelectedNode = Treesearch.SelectedNode.NextNode
            If Treesearch.SelectedNode Is Nothing Then
                Return FindFirst(tree)
            End If
            Return FindNode(tree.Nodes, Treesearch.SelectedNode.Tag, "")
        Catch ex As Exception

        End Try
    End Function
    ''' <summary>
    ''' Mirror of FindNextNode: steps backwards and wraps to the last hit before the first one.
    ''' </summary>
    Public Function FindPrevNode(ByRef tree As TreeView) As TreeNode
        Try
            Treesearch.SelectedNode = Treesearch.SelectedNode.PrevNode
            If Treesearch.SelectedNode Is Nothing Then
                Return FindLastNode(tree)
            End If
            Return FindNode(tree.Nodes, Treesearch.SelectedNode.Tag, "")
        Catch ex As Exception

        End Try
    End Function
    Public Function FindLastNode(ByRef tree As TreeView) As TreeNode
        Try
            ' With no hits, the index is -1 and throws. The Catch then makes the function return
            ' Nothing.
            Treesearch.SelectedNode = Treesearch.Nodes(Treesearch.Nodes.Count - 1)
            Return FindNode(tree.Nodes, Treesearch.SelectedNode.Tag, "")
        Catch ex As Exception

        End Try
    End Function

    ''' <summary>
    ''' Pre-order depth-first search that returns the first node whose Tag equals SearchVal. Rows
    ''' with Auswertungnr 0 all share the tag "0", so a hit on any of them resolves to the first
    ''' such node in that order.
    ''' </summary>
    Public Function FindNode(ByVal _nodeCollection As TreeNodeCollection, ByVal SearchVal As Integer, ByVal SearchString As String) As TreeNode
        Dim result As System.Windows.Forms.TreeNode
        Dim currentNode As System.Windows.Forms.TreeNode
        For Each currentNode In _nodeCollection
            If currentNode.Tag = SearchVal Then
                Return currentNode
            End If
            result = FindNode(currentNode.Nodes, SearchVal, SearchString)
            If Not result Is Nothing Then
                Return result
            End If
        Next
        Return Nothing
    End Function


#End Region

End Class
Public Class RptParams
    Private m_paramname As String
    Private m_paramvalue As String
    Public Property Paramname() As String
        Get
            Return m_paramname
        End Get
        Set(ByVal Value As String)
            m_paramname = Value
        End Set
    End Property
    Public Property paramvalue() As String
        Get
            Return m_paramvalue
        End Get
        Set(ByVal Value As String)
            m_paramvalue = Value
        End Set
    End Property
    ''' <summary>
    ''' Sets both values through the properties. Get_Auswertungsdaten reads them back as the SQL
    ''' parameter name and its VarChar value.
    ''' </summary>
    Public Sub New(ByVal pname As String, ByVal pvalue As String)
        Paramname = pname
        paramvalue = pvalue
    End Sub
End Class
End Namespace
