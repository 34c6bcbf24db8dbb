Imports Extensibility
Imports Visio = Microsoft.Office.Interop.Visio

''' <summary>
''' Starts the add-in as the host program does: the Visio stand-in, the add-in made by its ProgId
''' and connected, then the NetDoc AD drawing.
''' </summary>
Friend Module Host
    Friend ReadOnly BinDir As String = IO.Path.GetDirectoryName(GetType(Host).Assembly.Location)
    Friend Const Domain As String = "EXAMPLE"
    Friend Const User As String = "alice"
    Friend Const Password As String = "Passw0rd!"

    Friend Function StartVisio() As Visio.Application
        Dim visApp As New Visio.Application
        Dim addIn As IDTExtensibility2 = CType(CreateObject("NetDocAD.Connect"), IDTExtensibility2)
        addIn.OnConnection(visApp, ext_ConnectMode.ext_cm_Startup, addIn, Nothing)
        Return visApp
    End Function

    Friend Function OpenDrawing(ByVal visApp As Visio.Application) As Visio.Document
        Return visApp.Documents.Open(IO.Path.Combine(BinDir, "NetDocAD.vdx"))
    End Function

    ''' <summary>The AD Explorer of a newly opened drawing.</summary>
    Friend Function OpenExplorer() As ZendeVex.Products.ExplorerForm
        OpenDrawing(StartVisio())
        Return LastExplorer()
    End Function

    Friend Function LastExplorer() As ZendeVex.Products.ExplorerForm
        Dim explorer As ZendeVex.Products.ExplorerForm = Nothing
        For Each f As Form In Application.OpenForms
            If TypeOf f Is ZendeVex.Products.ExplorerForm Then explorer = CType(f, ZendeVex.Products.ExplorerForm)
        Next
        Return explorer
    End Function

    ''' <summary>The drawing menu set's menus of the document, by caption.</summary>
    Friend Function MenuCaptions(ByVal doc As Visio.Document) As List(Of String)
        Dim captions As New List(Of String)
        If doc.CustomMenus Is Nothing Then Return captions
        Dim menus As Visio.Menus = doc.CustomMenus.MenuSets.ItemAtID(Visio.VisUIObjSets.visUIObjSetDrawing).Menus
        For i As Integer = 0 To menus.Count - 1
            captions.Add(menus(i).Caption)
        Next
        Return captions
    End Function

    Friend Function NetDocMenuItem(ByVal doc As Visio.Document, ByVal caption As String) As Visio.MenuItem
        Dim menus As Visio.Menus = doc.CustomMenus.MenuSets.ItemAtID(Visio.VisUIObjSets.visUIObjSetDrawing).Menus
        Dim items As Visio.MenuItems = menus(MenuCaptions(doc).IndexOf("NetDoc AD")).MenuItems
        For i As Integer = 0 To items.Count - 1
            If items(i).Caption = caption Then Return items(i)
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Runs the call and answers the first modal dialog of type T that it shows, once shown;
    ''' True when a dialog was answered.
    ''' </summary>
    Friend Function Answer(Of T As Form)(ByVal answerDialog As Action(Of T), ByVal work As Action) As Boolean
        Dim answered As Boolean = False
        Dim timer As New Timer With {.Interval = 50}
        AddHandler timer.Tick, Sub()
                                   For Each f As Form In Application.OpenForms
                                       If TypeOf f Is T AndAlso f.Visible AndAlso f.Modal Then
                                           timer.Stop()
                                           answered = True
                                           answerDialog(CType(f, T))
                                           Exit For
                                       End If
                                   Next
                               End Sub
        timer.Start()
        Try
            work()
        Finally
            timer.Stop()
            timer.Dispose()
        End Try
        Return answered
    End Function

    Friend Function FindControl(Of T As Control)(ByVal parent As Control, ByVal name As String) As T
        Return CType(parent.Controls.Find(name, True)(0), T)
    End Function
End Module

''' <summary>The add-in started for its drawing and logged in to the domain in demo mode.</summary>
Friend Class DemoSession
    Friend ReadOnly VisApp As Visio.Application
    Friend ReadOnly Doc As Visio.Document
    Friend ReadOnly Explorer As ZendeVex.Products.ExplorerForm

    Friend Sub New()
        VisApp = StartVisio()
        Doc = OpenDrawing(VisApp)
        Explorer = LastExplorer()
        FindControl(Of Button)(Explorer, "uxDemoMode").PerformClick()
        FindControl(Of TextBox)(Explorer, "uxTxtUser").Text = User
        FindControl(Of TextBox)(Explorer, "uxTxtPass").Text = Password
        FindControl(Of Button)(Explorer, "uxOK").PerformClick()
    End Sub

    Friend ReadOnly Property Page As Visio.Page
        Get
            Return Doc.Pages(1)
        End Get
    End Property

    ''' <summary>Sends a NetDoc AD command, as a menu item (no shape ID) or a shape's action does.</summary>
    Friend Sub Command(ByVal name As String, Optional ByVal shapeId As Integer = 0)
        VisApp.QueueMarkerEvent("ZendeVex.Products.NetDocAD." & name & If(shapeId > 0, "|" & shapeId, ""))
    End Sub

    ''' <summary>The explorer's tree node of the AD path, under the domain root.</summary>
    Friend Function TreeNode(ByVal adPath As String) As ZendeVex.Products.TreeNodeAd
        For Each node As ZendeVex.Products.TreeNodeAd In Explorer.AdTreeView.Nodes(0).Nodes
            If node.AdPath = adPath Then Return node
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' A shape of the node, as a master dropped from the explorer leaves it before the add-in
    ''' takes it over: the master of the node's class with the node's path and domain.
    ''' </summary>
    Friend Function DrawNode(ByVal adPath As String) As Visio.Shape
        Dim node As ZendeVex.Products.NdadNode = ZendeVex.Products.NodeCreator.GetNdadNode(Domain, adPath, False)
        Dim shp As Visio.Shape = Page.Drop(node.GetVisioMaster(Doc), 4, 8)
        shp.Cells("User.NDAD_ADPath").FormulaU = """" & adPath & """"
        shp.Cells("User.NDAD_ADPath.Prompt").FormulaU = """" & Domain & """"
        Return shp
    End Function
End Class

Friend Module Cells
    Friend Function Text(ByVal shp As Visio.Shape, ByVal cellName As String) As String
        Return shp.Cells(cellName).ResultStr(Visio.VisUnitCodes.visNoCast)
    End Function

    ''' <summary>The first shape on the page with the AD path.</summary>
    Friend Function ShapeOf(ByVal page As Visio.Page, ByVal adPath As String) As Visio.Shape
        For Each shp As Visio.Shape In page.Shapes
            If shp.CellExists("User.NDAD_ADPath", 0) <> 0 AndAlso Text(shp, "User.NDAD_ADPath") = adPath Then Return shp
        Next
        Return Nothing
    End Function

    Friend Function Connectors(ByVal page As Visio.Page) As Integer
        Dim count As Integer = 0
        For Each shp As Visio.Shape In page.Shapes
            If shp.OneD <> 0 Then count += 1
        Next
        Return count
    End Function
End Module
