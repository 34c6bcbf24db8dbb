Imports Visio = Microsoft.Office.Interop.Visio

''' <summary>The add-in's start and the drawing's setup, through Connect as the host joins it.</summary>
Public Class StartTests

    <Fact>
    Public Sub AddInStartsForTheMarkedDrawingAndNotForAnUnmarkedOne()
        Dim visApp As Visio.Application = StartVisio()
        Dim plain As Visio.Document = visApp.Documents.Add("")
        ' MenuCaptions is empty when the document has no drawing menus of its own, so the add-in
        ' left this unmarked document alone.
        Assert.Empty(MenuCaptions(plain))

        Dim marked As Visio.Document = OpenDrawing(visApp)
        Assert.Contains("NetDoc AD", MenuCaptions(marked))
    End Sub

    <Fact>
    Public Sub ClosingTheLastMarkedDrawingEndsTheAppAndAMarkedDrawingStartsItAgain()
        Dim visApp As Visio.Application = StartVisio()
        OpenDrawing(visApp).Close()
        ' The licence object is read after the only marked drawing has closed; reopening must
        ' replace it.
        Dim firstLicense As ZendeVex.Products.License = ZendeVex.Products.App.NdadLicense

        Dim again As Visio.Document = OpenDrawing(visApp)
        Assert.Contains("NetDoc AD", MenuCaptions(again))
        ' A different License object shows that the app was set up again on reopen rather than
        ' reused.
        Assert.NotSame(firstLicense, ZendeVex.Products.App.NdadLicense)
    End Sub

    <Fact>
    Public Sub DrawingGetsTheMenuBeforeHelpThePageLayoutAndTheExplorer()
        Dim doc As Visio.Document = OpenDrawing(StartVisio())

        Dim captions As List(Of String) = MenuCaptions(doc)
        ' The NetDoc AD menu must sit directly before &Help in the drawing menu set.
        Assert.Equal(captions.IndexOf("&Help") - 1, captions.IndexOf("NetDoc AD"))
        ' The menu item carries the same marker prefix that DemoSession.Command queues, with no
        ' shape ID appended.
        Assert.Equal("ZendeVex.Products.NetDocAD.Expand", NetDocMenuItem(doc, "Expand").AddOnArgs)
        Assert.Equal(-1, NetDocMenuItem(doc, "Show AD Explorer").State)

        Dim pageSheet As Visio.Shape = doc.Pages(1).PageSheet
        Assert.Equal(2, pageSheet.Cells("PlaceStyle").ResultIU)
        Assert.Equal(6, pageSheet.Cells("RouteStyle").ResultIU)

        Dim captionsOfBars As New List(Of String)
        ' The explorer is looked for by caption among the child windows of the active window.
        For Each bar As Visio.Window In doc.Application.ActiveWindow.Windows
            captionsOfBars.Add(bar.Caption)
        Next
        Assert.Contains("AD Explorer", captionsOfBars)
    End Sub
End Class
