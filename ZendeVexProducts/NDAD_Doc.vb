' Ties one Visio document to the program's interface. It routes marker command strings to
' NDAD_VisioDoc and VisioStyle, keeps one anchor-bar window that hosts the explorer form, and
' keeps the custom menu's check marks for the explorer and properties windows in step through
' Visio window events. Tree events from the explorer form's TreeViewAd load child nodes on first
' expansion and start drag-and-drop of Visio masters. The constructor must create the form and
' menu before the bar is shown, and Dispose drops all references.
Imports Microsoft.Office.Interop

Public Class NDAD_Doc
    Dim _visApp As Visio.Application
    ''' <summary>
    ''' WithEvents, so that BeforeDocumentClose reaches the handler at the end of the class.
    ''' </summary>
    Dim WithEvents _visDoc As Visio.Document
    ''' <summary>
    ''' The application's whole Windows collection, so its events fire for the windows of every
    ''' document. Each handler first checks that the window belongs to this document.
    ''' </summary>
    Dim WithEvents _visWins As Visio.Windows
    ''' <summary>
    ''' The anchor bar hosting the explorer form. It is Nothing while no bar exists, and the code
    ''' keeps at most one at a time.
    ''' </summary>
    Dim WithEvents _visWinCustomForm As Visio.Window
    Dim _customMenu As CustomMenu
    Dim _explorerForm As ExplorerForm
    Dim _docsCollection As NDAD_Docs
    Dim _ndVisDoc As NDAD_VisioDoc
    Dim WithEvents _tree As TreeViewAd

    Public ReadOnly Property VisDoc() As Visio.Document
        Get
            Return _visDoc
        End Get
    End Property

    Public Sub New(ByVal visDoc As Visio.Document, ByVal docs As NDAD_Docs)
        Try
            _visApp = visDoc.Application
            _visDoc = visDoc
            _visWins = visDoc.Application.Windows
            _customMenu = New CustomMenu(visDoc)
            _docsCollection = docs
            _ndVisDoc = New NDAD_VisioDoc(visDoc)
            _explorerForm = New ExplorerForm

            ' Needs _explorerForm and _customMenu already set, since _showAnchorBar reads the
            ' form's Text and updates the menu. It does nothing unless the active window is a page
            ' window of this document.
            _showAnchorBar(visDoc.Application.ActiveWindow)

            ' If anything above throws, the error is logged and the object stays partly set up,
            ' with the later fields still Nothing.
            _tree = _explorerForm.AdTreeView
        Catch ex As Exception
            LogFile.AddError(ex.Message, System.Reflection.MethodInfo.GetCurrentMethod.Name, Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Only drops references. Assigning Nothing to the WithEvents fields also detaches their
    ''' handlers, so no further Visio or tree events reach this object.
    ''' </summary>
    Public Sub Dispose()
        _visApp = Nothing
        _visDoc = Nothing
        _visWins = Nothing
        _customMenu = Nothing
        _docsCollection = Nothing
        _ndVisDoc = Nothing
        _tree = Nothing
        _explorerForm = Nothing
        _visWinCustomForm = Nothing
    End Sub

    ''' <summary>
    ''' Both connection events are forwarded unchanged to NDAD_VisioDoc.
    ''' </summary>
    Public Sub ConnectionAdded(ByVal cnnct As Visio.Connect)
        _ndVisDoc.ConnectionAdded(cnnct)
    End Sub
    Public Sub ConnectionDeleted(ByVal cnnct As Visio.Connect)
        _ndVisDoc.ConnectionDeleted(cnnct)
    End Sub


    Public Sub MarkerEventDispatch(ByVal ContextString As String)
        Dim nodeID As Integer = -1

        ' A command, optionally followed by a bar and a node ID. Commands.Expand & "|42" splits
        ' into two parts, so nodeID becomes 42 and ExpandNode(42) runs. With no bar, or more than
        ' one, nodeID stays -1. A non-numeric second part makes Convert.ToInt32 throw out of this
        ' method.
        Dim arr() As String = ContextString.Split("|".ToCharArray)
        If arr.Length = 2 Then
            nodeID = Convert.ToInt32(arr(1))
        End If

        ' A command matching no Case is ignored.
        Select Case arr(0)
            Case MyResources.Commands.ADExplorerWin
                Me.ToggleCustWinVisibility(_visApp.ActiveWindow)

            Case MyResources.Commands.ADPropsWin
                Me._togglePropsWinVisibility()

            Case MyResources.Commands.Collapse
                _ndVisDoc.CollapseNode(nodeID)

            Case MyResources.Commands.Expand
                _ndVisDoc.ExpandNode(nodeID)

            Case MyResources.Commands.Refresh
                _ndVisDoc.Refresh(nodeID)

            Case MyResources.Commands.LayoutChildren
                _ndVisDoc.LayoutChildren(nodeID)

            Case MyResources.Commands.LayoutSel
                _ndVisDoc.LayoutSelection()

            Case MyResources.Commands.LayoutPage
                _ndVisDoc.LayoutPage()

            Case MyResources.Commands.SelAllChildren
                _ndVisDoc.SelectAllSubdirs(nodeID)

            Case MyResources.Commands.TextLarge
                VisioStyle.SetNDADFontSize(_visDoc, MyResources.TextSizes.Large)

            Case MyResources.Commands.TextMed
                VisioStyle.SetNDADFontSize(_visDoc, MyResources.TextSizes.Med)

            Case MyResources.Commands.TextSmall
                VisioStyle.SetNDADFontSize(_visDoc, MyResources.TextSizes.Small)

            Case MyResources.Commands.ADProps
                _ndVisDoc.ShowADProps(nodeID)

            Case MyResources.Commands.ADCallout
                'Add a new callout
                _ndVisDoc.AddCalloutShape(nodeID)

            Case MyResources.Commands.ADConfigCallout
                'Edit an existing callout
                _ndVisDoc.EditAdCallout(nodeID)

            Case MyResources.Commands.Help
                Me.m_showHelp()

            Case MyResources.Commands.About
                ' ShowDialog is modal, so this call returns only after the box closes.
                Dim dlg As New AboutBox
                dlg.ShowDialog()

        End Select
    End Sub

    ''' <summary>
    ''' Opens the help file with the shell's default program for its type. A missing file yields a
    ''' message showing the full path searched, and any other failure shows the exception text.
    ''' </summary>
    Private Sub m_showHelp()
        Try
            Dim assem As System.Reflection.Assembly = System.Reflection.Assembly.GetExecutingAssembly
            Dim fi As New System.IO.FileInfo(assem.Location)
            Dim fullPath As String = System.IO.Path.Combine(fi.DirectoryName, MyResources.FileNames.NDAD_Help)
            If System.IO.File.Exists(fullPath) Then
                System.Diagnostics.Process.Start(fullPath)
            Else
                Dim theMsg As String = MyResources.ErrorMessages.CantFindHelpFile & vbCrLf & vbCrLf & fullPath
                System.Windows.Forms.MessageBox.Show(theMsg, MyResources.ErrorMessages.MsgBoxCaption)
            End If
        Catch ex As Exception
            Dim theMsg As String = MyResources.ErrorMessages.UnknownError & vbCrLf & vbCrLf & ex.Message
            System.Windows.Forms.MessageBox.Show(theMsg, MyResources.ErrorMessages.MsgBoxCaption)
        End Try
    End Sub

    Public Sub ToggleCustWinVisibility(ByVal visActiveWin As Visio.Window)
        _toggleCustWinVisibility(visActiveWin)
    End Sub
#Region " Private Utility Methods"
    ''' <summary>
    ''' Returns the active window only while it is a page window of this document, and Nothing
    ''' otherwise.
    ''' </summary>
    Private Function _activeSolutionWindow() As Visio.Window
        Dim visActWin As Visio.Window = _visDoc.Application.ActiveWindow

        If _isSolutionDocWindow(visActWin) Then
            Return visActWin
        Else
            Return Nothing
        End If
    End Function
    ''' <summary>
    ''' True only when the anchor bar exists, its parent window is visWin and it is shown.
    ''' </summary>
    Private Function _customFormVisible(ByVal visWin As Visio.Window) As Boolean
        If _visWinCustomForm Is Nothing Then Return False

        If _visWinCustomForm.ParentWindow Is visWin Then
            Return _visWinCustomForm.Visible
        Else
            Return False
        End If
    End Function
    ''' <summary>
    ''' Matches by the fixed window ID 1658, the same ID that _getPropsWin looks up.
    ''' </summary>
    Private Function _isPropsWindow(ByVal visWin As Visio.Window) As Boolean
        If visWin.ID = 1658 Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Returns Nothing for any window that is not a drawing page window, and while the properties
    ''' window is closed: a closed window is no longer among the drawing window's windows.
    ''' </summary>
    Private Function _getPropsWin(ByVal visWin As Visio.Window) As Visio.Window
        If visWin.Type = Visio.VisWinTypes.visDrawing Then
            If visWin.SubType = Visio.VisWinTypes.visPageWin Then
                'This is a regular drawing window
                Try
                    Return visWin.Windows.ItemFromID(1658)
                Catch ex As Exception
                    Return Nothing
                End Try
            End If

        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' A drawing window that is not a page window falls through and returns False, VB's default for
    ''' Boolean.
    ''' </summary>
    Private Function _isSolutionDocWindow(ByVal visWin As Visio.Window) As Boolean
        If visWin.Type = Visio.VisWinTypes.visDrawing Then
            If visWin.SubType = Visio.VisWinTypes.visPageWin Then
                If visWin.Document Is _visDoc Then
                    Return True
                Else
                    Return False
                End If
            End If
        End If
    End Function
    ''' <summary>
    ''' Keeps one bar per document. A bar already in visWin is shown again; a bar in another window
    ''' is closed and a new one built in visWin. Closing raises BeforeWindowClosed, whose handlers
    ''' clear _visWinCustomForm and uncheck the menu before the steps below set both again.
    ''' </summary>
    Private Sub _showAnchorBar(ByVal visWin As Visio.Window)
        If Not Me._isSolutionDocWindow(visWin) Then Exit Sub

        If Not _visWinCustomForm Is Nothing Then

            If _visWinCustomForm.ParentWindow Is visWin Then
                'We need to show it instead of disposing it.
                _visWinCustomForm.Visible = True
                Exit Sub
            Else
                _visWinCustomForm.Close()
            End If

        End If

        ' The bar's caption is the form's Text, and _winHasCustomForm finds the bar by this
        ' caption.
        Dim visAB As Visio.Window = VisCustomWindows.AddCustomAnchorBar(visWin, _explorerForm.Text)

        VisCustomWindows.AddFormToCustomWindow(visAB, _explorerForm)

        _visWinCustomForm = visAB
        _customMenu.SetMenuADBrowserState(True)
    End Sub
    Private Sub _toggleCustWinVisibility(ByVal visActiveWin As Visio.Window)


        'Whenever this is called, make sure it is a solution window.
        If Not _isSolutionDocWindow(visActiveWin) Then Exit Sub

        Try
            'if we don't already have the navigator, create it.
            If _visWinCustomForm Is Nothing Then
                _showAnchorBar(visActiveWin)
                Me._customMenu.SetMenuADBrowserState(True)
                Exit Sub
            End If

            ' Example: with the bar in window A, toggling in A flips its visibility and the menu
            ' check, while toggling in window B moves the bar to B and shows it.
            If _winHasCustomForm(visActiveWin) Then
                _visWinCustomForm.Visible = Not _visWinCustomForm.Visible
                Me._customMenu.SetMenuADBrowserState(_visWinCustomForm.Visible)
                Exit Sub
            Else
                _showAnchorBar(visActiveWin)
                ' The menu is set again here because _showAnchorBar sets it only when it builds a
                ' new bar, not when it reshows a hidden one.
                Me._customMenu.SetMenuADBrowserState(True)
                Exit Sub
            End If
        Catch ex As Exception
            LogFile.AddError(ex.Message, System.Reflection.MethodBase.GetCurrentMethod().Name, Nothing)
        End Try
    End Sub
    ''' <summary>
    ''' The properties window is closed rather than hidden, and opened again with Visio's command
    ''' for it (1312). The WindowOpened and BeforeWindowClosed handlers then set the menu check state.
    ''' </summary>
    Private Sub _togglePropsWinVisibility()
        Dim visActiveWin As Visio.Window = _visApp.ActiveWindow
        ' Acts on the active page window of any document, not only this one. If the active window
        ' is not a page window, nothing happens.
        If visActiveWin.Type = Visio.VisWinTypes.visDrawing Then
            If visActiveWin.SubType = Visio.VisWinTypes.visPageWin Then
                Dim visPropsWin As Visio.Window = Me._getPropsWin(visActiveWin)

                If visPropsWin Is Nothing Then
                    _visApp.DoCmd(1312)
                ElseIf visPropsWin.Visible Then
                    visPropsWin.Close()
                Else
                    visPropsWin.Visible = True
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Compares captions, so any child window captioned like the explorer form counts.
    ''' </summary>
    Private Function _winHasCustomForm(ByVal visWin As Visio.Window) As Boolean
        For Each theWin As Visio.Window In visWin.Windows
            If theWin.Caption = _explorerForm.Text Then Return True
        Next
        Return False
    End Function

#End Region

    Private Sub _tree_TreeNodeDragged(ByVal treeNode As TreeNodeAd) Handles _tree.TreeNodeDragged
        'put some info in this object, so all Shapes know that something is happening!
        Me._ndVisDoc.DraggedTreeNode = treeNode

        Dim nodeVisMaster As Visio.Master = Nothing
        Dim ndNode As NdadNode = NodeCreator.GetNdadNode(treeNode.DomainName, treeNode.AdPath, False)
        If ndNode Is Nothing Then Exit Sub

        nodeVisMaster = ndNode.GetVisioMaster(Me._visDoc)

        ' DoDragDrop blocks until the drop ends or is cancelled, offering the Visio master as the
        ' data with a copy effect.
        Me._tree.DoDragDrop(nodeVisMaster, System.Windows.Forms.DragDropEffects.Copy)


    End Sub

    Private Sub _tree_NodeExpanded(ByVal treeNode As TreeNodeAd) Handles _tree.NodeExpanded
        Try
            ' Only rules out Nothing, since the parameter is already typed TreeNodeAd.
            If TypeOf treeNode Is TreeNodeAd Then

                Dim currNode As TreeNodeAd = treeNode

                ' Children are fetched once: the placeholder child is removed first, so later
                ' expansions of this node skip the directory call.
                If currNode.HasDummyChild Then
                    currNode.RemoveDummyChild()

                    Dim ndNodeChildren As NdadNode = NodeCreator.GetNdadNodeWithImmediateChildren(currNode.DomainName, currNode.AdPath, False)

                    ' With no children, the node is left empty and is not fetched again.
                    If ndNodeChildren.Children.Count = 0 Then Exit Sub

                    For Each ndNode As NdadNode In ndNodeChildren.Children
                        Me._tree.AddChildNode(currNode, ndNode.DisplayName, ndNode.DomainName, ndNode.SchemaClassName, ndNode.HasChildren, ndNode.AdPath)
                    Next

                End If
            End If


        Catch ex As Exception
            ' Any failure lands here, including a Nothing result from
            ' GetNdadNodeWithImmediateChildren.
            LogFile.AddError(ex.Message, System.Reflection.MethodBase.GetCurrentMethod().Name, Nothing)
            ' The placeholder goes back, so the next expansion tries again.
            If treeNode.Nodes.Count = 0 Then treeNode.AddDummyChild()
        End Try

    End Sub

    ''' <summary>
    ''' The bar's own close event. The Windows collection handler below also reacts to the same
    ''' close.
    ''' </summary>
    Private Sub _visWinCustomForm_BeforeWindowClosed(ByVal Window As Microsoft.Office.Interop.Visio.Window) Handles _visWinCustomForm.BeforeWindowClosed
        _customMenu.SetMenuADBrowserState(False)
    End Sub

    ''' <summary>
    ''' Fires for every window in the application. Clearing the field lets the next toggle build a
    ''' new bar instead of using a closed window.
    ''' </summary>
    Private Sub _visWins_BeforeWindowClosed(ByVal Window As Microsoft.Office.Interop.Visio.Window) Handles _visWins.BeforeWindowClosed
        'We handle the custom form
        If Window Is _visWinCustomForm Then
            _visWinCustomForm = Nothing
            _customMenu.SetMenuADBrowserState(False)
        End If

        'Handle the AD Props form of this document's window
        If _isPropsWindow(Window) AndAlso _isSolutionDocWindow(Window.ParentWindow) Then
            _customMenu.SetMenuPropsState(False)
        End If

    End Sub

    ''' <summary>
    ''' Resets both menu check marks from the window being activated, since the properties window
    ''' belongs to one page window and the bar to at most one.
    ''' </summary>
    Private Sub _visWins_WindowActivated(ByVal Window As Microsoft.Office.Interop.Visio.Window) Handles _visWins.WindowActivated
        If Me._isSolutionDocWindow(Window) Then
            _customMenu.SetMenuADBrowserState(Me._customFormVisible(Window))
            Dim visPropsWin As Visio.Window = Me._getPropsWin(Window)
            _customMenu.SetMenuPropsState(Not visPropsWin Is Nothing AndAlso visPropsWin.Visible)

        End If
    End Sub

    ''' <summary>
    ''' This also covers the properties window opened by Visio command 1312 in
    ''' _togglePropsWinVisibility.
    ''' </summary>
    Private Sub _visWins_WindowOpened(ByVal Window As Microsoft.Office.Interop.Visio.Window) Handles _visWins.WindowOpened
        If _isPropsWindow(Window) AndAlso _isSolutionDocWindow(Window.ParentWindow) Then
            _customMenu.SetMenuPropsState(True)
        End If
    End Sub

    ''' <summary>
    ''' Drops the form and menu when the document closes; the other fields are left for Dispose.
    ''' </summary>
    Private Sub _visDoc_BeforeDocumentClose(ByVal doc As Microsoft.Office.Interop.Visio.Document) Handles _visDoc.BeforeDocumentClose
        _explorerForm = Nothing
        _customMenu = Nothing
    End Sub

End Class
