''' <summary>
''' Builds a WinForms tree from a self-referencing table returned by a stored procedure and offers a
''' text search over the loaded rows. Load_Treeview fills treedata through Load_Treedata, copies the
''' table into a new DataSet with an id-to-Parentid relation, and passes it to LoadTreeView.
''' LoadTreeView adds nodes for rows whose Parentid is 0, and RecursivelyLoadTree then adds their
''' children depth first. Every load also appends its rows to treedata_for_search, which SearchNode
''' scans to fill the hidden Treesearch view with hits. Treesearch's selected node is the search
''' cursor: the Find methods move it, wrap at either end, and map the hit's id to the real tree node
''' through FindNode.
''' </summary>
Public Class clsOETree
    Dim treedata As New DataSet
    ''' <summary>
    ''' Gets its columns from the first load only and collects rows from every load. Nothing in this
    ''' class removes those rows, so a search covers every tree loaded so far.
    ''' </summary>
    Public treedata_for_search As New DataTable
    Dim TreeaufbauSuche As Boolean = False
    Dim TreeaufbauNr As Integer = 0
    Dim FoundNode As Integer = 0
    Dim CurrentSearch As String = ""
    ''' <summary>
    ''' Never shown. It holds the search hits as a flat list of nodes whose Tag is the row id, and
    ''' its SelectedNode marks the current hit.
    ''' </summary>
    Public Treesearch As New TreeView


    Public Sub Load_Treeview(ByRef Tree As System.Windows.Forms.TreeView, ByVal [Type] As String)
        Dim oDS As System.Data.DataSet
        Dim oDT As System.Data.DataTable
        Dim oView As DataView
        treedata.Tables.Clear()
        TreeaufbauNr = -1
        ' Type "X" runs the procedure sp_rpt_X, which Load_Treedata sends with no parameters.
        Load_Treedata("sp_rpt_" & [Type])

        If Not treedata Is Nothing Then
            oView = treedata.Tables(0).DefaultView
            oDT = oView.Table
            oDS = New DataSet
            oDS.Tables.Add(oDT.Copy)

            ' GetChildRows in RecursivelyLoadTree relies on this relation, so each Parentid must
            ' hold the id of its parent row. It has no constraints: the roots' Parentid 0 has no row.
            If oDS.Relations.Contains("SelfRefenceRelation") = False Then
                oDS.Relations.Add("SelfRefenceRelation", oDS.Tables(0).Columns("id"), oDS.Tables(0).Columns("Parentid"), False)
            End If

            oDT.Dispose()
            oDT = Nothing
            Call LoadTreeView(oDS, Tree)
            oDS.Dispose()
            oDS = Nothing
        End If

    End Sub

    Public Sub Load_Treeview(ByRef tree As TreeView, ByVal per As Date)
        Dim oDS As System.Data.DataSet
        Dim oDT As System.Data.DataTable
        Dim oView As DataView
        treedata.Tables.Clear()
        TreeaufbauNr = -1
        ' The first argument is not used for the command; this overload always calls
        ' sp_get_struktur_OE with the date as @per.
        Call Load_Treedata("Organisation", per)

        If Not treedata Is Nothing Then
            oView = treedata.Tables(0).DefaultView
            oDT = oView.Table
            oDS = New DataSet
            oDS.Tables.Add(oDT.Copy)

            If oDS.Relations.Contains("SelfRefenceRelation") = False Then
                oDS.Relations.Add("SelfRefenceRelation", oDS.Tables(0).Columns("id"), oDS.Tables(0).Columns("Parentid"), False)
            End If

            oDT.Dispose()
            oDT = Nothing
            Call LoadTreeView(oDS, tree)
            oDS.Dispose()
            oDS = Nothing
        End If

    End Sub
    ''' <summary>
    ''' Fills treedata and appends to the search table as side effects. No value is returned, so the
    ''' result is always Nothing.
    ''' </summary>
    Private Function Load_Treedata(ByVal datatype As String, ByVal per As Date) As DataTable
        treedata.Tables.Clear()
        Dim mySqlCommand As New SqlClient.SqlCommand
        Dim SqlConnection As New SqlClient.SqlConnection
        Dim mySqlDataAdapter As New SqlClient.SqlDataAdapter("", SqlConnection)

        mySqlCommand.CommandText = "sp_get_struktur_OE"
        mySqlCommand.CommandType = CommandType.StoredProcedure
        mySqlCommand.Parameters.Add("@per", SqlDbType.DateTime)
        mySqlCommand.Parameters(0).Value = per
        mySqlCommand.Connection = SqlConnection

        Try
            With SqlConnection
                .ConnectionString = sConnectionString
                .Open()
            End With

            mySqlDataAdapter.SelectCommand = mySqlCommand
            mySqlDataAdapter.Fill(treedata, "Tree")
            ' The schema is copied once. Columns.Add(name) makes string columns, so search rows
            ' hold ids as text, which matches the node tags that LoadTreeView sets from
            ' id.ToString.
            If treedata_for_search.Columns.Count < 1 Then
                For Each ocolumn As DataColumn In treedata.Tables(0).Columns
                    If ocolumn.ColumnName = "ErweiterteSuche" Then

                        Dim col As New DataColumn()
                        col.ColumnName = "ErweiterteSuche"
                        col.DataType = System.Type.GetType("System.String")
                        col.DefaultValue = "                                                                                                                          "
                        treedata_for_search.Columns.Add(col)

                    Else : treedata_for_search.Columns.Add(ocolumn.ColumnName)
                    End If

                Next
            End If


            For Each orow As DataRow In treedata.Tables(0).Rows

                ' ImportRow copies values by column name. Columns the search table lacks are
                ' dropped, and rows are appended again on every load.
                treedata_for_search.ImportRow(orow)
            Next

        Catch ex As Exception
            MsgBox(ex.Message)
        Finally
            SqlConnection.Close()
            mySqlDataAdapter.Dispose()
            mySqlCommand.Dispose()
        End Try

    End Function


    Private Function Load_Treedata(ByVal datatype As String) As DataTable
        treedata.Tables.Clear()
        Dim mySqlCommand As New SqlClient.SqlCommand
        Dim SqlConnection As New SqlClient.SqlConnection
        Dim mySqlDataAdapter As New SqlClient.SqlDataAdapter("", SqlConnection)

        ' CommandType stays Text, so the batch consists only of the procedure name, which SQL
        ' Server runs as its first statement.
        mySqlCommand.CommandText = datatype
        mySqlCommand.Connection = SqlConnection

        Try
            With SqlConnection
                .ConnectionString = sConnectionString
                .Open()
            End With

            mySqlDataAdapter.SelectCommand = mySqlCommand
            mySqlDataAdapter.Fill(treedata, "Tree")
            If treedata_for_search.Columns.Count < 1 Then
                For Each ocolumn As DataColumn In treedata.Tables(0).Columns
                    If ocolumn.ColumnName = "ErweiterteSuche" Then

                        Dim col As New DataColumn()
                        col.ColumnName = "ErweiterteSuche"
                        col.DataType = System.Type.GetType("System.String")
                        col.DefaultValue = "                                                                                                                          "
                        treedata_for_search.Columns.Add(col)

                    Else : treedata_for_search.Columns.Add(ocolumn.ColumnName)
                    End If

                Next
            End If


            For Each orow As DataRow In treedata.Tables(0).Rows

                treedata_for_search.ImportRow(orow)
            Next

        Catch ex As Exception
            MsgBox(ex.Message)
        Finally
            SqlConnection.Close()
            mySqlDataAdapter.Dispose()
            mySqlCommand.Dispose()
        End Try

    End Function
    Private Sub LoadTreeView(ByVal oDS As DataSet, ByRef oTreeview As TreeView)
        Dim oDataRow As DataRow
        Dim oNode As TreeNode

        For Each oDataRow In oDS.Tables(0).Rows

            If oDataRow.IsNull("Parentid") = False Then
                ' Rows with Parentid 0 become roots. Rows with a null Parentid, or one that names
                ' no existing id, are neither roots nor reachable children, so they are left out
                ' of the tree.
                If oDataRow("Parentid") = "0" Then
                    oNode = New TreeNode
                    ' For example, Bezeichnung "Vertrieb" with id 12 gives the text "Vertrieb
                    ' (12)".
                    oNode.Text = Trim(oDataRow("Bezeichnung").ToString & " (" & oDataRow("id").ToString & ")")
                    Try
                        ' Only root nodes get a tooltip; the empty Catch covers tables without an
                        ' ErweiterteSuche column.
                        oNode.ToolTipText = Trim(oDataRow("ErweiterteSuche").ToString)
                    Catch

                    End Try
                    oNode.Tag = oDataRow("id").ToString
                    ' The one ImageIndex value serves as the normal, selected and state image.
                    oNode.ImageIndex = oDataRow("ImageIndex")
                    oNode.SelectedImageIndex = oDataRow("ImageIndex")
                    oNode.StateImageIndex = oDataRow("ImageIndex")
                    oTreeview.Nodes.Add(oNode)
                    Call RecursivelyLoadTree(oDataRow, oNode)
                End If
            End If

        Next oDataRow
        oDS.Dispose()
        oDS = Nothing
    End Sub

    Private Sub RecursivelyLoadTree(ByVal oDataRow As DataRow, ByRef oNode As TreeNode)
        Dim oDataRowChild As DataRow
        Dim oChildNode As TreeNode
        Dim i As Integer
        Dim oDataRowChilds() As DataRow

        ' Children are the rows whose Parentid equals this row's id. A row with id 0 and Parentid
        ' 0 would be its own child, and the recursion would not end.
        oDataRowChilds = oDataRow.GetChildRows("SelfRefenceRelation")

        For i = 0 To oDataRowChilds.Length - 1
            oDataRowChild = oDataRowChilds(i)
            oChildNode = New TreeNode
            oChildNode.Text = Trim(oDataRowChild("Bezeichnung").ToString & " (" & oDataRowChild("id").ToString & ")")
            oChildNode.Tag = oDataRowChild("id").ToString
            oChildNode.ImageIndex = oDataRowChild("ImageIndex")
            oChildNode.SelectedImageIndex = oDataRowChild("ImageIndex")
            oChildNode.StateImageIndex = oDataRowChild("ImageIndex")
            oNode.Nodes.Add(oChildNode)
            Call RecursivelyLoadTree(oDataRowChild, oChildNode)
        Next i
    End Sub

    Public Function FindNode(ByVal _nodeCollection As TreeNodeCollection, ByVal SearchVal As String, SearchString As String) As TreeNode
        Dim _resultNode As TreeNode

        'Check each node, then descend into its children
        For Each _rootNode As TreeNode In _nodeCollection
            ' A node is checked before its children, so the first match in depth-first order is
            ' returned; SearchString is not used.
            If _rootNode.Tag = SearchVal Then
                Return _rootNode
            End If

            'If not found, recursively try it's child nodes.
            _resultNode = FindNode(_rootNode.Nodes, SearchVal, SearchString)
            If _resultNode IsNot Nothing Then
                Return _resultNode
            End If
        Next

        Return Nothing
    End Function

    ''' <summary>
    ''' Resets the cursor and the hit list; the rows in treedata_for_search stay.
    ''' </summary>
    Public Function Init_Search()
        FoundNode = 0
        CurrentSearch = ""
        Treesearch.Nodes.Clear()
    End Function
    ''' <summary>
    ''' Case-insensitive substring match on Bezeichnung or ErweiterteSuche, which may be null or
    ''' missing. For example, "ver" matches "Vertrieb". Hits are listed in row order, then the first
    ''' one is selected.
    ''' </summary>
    Public Function SearchNode(ByRef tree As TreeView, ByVal SearchString As String) As TreeNode


        ' Each search starts a new hit list, so earlier hits are discarded.
        Treesearch.Nodes.Clear()
        For Each orow As DataRow In treedata_for_search.Rows
            If InStr(UCase(orow("Bezeichnung")), UCase(SearchString)) > 0 _
            Or InStr(UCase(If(orow.Table.Columns.Contains("ErweiterteSuche"), orow("ErweiterteSuche").ToString, "")), UCase(SearchString)) > 0 Then
                Dim otreenode As TreeNode = Treesearch.Nodes.Add(orow("Bezeichnung"))
                otreenode.Tag = orow("id")
            End If
        Next

        Return FindFirst(tree)


    End Function

    Public Function FindFirst(ByRef Tree As TreeView) As TreeNode
        Try
            If Treesearch.Nodes.Count > 0 Then
                Treesearch.SelectedNode = Treesearch.Nodes.Item(0)
            End If
            ' With no hits, the selection is not changed here. When nothing is selected, reading
            ' Tag throws and the empty Catch leaves the result Nothing.
            Return FindNode(Tree.Nodes, Treesearch.SelectedNode.Tag, "")

        Catch
        End Try

    End Function
    Public Function FindNextNode(ByRef tree As TreeView) As TreeNode
        Try
            ' NextNode of the last hit is Nothing, so moving past the end wraps to the first hit.
            ' For example, with hits A, B and C and C selected, the call returns A's tree node.
            Treesearch.SelectedNode = Treesearch.SelectedNode.NextNode

            If Treesearch.SelectedNode Is Nothing Then

                Return FindFirst(tree)

            Else

                Return FindNode(tree.Nodes, Treesearch.SelectedNode.Tag, "")

            End If

        Catch ex As Exception

        End Try


    End Function
    Public Function FindPrevNode(ByRef tree As TreeView) As TreeNode


        Try
            ' Moving before the first hit wraps to the last one; with no selection, the exception
            ' is swallowed and Nothing is returned.
            Treesearch.SelectedNode = Treesearch.SelectedNode.PrevNode

            If Treesearch.SelectedNode Is Nothing Then

                Return FindLastNode(tree)

            Else

                Return FindNode(tree.Nodes, Treesearch.SelectedNode.Tag, "")

            End If

        Catch ex As Exception

        End Try


    End Function
    Public Function FindLastNode(ByRef tree As TreeView) As TreeNode
        Try
            ' With no hits the index is -1, so Item throws and the function returns Nothing.
            Treesearch.SelectedNode = Treesearch.Nodes.Item(Treesearch.Nodes.Count - 1)
            Return FindNode(tree.Nodes, Treesearch.SelectedNode.Tag, "")

        Catch ex As Exception

        End Try


    End Function

End Class
