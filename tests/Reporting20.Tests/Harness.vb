Imports System.IO
Imports System.Reflection

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Starts the program's globals once through its own start (Init_Globals) on the stand-ins that
''' stubs/start.sh runs, and drives its windows.
''' </summary>
Public Module Harness
    ''' <summary>
    ''' Set only after Init_Globals has returned True, so a start that fails is tried again by the
    ''' next test instead of being skipped.
    ''' </summary>
    Private started As Boolean

    Public Sub StartProgram()
        If started Then Return
        Dim dir As New DirectoryInfo(AppContext.BaseDirectory)
        ' Walks up from the test binary's folder to the first folder holding
        ' .run/Reporting20.conn; with no such folder up to the root, Parent gives Nothing and the
        ' next loop test throws.
        While Not File.Exists(Path.Combine(dir.FullName, ".run", "Reporting20.conn"))
            dir = dir.Parent
        End While
        Assert.True(Init_Globals(New String() {Path.Combine(dir.FullName, ".run", "Reporting20.conn")}))
        started = True
    End Sub

    Public Function OpenMainWindow() As FrmReportSelect
        StartProgram()
        Dim f As New FrmReportSelect
        f.Show()
        ' Lets the form's Load handler and pending messages run before the test reads or clicks
        ' its controls.
        Application.DoEvents()
        Return f
    End Function

    Public Function FindNode(nodes As TreeNodeCollection, text As String) As TreeNode
        For Each n As TreeNode In nodes
            If n.Text = text Then Return n
            Dim found = FindNode(n.Nodes, text)
            If found IsNot Nothing Then Return found
        Next
        Return Nothing
    End Function

    Public Sub SelectReport(f As FrmReportSelect, name As String)
        ' FindNode searches depth first and takes the first node with exactly this text; a missing
        ' name gives Nothing, which clears the selection instead of failing here.
        f.TreeAuswertungen.SelectedNode = FindNode(f.TreeAuswertungen.Nodes, name)
        Application.DoEvents()
    End Sub

    ''' <summary>Picks an item of a combo box by its text, as a click in its list does.</summary>
    Public Sub PickItem(cb As ComboBox, text As String)
        ' FindStringExact ignores case and gives -1 for a missing text, which leaves no item
        ' selected.
        cb.SelectedIndex = cb.FindStringExact(text)
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Answers the next modal dialog from inside its message loop: once a modal form is open,
    ''' answer runs on it.
    ''' </summary>
    Public Sub AnswerDialog(answer As Action(Of Form))
        ' Must be called before the click that opens the dialog, since ShowDialog blocks that
        ' click; the Windows Forms timer ticks on the UI thread inside the dialog's message loop,
        ' polls every 50 ms and stops before answer so it fires only once.
        Dim t As New Timer With {.Interval = 50}
        AddHandler t.Tick, Sub()
                               Dim dialog = Application.OpenForms.Cast(Of Form)().FirstOrDefault(Function(d) d.Modal)
                               If dialog Is Nothing Then Return
                               t.Stop()
                               answer(dialog)
                           End Sub
        t.Start()
    End Sub

    Public Function Controls(Of T As Control)(parent As Control) As IEnumerable(Of T)
        ' Recursive: each child's own descendants come before the child itself in the result.
        Return parent.Controls.Cast(Of Control)().SelectMany(Function(c) Controls(Of T)(c).Concat(If(TypeOf c Is T, {DirectCast(c, T)}, {})))
    End Function

    Public Function OpenForm(Of T As Form)() As T
        ' Gives the most recently opened form of that type and throws when none is open.
        Return Application.OpenForms.OfType(Of T)().Last()
    End Function

    Public Sub CloseAll()
        For Each f In Application.OpenForms.Cast(Of Form)().ToList()
            f.Dispose()
        Next
    End Sub

    Public Function CallPrivate(target As Object, name As String, ParamArray args As Object()) As Object
        Try
            Return target.GetType().GetMethod(name, BindingFlags.NonPublic Or BindingFlags.Public Or BindingFlags.Instance).Invoke(target, args)
        Catch ex As TargetInvocationException
            ' Unwraps the reflection wrapper so tests can assert on the exception the method
            ' itself threw.
            Throw ex.InnerException
        End Try
    End Function

    Public Function PrivateField(target As Object, name As String) As Object
        Return target.GetType().GetField(name, BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(target)
    End Function

    Public Function ItemTexts(cb As ComboBox) As String()
        Return cb.Items.Cast(Of Object)().Select(Function(o) cb.GetItemText(o)).ToArray()
    End Function

    Public Function GridRows(grid As DataGridView, column As String) As String()
        Return grid.Rows.Cast(Of DataGridViewRow)().Select(Function(r) CStr(r.Cells(column).Value)).ToArray()
    End Function
End Module
