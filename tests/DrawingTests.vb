Imports ZendeVex.Products
Imports Visio = Microsoft.Office.Interop.Visio

''' <summary>Dropping a tree on the drawing and the shape commands, in demo mode.</summary>
Public Class DrawingTests
    Private Const SalesPath As String = "LDAP://localhost/OU=Sales,DC=example,DC=test"
    Private Const TeamPath As String = "LDAP://localhost/CN=Sales Team,OU=Sales,DC=example,DC=test"
    Private Const BobPath As String = "LDAP://localhost/CN=Bob Seller,OU=Sales,DC=example,DC=test"
    ''' <summary>
    ''' The expand test below relies on this container having more than 25 children.
    ''' </summary>
    Private Const UsersPath As String = "LDAP://localhost/CN=Users,DC=example,DC=test"

    ''' <summary>
    ''' Draws the Sales Team group and expands it by its shape ID. This leaves the group, its two
    ''' members and two connectors on the page, which later tests count on.
    ''' </summary>
    Private Shared Function ExpandedTeam(ByVal s As DemoSession) As Visio.Shape
        Dim team As Visio.Shape = s.DrawNode(TeamPath)
        s.Command("Expand", team.ID)
        Return team
    End Function

    ''' <summary>The drawing window's Custom Properties window, or Nothing while it is closed.</summary>
    Private Shared Function PropsWindow(ByVal s As DemoSession) As Visio.Window
        ' Searches the active drawing window's subwindows by the fixed ID 1658.
        For Each win As Visio.Window In s.VisApp.ActiveWindow.Windows
            If win.ID = 1658 Then Return win
        Next
        Return Nothing
    End Function

    <Fact>
    Public Sub DroppingATreeNodeDrawsItWithItsExpandedDescendants()
        Dim s As New DemoSession
        Dim sales As TreeNodeAd = s.TreeNode(SalesPath)
        sales.Expand()
        ' The drag itself is a modal drag loop: the drop goes to a drawing that only this test's
        ' NDAD_VisioDoc handles, with the dragged node and master that the drag hands over.
        Dim drawing As Visio.Document = s.VisApp.Documents.Add("")
        ' Wrapping the new drawing in NDAD_VisioDoc attaches the drop handling. DraggedTreeNode
        ' has to be set before the Drop below, which is what the handler reacts to.
        Dim dropped As New NDAD_VisioDoc(drawing)
        dropped.DraggedTreeNode = sales
        ' The master comes from the Sales node for this same drawing and lands at 4, 8 on page 1;
        ' Drop returns the top shape that the assertions check.
        Dim top As Visio.Shape = drawing.Pages(1).Drop(NodeCreator.GetNdadNode(Domain, SalesPath, False).GetVisioMaster(drawing), 4, 8)

        Assert.Equal("Demo: OU=S----", top.Text)
        Assert.Equal(Domain, Text(top, "User.NDAD_ADPath.Prompt"))
        ' Sales was expanded in the tree, so it is drawn with state 1. Sales Team was left
        ' unexpanded and gets 0, the value Collapse leaves in a later test, and Bob Seller, a
        ' user, gets 2.
        Assert.Equal("1", Text(top, "User.NDAD_ExpansionState"))
        Dim bob As Visio.Shape = ShapeOf(drawing.Pages(1), BobPath)
        Assert.Equal("2", Text(bob, "User.NDAD_ExpansionState"))
        Assert.Equal("0", Text(ShapeOf(drawing.Pages(1), TeamPath), "User.NDAD_ExpansionState"))
        ' Property values are joined with the separator /;/, and demo mode shows each of them as
        ' Demo value.
        Assert.StartsWith("Demo value/;/Demo value", Text(bob, "Prop.NDAD_ADPropValues"))
        ' There are three connectors, one from Sales to each of its three children, and none from
        ' the unexpanded Sales Team.
        Assert.Equal(3, Connectors(drawing.Pages(1)))
        ' Children are placed below their parent, and a smaller PinY is lower on the page.
        Assert.True(bob.Cells("PinY").ResultIU < top.Cells("PinY").ResultIU)
        Assert.Same(top, s.VisApp.ActiveWindow.Selection(1))
    End Sub

    <Fact>
    Public Sub ExpandAndCollapseFromTheMenuActOnTheSelectedShape()
        Dim s As New DemoSession
        Dim team As Visio.Shape = s.DrawNode(TeamPath)
        s.VisApp.ActiveWindow.Select(team, Visio.VisSelectArgs.visSelect)

        ' With no shape ID the command acts on the selected shape, and Sales Team's two members
        ' give two connectors.
        s.Command("Expand")
        Assert.Equal("1", Text(team, "User.NDAD_ExpansionState"))
        Assert.NotNull(ShapeOf(s.Page, BobPath))
        Assert.Equal(2, Connectors(s.Page))

        ' Collapse deletes the members together with their connectors and sets the state back to
        ' 0.
        s.Command("Collapse")
        Assert.Equal("0", Text(team, "User.NDAD_ExpansionState"))
        Assert.Null(ShapeOf(s.Page, BobPath))
        Assert.Equal(0, Connectors(s.Page))
    End Sub

    <Fact>
    Public Sub DoubleClickExpandsAndCollapses()
        Dim s As New DemoSession
        Dim team As Visio.Shape = s.DrawNode(TeamPath)
        ' The state is forced to 0 first, so the first double click is an expand and the second a
        ' collapse, whatever state DrawNode left.
        team.Cells("User.NDAD_ExpansionState").FormulaU = "0"
        s.VisApp.ActiveWindow.Select(team, Visio.VisSelectArgs.visSelect)

        team.Cells("EventDblClick").Trigger()
        Assert.Equal(2, Connectors(s.Page))
        team.Cells("EventDblClick").Trigger()
        Assert.Equal(0, Connectors(s.Page))
    End Sub

    <Fact>
    Public Sub RefreshOfANodeGoneFromTheDirectoryTellsAndHighlightsIt()
        Dim s As New DemoSession
        Dim bob As Visio.Shape = s.DrawNode(BobPath)
        ' Points the shape at a path that is not in the directory; the formula keeps the quotes
        ' that a string value needs.
        bob.Cells("User.NDAD_ADPath").FormulaU = """LDAP://localhost/CN=Gone,OU=Sales,DC=example,DC=test"""

        ' Refresh shows a message box, which the first action closes, and Answer must report that
        ' the box appeared.
        Assert.True(Answer(Of Form)(Sub(box) box.Close(), Sub() s.Command("Refresh", bob.ID)))
        Dim highlights As Integer = 0
        ' Highlights are found by their Data1 text, and exactly one is expected for the one
        ' missing node.
        For Each shp As Visio.Shape In s.Page.Shapes
            If shp.Data1 = "ZendeVex.Products.Shapes.ErrorHighlight" Then highlights += 1
        Next
        Assert.Equal(1, highlights)
    End Sub

    <Fact>
    Public Sub SelectAllChildrenAndLayoutChildren()
        Dim s As New DemoSession
        Dim team As Visio.Shape = ExpandedTeam(s)
        Dim bob As Visio.Shape = ShapeOf(s.Page, BobPath)
        ' Bob is moved to PinX 20, so the layout has to bring him back near the group.
        bob.Cells("PinX").ResultIU = 20

        s.Command("SelAllChildren", team.ID)
        ' The five shapes are the group, its two members and the two connectors between them.
        Assert.Equal(5, s.VisApp.ActiveWindow.Selection.Count)

        s.Command("LayoutChildren", team.ID)
        ' After the layout, Bob's PinX lies within one unit of the group's.
        Assert.True(Math.Abs(bob.Cells("PinX").ResultIU - team.Cells("PinX").ResultIU) < 1)

        ' With no shape ID, the selected shape's children.
        bob.Cells("PinX").ResultIU = 20
        ' Only the group is selected, so the command without an ID lays out its children.
        s.VisApp.ActiveWindow.DeselectAll()
        s.VisApp.ActiveWindow.Select(team, Visio.VisSelectArgs.visSelect)
        s.Command("LayoutChildren")
        Assert.True(Math.Abs(bob.Cells("PinX").ResultIU - team.Cells("PinX").ResultIU) < 1)
    End Sub

    <Fact>
    Public Sub LayoutSelectionAndLayoutPagePlaceChildrenBelowTheirParent()
        Dim s As New DemoSession
        Dim team As Visio.Shape = ExpandedTeam(s)
        Dim bob As Visio.Shape = ShapeOf(s.Page, BobPath)
        ' Bob is moved to PinY 20, and each layout command must bring him back below the group.
        bob.Cells("PinY").ResultIU = 20
        s.VisApp.ActiveWindow.DeselectAll()
        s.VisApp.ActiveWindow.Select(bob, Visio.VisSelectArgs.visSelect)

        ' LayoutSel works from the selection, which holds only Bob here.
        s.Command("LayoutSel")
        Assert.True(bob.Cells("PinY").ResultIU < team.Cells("PinY").ResultIU)

        bob.Cells("PinY").ResultIU = 20
        s.Command("LayoutPage")
        Assert.True(bob.Cells("PinY").ResultIU < team.Cells("PinY").ResultIU)
    End Sub

    <Fact>
    Public Sub TextSizesSetTheNdadStyle()
        Dim s As New DemoSession
        s.DrawNode(TeamPath)
        s.Command("TextLarge")
        ' Char.Size is read in inches, so 10 points is 10/72, about 0.138889, compared to six
        ' decimal places; the small size is 4/72.
        Assert.Equal(10 / 72, s.Doc.Styles.ItemU("NDAD").CellsU("Char.Size").ResultIU, 6)
        s.Command("TextSmall")
        Assert.Equal(4 / 72, s.Doc.Styles.ItemU("NDAD").CellsU("Char.Size").ResultIU, 6)
    End Sub

    <Fact>
    Public Sub ShowWindowsTogglesTheWindowsAndTheirMenuChecks()
        Dim s As New DemoSession
        Dim explorerBar As Visio.Window = Nothing
        For Each win As Visio.Window In s.VisApp.ActiveWindow.Windows
            If win.Caption = "AD Explorer" Then explorerBar = win
        Next

        ' The first command hides both the explorer bar window and the Explorer form and clears
        ' the menu check (State 0). The second shows them again and sets the check (State -1).
        s.Command("ADExplorerWin")
        Assert.False(explorerBar.Visible)
        Assert.False(s.Explorer.Visible)
        Assert.Equal(0, NetDocMenuItem(s.Doc, "Show AD Explorer").State)
        s.Command("ADExplorerWin")
        Assert.True(explorerBar.Visible)
        Assert.Equal(-1, NetDocMenuItem(s.Doc, "Show AD Explorer").State)

        ' The properties window starts open, so this first command closes it and PropsWindow finds
        ' nothing.
        s.Command("ADPropsWin")
        Assert.Null(PropsWindow(s))
        Assert.Equal(0, NetDocMenuItem(s.Doc, "Show AD Properties").State)
        ' Back to the drawing from another one, whose windows open and close meanwhile.
        s.VisApp.Documents.Add("").Close()
        ' Opening and closing another drawing must not change this drawing's menu check.
        Assert.Equal(0, NetDocMenuItem(s.Doc, "Show AD Properties").State)
        s.Command("ADPropsWin")
        Assert.True(PropsWindow(s).Visible)
        Assert.Equal(-1, NetDocMenuItem(s.Doc, "Show AD Properties").State)
    End Sub

    <Fact>
    Public Sub ADPropertiesSelectsTheShapeAndShowsItsProperties()
        Dim s As New DemoSession
        Dim team As Visio.Shape = s.DrawNode(TeamPath)
        Dim bob As Visio.Shape = s.DrawNode(BobPath)
        ' This closes the properties window, which starts open, so the action below has to show it
        ' again.
        s.Command("ADPropsWin")
        s.VisApp.ActiveWindow.Select(bob, Visio.VisSelectArgs.visSelect)

        ' The shape's ADProps action replaces the selection of Bob with the group alone and shows
        ' the window.
        team.Cells("Actions.ADProps.Action").Trigger()
        Assert.Same(team, s.VisApp.ActiveWindow.Selection(1))
        Assert.Equal(1, s.VisApp.ActiveWindow.Selection.Count)
        Assert.True(PropsWindow(s).Visible)
    End Sub

    <Fact>
    Public Sub CalloutShowsTheCheckedPropertiesAndConfigureChangesThem()
        Dim s As New DemoSession
        Dim team As Visio.Shape = s.DrawNode(TeamPath)
        ' Three property names are joined by /;/, so indices 0, 1 and 2 stand for cn, member and
        ' name.
        team.Cells("Prop.NDAD_ADPropNames").FormulaU = """cn/;/member/;/name"""
        ' In the dialog, None clears every check and then only the second item (index 1, member)
        ' is checked, so the callout's User.indices becomes 1.
        Answer(Of FormCheckedItems)(
            Sub(dlg)
                FindControl(Of Button)(dlg, "uxCmdNone").PerformClick()
                FindControl(Of ListView)(dlg, "uxLstView").Items(1).Checked = True
                FindControl(Of Button)(dlg, "uxCmdOk").PerformClick()
            End Sub,
            Sub() s.Command("ADCallout", team.ID))
        ' The callout is the page's last shape, the one added most recently.
        Dim callout As Visio.Shape = s.Page.Shapes(s.Page.Shapes.Count)
        Assert.Equal("NDAD_Callout", callout.Master.NameU)
        Assert.Equal("1", Text(callout, "User.indices"))

        ' The callout's own configure action opens the dialog again; All checks all three items,
        ' which gives indices 0;1;2 joined by semicolons.
        Answer(Of FormCheckedItems)(
            Sub(dlg)
                FindControl(Of Button)(dlg, "uxCmdAll").PerformClick()
                FindControl(Of Button)(dlg, "uxCmdOk").PerformClick()
            End Sub,
            Sub() callout.Cells("Actions.ConfigCallout.Action").Trigger())
        Assert.Equal("0;1;2", Text(callout, "User.indices"))
    End Sub

    <Fact>
    Public Sub ExpandingToMoreThan25NodesAsksFirst()
        Dim s As New DemoSession
        Dim users As Visio.Shape = s.DrawNode(UsersPath)

        ' The question is answered No, so nothing is drawn and no connectors appear.
        Dim asked As Boolean = Answer(Of Form)(Sub(box) box.DialogResult = DialogResult.No, Sub() s.Command("Expand", users.ID))
        Assert.True(asked)
        Assert.Equal(0, Connectors(s.Page))
    End Sub

    <Fact>
    Public Sub DeletingAShapeDeletesItsSubtreeOnceIdleAndUpdatesItsParent()
        Dim s As New DemoSession
        Dim sales As Visio.Shape = s.DrawNode(SalesPath)
        ' Sales's three children give three connectors and Sales Team's two members give two more,
        ' making five.
        s.Command("Expand", sales.ID)
        Dim team As Visio.Shape = ShapeOf(s.Page, TeamPath)
        s.Command("Expand", team.ID)
        Assert.Equal(5, Connectors(s.Page))

        s.VisApp.ActiveWindow.DeselectAll()
        s.VisApp.ActiveWindow.Select(team, Visio.VisSelectArgs.visSelect)
        ' Runs the command through the application, as the menu would, with only the group
        ' selected.
        s.VisApp.DoCmd(1023)

        Assert.Null(ShapeOf(s.Page, TeamPath))
        ' What is left is Sales, its two other children and their two connectors, which makes five
        ' shapes; the group's members and their connectors went with it.
        Assert.Equal(2, Connectors(s.Page))
        Assert.Equal(5, s.Page.Shapes.Count)
        ' Sales has lost a drawn child, so it is now in state 3.
        Assert.Equal("3", Text(sales, "User.NDAD_ExpansionState"))
    End Sub

    <Fact>
    Public Sub GluingAConnectorByHandUpdatesTheExpansionState()
        Dim s As New DemoSession
        Dim team As Visio.Shape = ExpandedTeam(s)
        ' FromConnects lists the connects glued to the group, and the FromSheet of the first one
        ' is a connector from the expansion.
        Dim connector As Visio.Shape = team.FromConnects(1).FromSheet

        ' Clearing BegTrigger detaches the connector's begin end from the group, which puts the
        ' group in state 3. Restoring the _XFTRIGGER formula on the group's EventXFMod glues it
        ' again and gives 1.
        connector.Cells("BegTrigger").FormulaU = ""
        Assert.Equal("3", Text(team, "User.NDAD_ExpansionState"))
        connector.Cells("BegTrigger").FormulaU = "_XFTRIGGER(" & team.NameID & "!EventXFMod)"
        Assert.Equal("1", Text(team, "User.NDAD_ExpansionState"))

        ' A connector from a member back to the group closes a loop: the state stands, and
        ' collapsing the group ends, with the members and every connector deleted.
        Dim back As Visio.Shape = s.Page.Drop(s.VisApp.ConnectorToolDataObject, 0, 0)
        ' This connector begins at Bob and ends at the group, the reverse of the expansion
        ' connectors, whose begin ends are on the group.
        back.Cells("BegTrigger").FormulaU = "_XFTRIGGER(" & ShapeOf(s.Page, BobPath).NameID & "!EventXFMod)"
        back.Cells("EndTrigger").FormulaU = "_XFTRIGGER(" & team.NameID & "!EventXFMod)"
        Assert.Equal("1", Text(team, "User.NDAD_ExpansionState"))
        s.Command("Collapse", team.ID)
        Assert.Null(ShapeOf(s.Page, BobPath))
        Assert.Equal(0, Connectors(s.Page))
    End Sub
End Class
