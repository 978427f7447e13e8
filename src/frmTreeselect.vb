' Lets the user pick one or several units from a tree that clsOETree fills, and returns the choice
' through SelectedValues and DialogResult. The type string passed to the constructor decides how
' the tree is loaded and whether the form runs in single or multi mode. In single mode, selecting
' a node stores its Tag. In multi mode, plain, Ctrl and Shift clicks check nodes, BeforeSelect
' keeps the previous node as the Shift anchor, and AfterCheck colours checked nodes. The OK button
' then gathers the checked tags into ncol and joins them into a comma-separated list.
Option Explicit On
Option Strict On

Imports System.Drawing
Imports System.Drawing.Drawing2D

Public Class frmTreeselect

    Private oetree As New clsOETree
    Private Paramtype As String
    ''' <summary>
    ''' Scratch list of node tags that the Get_ functions append to; the OK button clears it before
    ''' each collection and then reads it with 1-based indexes.
    ''' </summary>
    Private ncol As New Collection()
    Private M_Selectedvalue As String
    Public Property SelectedValues() As String
        Get
            Return M_Selectedvalue
        End Get
        Set(ByVal value As String)
            M_Selectedvalue = value
        End Set
    End Property

    ''' <summary>
    ''' Load and every handler branch on PType. "OESelectSingle" and "OESelectMulti" select the two
    ''' modes, and any other value goes to Load_Treeview unchanged.
    ''' </summary>
    Sub New(ByVal PType As String)

        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.

        Paramtype = PType
    End Sub

    Private Sub frmTreeselect_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        TreeStruktur.BeginUpdate()
        TreeStruktur.Nodes.Clear()

        Select Case Paramtype
            Case "OESelectSingle", "OESelectMulti"
                Dim per As Date
                ' Both selection modes load the tree with this fixed Date instead of the type
                ' string.
                per = New Date(2099, 12, 31)
                oetree.Load_Treeview(TreeStruktur, per)
            Case Else
                oetree.Load_Treeview(TreeStruktur, Paramtype)
        End Select
        ' Nodes.Item(0) needs at least one root node after loading, so an empty tree makes this
        ' line throw.
        TreeStruktur.SelectedNode = TreeStruktur.Nodes.Item(0)
        TreeStruktur.ExpandAll()
        TreeStruktur.EndUpdate()

    End Sub

    ''' <summary>
    ''' In every mode, a double-click takes the selected node's Tag as the result and closes the
    ''' form with OK, without looking at any checks.
    ''' </summary>
    Private Sub TreeStruktur_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles TreeStruktur.DoubleClick
        SelectedValues = CStr(TreeStruktur.SelectedNode.Tag)
        If Paramtype = "OESelectSingle" Then
            SelectedValues = CStr(TreeStruktur.SelectedNode.Tag)
        End If
        If Paramtype = "OESelectMulti" Then

            SelectedValues = CStr(TreeStruktur.SelectedNode.Tag)

        End If
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()

    End Sub

    'MULTISELECTTREEVIEW CONTROLS
    Private _prevNode As TreeNode
    ''' <summary>
    ''' These are public, but AfterCheck overwrites them with the system highlight colours each time
    ''' it runs.
    ''' </summary>
    Public SelectedBackColor As Color
    Public SelectedForeColor As Color

    'CLICK EVENT FOR TREEVIEW
    ''' <summary>
    ''' HANDLES MULTISELECT SCENARIOS TO SELECT
    ''' MULTIPLE NODE ON CLICK EVENT
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks>Handles Control Keys + Mouse Click Actions for the TreeView Nodes</remarks>
    Protected Sub MultiSelectFileTreeView_AfterSelect(ByVal sender As Object, ByVal e As TreeViewEventArgs) Handles TreeStruktur.AfterSelect
        Try

            ' Single mode only records the Tag of the newly selected node; checking and range
            ' logic apply only in the other modes.
            If Paramtype = "OESelectSingle" Then
                SelectedValues = CStr(TreeStruktur.SelectedNode.Tag)
                Exit Sub
            End If


            ' Modifiers are compared for exact equality, so any other combination, such as
            ' Ctrl+Alt, sets none of the three flags and is handled like a plain click.
            Dim _ShiftCtrlKey As Boolean = (Control.ModifierKeys = (Keys.Shift Or Keys.Control))
            Dim _CtrlKey As Boolean = (Control.ModifierKeys = Keys.Control)
            Dim _ShiftKey As Boolean = (Control.ModifierKeys = Keys.Shift)

            If Not _ShiftCtrlKey AndAlso Not _CtrlKey AndAlso Not _ShiftKey Then
                'Current Node is selected, so uncheck all other nodes
                ClearChecksRecursive(Me.TreeStruktur.Nodes)
                e.Node.Checked = True
                TreeStruktur.SelectedNode = e.Node
                Exit Sub
            End If


            If _CtrlKey Then
                'Multiple TreeNodes
                e.Node.Checked = Not e.Node.Checked
                TreeStruktur.SelectedNode = e.Node
            End If

            If _ShiftKey OrElse _ShiftCtrlKey Then
                'Handle Multi Select Using SHIFT Key; this will also handle SHIFT+CTRL keys
                If _ShiftKey Then ClearChecksRecursive(Me.TreeStruktur.Nodes)
                Dim startNode As TreeNode
                Dim endNode As TreeNode
                Dim siblings As TreeNodeCollection = If(TreeStruktur.SelectedNode.Parent Is Nothing, TreeStruktur.Nodes, TreeStruktur.SelectedNode.Parent.Nodes)
                ' The range only covers children of the selected node's parent, or the roots. If the
                ' anchor sits on another level, it runs from the first sibling to the clicked node.
                If _prevNode.Level <> TreeStruktur.SelectedNode.Level Then
                    startNode = siblings(0)
                    endNode = e.Node
                Else
                    ' The lower sibling index becomes the start and the higher one the end; for
                    ' example, an anchor at index 5 and a clicked node at index 2 check siblings 2
                    ' through 5.
                    startNode = If(_prevNode.Index < TreeStruktur.SelectedNode.Index, _prevNode, TreeStruktur.SelectedNode)
                    endNode = If(TreeStruktur.SelectedNode.Index > _prevNode.Index, TreeStruktur.SelectedNode, _prevNode)
                End If

                Dim x As Integer = startNode.Index
                ' The bound is inclusive, so both the start node and the end node get checked.
                While x <= endNode.Index
                    Dim currNode As TreeNode = siblings.Item(x)
                    currNode.Checked = True
                    x += 1
                End While
            End If
        Catch ex As Exception
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' This is a second AfterSelect handler. For a plain click in multi mode it checks the node
    ''' again, and with any modifier, or in single mode, it does nothing.
    ''' </summary>
    Private Sub TreeStruktur_AfterSelect(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles TreeStruktur.AfterSelect
        If Paramtype = "OESelectSingle" Then
            Exit Sub
        End If

        Dim _ShiftCtrlKey As Boolean = (Control.ModifierKeys = (Keys.Shift Or Keys.Control))
        Dim _CtrlKey As Boolean = (Control.ModifierKeys = Keys.Control)
        Dim _ShiftKey As Boolean = (Control.ModifierKeys = Keys.Shift)

        If Not _ShiftCtrlKey AndAlso Not _CtrlKey AndAlso Not _ShiftKey Then
            e.Node.Checked = True
            TreeStruktur.SelectedNode = e.Node
            Exit Sub
        End If
    End Sub


    ''' <summary>
    ''' CAPTURE NODE BEFORE CURRENT NODE IS SELECTED
    ''' USING MOUSE CLICK WITHOUT ANY CTRL OR SHIFT KEY VALUES
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Protected Sub MultiSelectFileTreeView_BeforeSelect(ByVal sender As Object, ByVal e As TreeViewCancelEventArgs) _
            Handles TreeStruktur.BeforeSelect


        Try
            ' BeforeSelect runs while SelectedNode is still the old node, which is why the Shift
            ' range can use it as its anchor.
            _prevNode = TreeStruktur.SelectedNode
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' HANDLES BACKCOLOR OR THE TREENODE SELECTION
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Protected Sub MultiSelectFileTreeView_AfterCheck(ByVal sender As Object, ByVal e As TreeViewEventArgs) _
            Handles TreeStruktur.AfterCheck

        SelectedBackColor = SystemColors.Highlight
        SelectedForeColor = SystemColors.HighlightText
        Try

            ' Checked nodes take the highlight colours; unchecked nodes fall back to the window
            ' background and the form's foreground colour. Because every Checked change arrives
            ' here, ClearChecksRecursive also recolours the whole tree.
            e.Node.BackColor = If(e.Node.Checked, SelectedBackColor, SystemColors.Window)
            e.Node.ForeColor = If(e.Node.Checked, SelectedForeColor, Me.ForeColor)

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Walks the tree depth-first and unchecks every node at every level.
    ''' </summary>
    Protected Sub ClearChecksRecursive(ByVal nodes As TreeNodeCollection)
        Try
            For Each currNode As TreeNode In nodes
                currNode.Checked = False
                ClearChecksRecursive(currNode.Nodes)
            Next
        Catch ex As Exception
        End Try
    End Sub

    Private Sub TreeStruktur_NodeMouseClick(ByVal sender As System.Object, _
    ByVal e As System.Windows.Forms.TreeNodeMouseClickEventArgs) _
    Handles TreeStruktur.NodeMouseClick

        ' A right-click moves the selection to the clicked node, so it runs through the same
        ' BeforeSelect and AfterSelect logic as a left click.
        If e.Button = MouseButtons.Right Then
            Me.TreeStruktur.SelectedNode = e.Node
        End If

    End Sub
    Private Sub ToolStripButton1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripButton1.Click

        Dim i As Integer
        '--- Prüfe ob und Welche Node ausgewählt wurde.
        If Paramtype = "OESelectSingle" Then

            ' In single mode, OK succeeds only if some selection has already stored a non-empty
            ' Tag.
            If SelectedValues <> "" Then
                Me.DialogResult = System.Windows.Forms.DialogResult.OK
                Me.Close()
            Else
                MsgBox("Es wurde keine Organisationseinheit ausgewählt.!", MsgBoxStyle.Critical)
                Exit Sub
            End If
        Else
            '--- Prüfe ob und Welche Node ausgewählt wurde.
            '--- Liste der Checked Values leeren
            ncol.Clear()
            '--- Liste der selektierten Nodes bereinigen
            SelectedValues = ""
            ' Tags are joined in ncol order; for example, tags "7", "12" and "3" become
            ' "07,12,03".
            If Get_Checked_Nodes_Count(TreeStruktur.Nodes) > 0 Then
                For i = 1 To ncol.Count
                    Dim strS As String = CStr(ncol.Item(i))
                    strS = Trim(strS)
                    ' Each trimmed tag is left-padded with zeros to at least two characters, so
                    ' "7" becomes "07" while "123" stays unchanged.
                    While Len(strS) < 2
                        strS = "0" & strS
                    End While
                    If SelectedValues <> "" Then
                        SelectedValues = SelectedValues & "," & strS
                    Else
                        SelectedValues = strS
                    End If
                Next
                Me.DialogResult = System.Windows.Forms.DialogResult.OK
                Me.Close()
            Else
                MsgBox("Es wurden keine Organisationseinheiten ausgewählt.", MsgBoxStyle.Critical)
                Exit Sub
            End If

        End If
    End Sub
    ''' <summary>
    ''' This appends the tags of checked nodes in the subtree, and for each checked node also the
    ''' tags of all its descendants, once each.
    ''' </summary>
    Public Function Get_Checked_Nodes(ByVal Nodes As TreeNodeCollection) As Object
        For Each node As TreeNode In Nodes
            If node.Checked Then
                ncol.Add(node.Tag)
                If node.Nodes.Count > 0 Then
                    Get_Sub_Nodes(node.Nodes)
                End If
            Else
                Get_Checked_Nodes(node.Nodes)
            End If
        Next
    End Function
    ''' <summary>
    ''' Adds the Tag of every node in the collection and all of its descendants, depth-first,
    ''' whether or not they are checked.
    ''' </summary>
    Public Function Get_Sub_Nodes(ByVal Nodes As TreeNodeCollection) As Object
        For Each node As TreeNode In Nodes
            ncol.Add(node.Tag)
            If node.Nodes.Count > 0 Then
                Get_Sub_Nodes(node.Nodes)
            End If
        Next
    End Function
    ''' <summary>
    ''' At this top level, a checked node adds only its own Tag, and its children are then searched
    ''' with Get_Checked_Nodes. So checked root A with an unchecked child B yields just A, while a
    ''' checked child B with an unchecked grandchild C yields B and C. The returned count includes
    ''' anything already in ncol, which is why the caller clears it first.
    ''' </summary>
    Public Function Get_Checked_Nodes_Count(ByVal Nodes As TreeNodeCollection) As Integer
        For Each node As TreeNode In Nodes
            If node.Checked Then
                ncol.Add(node.Tag)
            End If
            Get_Checked_Nodes(node.Nodes)
        Next
        Return ncol.Count
    End Function
    Private Sub TSBtnQuit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TSBtnQuit.Click
        ' Cancelling returns Abort rather than Cancel and leaves SelectedValues as it stands.
        Me.DialogResult = Windows.Forms.DialogResult.Abort
        Me.Close()
    End Sub

    Private Sub BeendenToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BeendenToolStripMenuItem.Click
        TSBtnQuit_Click(sender, e)
    End Sub
End Class
