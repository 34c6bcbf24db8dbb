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
    ''' Runs the call and answers the first modal dialog of type T that it shows, once shown.
    ''' </summary>
    Friend Sub Answer(Of T As Form)(ByVal answerDialog As Action(Of T), ByVal work As Action)
        Dim timer As New Timer With {.Interval = 50}
        AddHandler timer.Tick, Sub()
                                   For Each f As Form In Application.OpenForms
                                       If TypeOf f Is T AndAlso f.Visible AndAlso f.Modal Then
                                           timer.Stop()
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
    End Sub

    Friend Function FindControl(Of T As Control)(ByVal parent As Control, ByVal name As String) As T
        Return CType(parent.Controls.Find(name, True)(0), T)
    End Function
End Module
