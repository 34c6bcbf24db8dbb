Imports ZendeVex.Products

''' <summary>The licence check, its dialog, the log file and the add-in's resources.</summary>
Public Class LicenseTests

    ''' <summary>
    ''' Starting the host and opening the drawing makes the add-in run its licence check. The test
    ''' expects no licence file to be found, so the file is reported as not found, and the add-in is
    ''' neither licensed nor in demo mode.
    ''' </summary>
    <Fact>
    Public Sub MissingLicenceFileLeavesTheAddInNotLicensedAndNotInDemoMode()
        OpenDrawing(StartVisio())

        Assert.True(App.NdadLicense.IsFileNotFound)
        Assert.False(App.NdadLicense.IsLicensed)
        Assert.False(App.NdadLicense.IsDemoMode)
    End Sub

    <Fact>
    Public Sub AFileThatIsNotALicenceIsRefused()
        OpenDrawing(StartVisio())
        Dim path As String = IO.Path.GetTempFileName()
        IO.File.WriteAllText(path, "not a licence")
        Dim report As String = Nothing

        ' The temporary file holds only plain text, so TestOtherLicenseFile must return False for
        ' it.
        Assert.False(App.NdadLicense.TestOtherLicenseFile(path, report))
    End Sub

    <Fact>
    Public Sub ObtainLicenseOpensTheDialogWithThisDomainAndMachine()
        Dim explorer As ExplorerForm = OpenExplorer()
        Dim shown As New List(Of String)
        ' Answer polls every 50 ms for the modal LicenseForm that the Get Licence button opens. It
        ' reads the two labels and then cancels, so the click can return before they are compared
        ' with the domain and this machine's name.
        Answer(Of LicenseForm)(
            Sub(dlg)
                shown.Add(FindControl(Of Label)(dlg, "lblDomain").Text)
                shown.Add(FindControl(Of Label)(dlg, "lblMachine").Text)
                FindControl(Of Button)(dlg, "cmdCancel").PerformClick()
            End Sub,
            Sub() FindControl(Of Button)(explorer, "uxGetLicense").PerformClick())

        Assert.Equal(New String() {Domain, Environment.MachineName}, shown.ToArray())
    End Sub

    <Fact>
    Public Sub AddErrorLogsBesideTheAssemblyAndPurgeEmptiesTheLog()
        Dim logPath As String = IO.Path.Combine(BinDir, "NetDocAD_Log.xml")
        LogFile.AddError("a test error", "LogTest")
        Dim log As New Xml.XmlDocument
        log.Load(logPath)
        ' The first child of the log's root element must be the entry just added, with its message
        ' in an Error element.
        Assert.Equal("a test error", log.DocumentElement.FirstChild.SelectSingleNode("Error").InnerText)

        LogFile.PurgeLogFile()
        log.Load(logPath)
        ' After the purge the file still loads as XML, but its root element has no children left.
        Assert.Equal(0, log.DocumentElement.ChildNodes.Count)
    End Sub

    <Fact>
    Public Sub TreeViewHasAnImageForEveryIconType()
        Dim tree As New TreeViewAd
        Assert.Equal(36, tree.ImageList.Images.Count)
    End Sub

    <Fact>
    Public Sub AboutOpensWithItsPicture()
        Dim session As New DemoSession
        Dim picture As System.Drawing.Image = Nothing
        Dim shown As Boolean = Answer(Of AboutBox)(
            Sub(box)
                picture = FindControl(Of PictureBox)(box, "PictureBox1").Image
                FindControl(Of Button)(box, "uxCmdOk").PerformClick()
            End Sub,
            Sub() session.Command("About"))

        Assert.True(shown)
        Assert.NotNull(picture)
    End Sub
End Class
