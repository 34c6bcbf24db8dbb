Imports ZendeVex.Products

''' <summary>The AD Explorer: demo mode's login and the domain's tree.</summary>
Public Class ExplorerTests
    Private Const SalesPath As String = "LDAP://localhost/OU=Sales,DC=example,DC=test"

    <Fact>
    Public Sub DemoModeLogsInToTheFixedDomainAndShowsItsTreeMasked()
        ' Demo mode fixes the domain to the test domain and locks the domain box.
        Dim explorer As ExplorerForm = OpenExplorer()
        FindControl(Of Button)(explorer, "uxDemoMode").PerformClick()
        Dim domainBox As ComboBox = FindControl(Of ComboBox)(explorer, "uxCmbDomain")
        Assert.Equal(Domain, domainBox.Text)
        Assert.False(domainBox.Enabled)

        FindControl(Of TextBox)(explorer, "uxTxtUser").Text = User
        FindControl(Of TextBox)(explorer, "uxTxtPass").Text = Password
        FindControl(Of Button)(explorer, "uxOK").PerformClick()

        Dim root As TreeNodeAd = CType(explorer.AdTreeView.Nodes(0), TreeNodeAd)
        ' DC=example has ten characters: the first four are kept and the other six become dashes.
        Assert.Equal("Demo: DC=e------", root.Text)
        Assert.True(root.IsExpanded)
        ' The root was expanded on login, so its first child is a real node and not the dummy
        ' placeholder.
        Assert.False(CType(root.Nodes(0), TreeNodeAd).IsDummy)
    End Sub

    <Fact>
    Public Sub CancellingTheLoginLeavesDemoMode()
        Dim explorer As ExplorerForm = OpenExplorer()
        FindControl(Of Button)(explorer, "uxDemoMode").PerformClick()
        FindControl(Of Button)(explorer, "uxCancel").PerformClick()

        ' Cancelling the login turns demo mode off and shows the demo mode button again.
        Assert.False(App.NdadLicense.IsDemoMode)
        Assert.True(FindControl(Of Button)(explorer, "uxDemoMode").Visible)
    End Sub

    <Fact>
    Public Sub ExpandingLevelsLoadsChildrenOnFirstExpandAndCollapseAllCloses()
        Dim session As New DemoSession
        Dim tree As TreeViewAd = session.Explorer.AdTreeView
        Dim sales As TreeNodeAd = session.TreeNode(SalesPath)
        ' Before any expand, Sales holds only a dummy child.
        Assert.True(sales.HasDummyChild)

        ' ExpandLevels works from the selected node. Two levels from the domain root reach Sales,
        ' which then loads its three real children in place of the dummy.
        tree.SelectedNode = tree.Nodes(0)
        tree.ExpandLevels(2)
        Assert.True(sales.IsExpanded)
        Assert.False(sales.HasDummyChild)
        Assert.Equal(3, sales.Nodes.Count)

        tree.CollapseAll()
        ' CollapseAll leaves the root itself collapsed.
        Assert.False(tree.Nodes(0).IsExpanded)
    End Sub
End Class
