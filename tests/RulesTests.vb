Imports ZendeVex.Products
Imports Visio = Microsoft.Office.Interop.Visio

''' <summary>The rules that the drawing's jobs rest on.</summary>
Public Class RulesTests
    ''' <summary>
    ''' Both paths sit under OU=Sales, so expanding the Sales OU draws the team among its children.
    ''' </summary>
    Private Const TeamPath As String = "LDAP://localhost/CN=Sales Team,OU=Sales,DC=example,DC=test"
    Private Const BobPath As String = "LDAP://localhost/CN=Bob Seller,OU=Sales,DC=example,DC=test"

    <Fact>
    Public Sub ExpansionStateIsInfoExpandOrAmbiguousFromTheDirectoryAndTheDrawnChildren()
        Dim s As New DemoSession
        Dim bob As Visio.Shape = s.DrawNode(BobPath)
        Dim team As Visio.Shape = s.DrawNode(TeamPath)

        ' Neither shape has any drawn children yet, but they end up with different states. So the
        ' state depends on the directory entry, not only on what is drawn.
        Call New NDAD_Shape(bob).UpdateExpansionState()
        Assert.Equal("2", Text(bob, "User.NDAD_ExpansionState"))
        Call New NDAD_Shape(team).UpdateExpansionState()
        Assert.Equal("0", Text(team, "User.NDAD_ExpansionState"))

        ' As many drawn children as in the directory, but one of another path.
        s.Command("Expand", team.ID)
        ' After Expand, each child hangs off a connector glued to the team.
        ' FromConnects(1).FromSheet is the first such connector, and its second Connect leads to
        ' the child shape at the far end.
        Dim member As Visio.Shape = team.FromConnects(1).FromSheet.Connects(2).ToSheet
        ' Renaming one drawn child's path keeps the number of drawn children equal to the
        ' directory's but makes the paths differ, which is the case the expected state 3 checks.
        member.Cells("User.NDAD_ADPath").FormulaU = """LDAP://localhost/CN=Alice Admin,OU=IT,DC=example,DC=test"""
        Call New NDAD_Shape(team).UpdateExpansionState()
        Assert.Equal("3", Text(team, "User.NDAD_ExpansionState"))

        ' Only the immediate children count, not the grandchildren drawn below them.
        Dim sales As Visio.Shape = s.DrawNode("LDAP://localhost/OU=Sales,DC=example,DC=test")
        ' Expanding Sales, and then the team found at the far end of one of its connectors, draws
        ' the team's members one level below the Sales children.
        s.Command("Expand", sales.ID)
        For Each c As Visio.Connect In sales.FromConnects
            Dim child As Visio.Shape = c.FromSheet.Connects(2).ToSheet
            If Text(child, "User.NDAD_ADPath") = TeamPath Then s.Command("Expand", child.ID)
        Next
        Call New NDAD_Shape(sales).UpdateExpansionState()
        Assert.Equal("1", Text(sales, "User.NDAD_ExpansionState"))
    End Sub

    <Fact>
    Public Sub PropertyRowsAddedLaterShowTheListItemsOfTheirOwnNumber()
        Dim s As New DemoSession
        Dim team As Visio.Shape = s.DrawNode(TeamPath)
        ' This is one row past the default count, so the label is read from a row that
        ' AddCustomPropRows has to add rather than one that was already there.
        Dim last As Integer = UtilsBuildShape.DefaultAdPropRowCt + 1
        Dim names As New List(Of String)
        For i As Integer = 0 To last
            names.Add("name" & i)
        Next
        ' The list holds last + 1 names, indexed 0 to last, joined with the /;/ separator the test
        ' also splits on.
        team.Cells("Prop.NDAD_ADPropNames").FormulaU = """" & String.Join("/;/", names) & """"

        UtilsBuildShape.AddCustomPropRows(team, last + 1)
        ' Asking for last + 1 rows makes the highest row number equal to last. Its label must be
        ' the list item at that same index.
        Assert.Equal("name" & last, Text(team, "Prop.NDAD_ADProp_" & last & ".Label"))
    End Sub

    <Fact>
    Public Sub PruneChildRemovesOnlyTheChildOfExactlyThatPath()
        Dim parent As New NdadNode(Domain, TeamPath)
        parent.AddChild(New NdadNode(Domain, BobPath))
        parent.AddChild(New NdadNode(Domain, "LDAP://localhost/CN=Carol Clerk,OU=Sales,DC=example,DC=test"))

        ' The upper-cased path matches neither child, so the comparison is case-sensitive and both
        ' children remain.
        parent.PruneChild(BobPath.ToUpper())
        Assert.Equal(2, parent.ChildCount(False))
        parent.PruneChild(BobPath)
        Assert.Equal(1, parent.ChildCount(False))
        Assert.NotEqual(BobPath, parent.Children(0).AdPath)
    End Sub

    <Fact>
    Public Sub PropertyListsAreSortedByNameWithValuesMaskedInDemoMode()
        Dim s As New DemoSession
        Dim names As String = Nothing
        Dim values As String = Nothing
        ' The demo session is what makes values come back masked. GetLists fills names and values
        ' as single joined strings, which the test splits on /;/.
        NodeCreator.GetNdadNode(Domain, BobPath, True).Properties.GetLists(names, values, MyResources.PropertyListSeparator)

        Dim nameList As String() = names.Split(New String() {"/;/"}, StringSplitOptions.None)
        Dim sorted As String() = CType(nameList.Clone(), String())
        ' The lists must already be in current-culture order; an ordinal sort can place mixed-case
        ' names differently.
        Array.Sort(sorted, StringComparer.CurrentCulture)
        Assert.Equal(sorted, nameList)
        Assert.Contains("sAMAccountName", nameList)
        For Each value As String In values.Split(New String() {"/;/"}, StringSplitOptions.None)
            Assert.Equal("Demo value", value)
        Next
    End Sub

    <Fact>
    Public Sub CheckedItemsSplitTheListsCheckTheVisibleIndicesAndCancelKeepsThem()
        Dim visApp As Visio.Application = StartVisio()
        OpenDrawing(visApp)
        Dim shown As New List(Of String)
        Dim result As String = Nothing
        Answer(Of FormCheckedItems)(
            Sub(dlg)
                For Each item As ListViewItem In FindControl(Of ListView)(dlg, "uxLstView").Items
                    shown.Add(item.SubItems(1).Text & "=" & item.SubItems(2).Text & If(item.Checked, "+", "-"))
                Next
                FindControl(Of ListView)(dlg, "uxLstView").Items(0).Checked = False
                FindControl(Of Button)(dlg, "uxCmdOk").PerformClick()
            End Sub,
            Sub() result = FormCheckedItems.GetVisibilityList("NetDoc AD", "a/;/b/;/c", "1/;/2", "0;2", "/;/", ";", visApp))
        Assert.Equal(New String() {"a=1+", "b=2-", "c=+"}, shown.ToArray())
        Assert.Equal("2", result)

        Answer(Of FormCheckedItems)(Sub(dlg) FindControl(Of Button)(dlg, "uxCmdCancel").PerformClick(),
                                    Sub() result = FormCheckedItems.GetVisibilityList("NetDoc AD", "a/;/b", "", "1", "/;/", ";", visApp))
        Assert.Equal("1", result)
    End Sub
End Class
