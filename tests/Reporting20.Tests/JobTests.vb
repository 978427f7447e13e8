''' <summary>One test a job, driven through the main window's controls.</summary>
Public Class JobTests
    Implements IDisposable

    Public Sub Dispose() Implements IDisposable.Dispose
        CloseAll()
    End Sub

    <Fact>
    Public Sub Window_opens_with_the_employees_tree_tooltips_and_security()
        Dim f = OpenMainWindow()
        Dim roots = f.TreeAuswertungen.Nodes.Cast(Of TreeNode)().Select(Function(n) n.Text).ToArray()
        Assert.Equal({"Verkauf", "Zeiterfassung", "Archiv"}, roots)
        Assert.NotNull(FindNode(f.TreeAuswertungen.Nodes, "TXP Stunden"))
        Assert.Null(FindNode(f.TreeAuswertungen.Nodes, "Lohnliste"))
        Dim tips = DirectCast(PrivateField(f, "tt"), QUAVAREL.VV.Utils.clsToolTips).MyTooltip
        Assert.Equal("Parameter unter einer Bezeichnung sichern", tips.GetToolTip(f.btnSave))
        Assert.Equal("Titelzeile des Crystal-Reports", tips.GetToolTip(f.txtTitel2))
        Assert.Equal("", tips.GetToolTip(f.BtnInitParam))
        Assert.False(f.checkboxprintparam.Enabled)
    End Sub
End Class
