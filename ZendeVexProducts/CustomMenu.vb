' Builds a per-document custom Visio menu in the drawing menu set, and lets callers set two of its
' items up or down. The constructor picks a UIObject to edit, finds or inserts the "NetDoc AD"
' menu ahead of a reference built-in menu, finds or adds each item by caption, and then attaches
' the edited UIObject to the document. Lookups go by caption, so running the build again reuses
' existing entries instead of duplicating them. Every item is tagged by its AddOnArgs string. The
' two state setters depend on the item fields the constructor fills in.
Imports Microsoft.Office.Interop
Imports Microsoft.Office.Interop.Visio
Imports Microsoft.Office.Interop.Visio.VisUIObjSets
Imports ZendeVex

Public Class CustomMenu
    ''' <summary>
    ''' UIObject that is edited and then handed to the document; the state setters call UpdateUI on
    ''' this same object.
    ''' </summary>
    Private _ui As UIObject
    Private _menu As Menu
    ''' <summary>
    ''' Both window items are kept in fields so their State can be changed after the menu is built.
    ''' </summary>
    Private _menuItem_ADBrowseWin As MenuItem
    Private _menuItem_PropsWin As MenuItem

    ' All customization of menus occurs on a per-document basis

    Private _visDoc As Visio.Document

    ' Custom menu object figures out what to do
    ' for different types of documents

    Public Sub New(ByVal visDoc As Document)
        _visDoc = visDoc
        _buildLicensedMenu()
    End Sub

    ''' <summary>
    ''' State -1 shows the item pressed and 0 shows it released; UpdateUI then pushes the change to
    ''' the menus in use.
    ''' </summary>
    Public Sub SetMenuADBrowserState(ByVal down As Boolean)
        If down Then
            _menuItem_ADBrowseWin.State = -1
        Else
            _menuItem_ADBrowseWin.State = 0
        End If
        _ui.UpdateUI()
    End Sub

    ''' <summary>
    ''' Same pattern as SetMenuADBrowserState, applied to the properties item.
    ''' </summary>
    Public Sub SetMenuPropsState(ByVal down As Boolean)
        If down Then
            _menuItem_PropsWin.State = -1
        Else
            _menuItem_PropsWin.State = 0
        End If
        _ui.UpdateUI()
    End Sub

    Private Sub _buildUnlicensedMenu()
    End Sub

    Private Sub _buildLicensedMenu()
        ' _ui and then _menu must be assigned first, because _getOrMakeMenuItem reads _menu to
        ' search and add items.
        _ui = _getUI(_visDoc)
        _menu = _getOrMakeMenu(_ui)

        _menuItem_ADBrowseWin = _getOrMakeMenuItem("Show AD Explorer")
        _menuItem_ADBrowseWin.AddOnArgs = "ZendeVex.Products.NetDocAD.ADExplorerWin"
        _menuItem_ADBrowseWin.State = -1

        _menuItem_PropsWin = _getOrMakeMenuItem("Show AD Properties")
        _menuItem_PropsWin.AddOnArgs = "ZendeVex.Products.NetDocAD.ADPropsWin"
        _menuItem_PropsWin.State = -1

        Dim mnuItem As MenuItem
        mnuItem = _getOrMakeMenuItem("Expand")
        mnuItem.AddOnArgs = "ZendeVex.Products.NetDocAD.Expand"
        ' BeginGroup starts a new separated group; groups begin at Expand, Select All Children,
        ' Text Small, Help and About.
        mnuItem.BeginGroup = True
        mnuItem = _getOrMakeMenuItem("Collapse")
        mnuItem.AddOnArgs = "ZendeVex.Products.NetDocAD.Collapse"
        mnuItem = _getOrMakeMenuItem("Refresh AD Properties...")
        mnuItem.AddOnArgs = "ZendeVex.Products.NetDocAD.Refresh"
        mnuItem = _getOrMakeMenuItem("Select All Children")
        mnuItem.AddOnArgs = "ZendeVex.Products.NetDocAD.SelAllChildren"
        mnuItem.BeginGroup = True
        mnuItem = _getOrMakeMenuItem("Layout Selection")
        mnuItem.AddOnArgs = "ZendeVex.Products.NetDocAD.LayoutSel"
        mnuItem = _getOrMakeMenuItem("Layout Page")
        mnuItem.AddOnArgs = "ZendeVex.Products.NetDocAD.LayoutPage"
        mnuItem = _getOrMakeMenuItem("Text Small")
        mnuItem.AddOnArgs = "ZendeVex.Products.NetDocAD.TextSmall"
        mnuItem.BeginGroup = True
        mnuItem = _getOrMakeMenuItem("Text Medium")
        mnuItem.AddOnArgs = "ZendeVex.Products.NetDocAD.TextMed"
        mnuItem = _getOrMakeMenuItem("Text Large")
        mnuItem.AddOnArgs = "ZendeVex.Products.NetDocAD.TextLarge"
        mnuItem = _getOrMakeMenuItem("Help")
        mnuItem.AddOnArgs = "ZendeVex.Products.NetDocAD.Help"
        mnuItem.BeginGroup = True
        mnuItem = _getOrMakeMenuItem("About ZendeVex NetDoc AD...")
        mnuItem.AddOnArgs = "ZendeVex.Products.NetDocAD.About"
        mnuItem.BeginGroup = True

        ' Attached only after all edits, so the document receives the finished menu.
        _visDoc.SetCustomMenus(_ui)
    End Sub

    ''' <summary>
    ''' Uses the document's own custom menus first, then a clone of the application's custom menus,
    ''' then the built-in menus.
    ''' </summary>
    Private Function _getUI(ByVal visDoc As Document) As UIObject
        If visDoc.CustomMenus Is Nothing Then
            Dim visApp As Microsoft.Office.Interop.Visio.Application = visDoc.Application

            If visApp.CustomMenus Is Nothing Then
                Return visApp.BuiltInMenus
            Else
                ' Cloned so that edits made for this document do not change the application-wide
                ' custom menus.
                Return visApp.CustomMenus.Clone
            End If
        Else
            Return visDoc.CustomMenus
        End If
    End Function

    ''' <summary>
    ''' Returns the index of the last menu whose caption matches the reference caption; if there is
    ''' no match, or the match is at index 0, returns Count so the new menu is appended. For
    ''' example, a match at index 8 returns 8 and the new menu is inserted there, ahead of it.
    ''' </summary>
    Private Function _getMenuLocIndex(ByVal menuSet As MenuSet) As Integer
        Dim menuHelp As String = _menuHelpCaption()
        Dim mnu As Menu
        Dim helpIndx As Integer = -1

        For i As Integer = 0 To menuSet.Menus.Count - 1
            mnu = menuSet.Menus(i)
            If mnu.Caption = menuHelp Then
                helpIndx = mnu.Index
            End If
        Next

        If helpIndx <= 0 Then
            Return menuSet.Menus.Count
        Else
            Return helpIndx
        End If
    End Function

    Private Function _menuHelpCaption() As String
        Dim visApp As Microsoft.Office.Interop.Visio.Application = _visDoc.Application
        Dim ui As UIObject = visApp.BuiltInMenus
        Dim ms As MenuSet = ui.MenuSets.ItemAtID(VisUIObjSets.visUIObjSetDrawing)
        ' The reference caption is read from position 8 of the built-in drawing menu set rather
        ' than written as a fixed string.
        Dim mnu As Menu = ms.Menus(8)
        Return mnu.Caption
    End Function

    ''' <summary>
    ''' On any exception the error is logged and the function ends without a Return, so the result
    ''' is Nothing.
    ''' </summary>
    Private Function _getOrMakeMenu(ByVal ui As UIObject) As Menu
        Try
            Dim loc_index As Integer
            Dim ms As MenuSet = ui.MenuSets.ItemAtID(VisUIObjSets.visUIObjSetDrawing)
            Dim mnu As Menu
            Dim custom_menu_caption As String = "NetDoc AD"

            ' Check for existing menu...

            For i As Integer = 0 To ms.Menus.Count - 1
                mnu = ms.Menus(i)
                If mnu.Caption = custom_menu_caption Then
                    Return mnu
                End If
            Next

            ' If not found, make a custom menu...
            loc_index = _getMenuLocIndex(ms)
            mnu = ms.Menus.AddAt(loc_index)
            mnu.Caption = custom_menu_caption
            Return mnu
        Catch ex As Exception
            Dim currentMethod As String = System.Reflection.MethodBase.GetCurrentMethod.Name

            LogFile.AddError(ex.Message, currentMethod, ex.Source)
        End Try
    End Function

    Private Function _getOrMakeMenuItem(ByVal caption As String) As MenuItem
        Dim mnuItem As MenuItem

        ' Check for existing menu item with given caption
        For i As Integer = 0 To _menu.MenuItems.Count - 1
            mnuItem = _menu.MenuItems(i)
            If mnuItem.Caption = caption Then
                Return mnuItem
            End If
        Next

        ' Otherwise, make a brand new menu item
        mnuItem = _menu.MenuItems.Add()
        mnuItem.Caption = caption
        mnuItem.AddOnName = "QUEUEMARKEREVENT"
        Return mnuItem
    End Function

End Class
