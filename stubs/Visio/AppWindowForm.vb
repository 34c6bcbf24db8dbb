' Stand-in for Visio 2003: its plain application window. It draws no shapes (that is Visio's
' renderer); it lists the active page's shapes, takes dragged masters, runs the menus, the shapes'
' actions and double-clicks, and deletes the selection with Edit > Delete (the Delete key).
Imports System.Windows.Forms

Namespace Microsoft.Office.Interop.Visio

    Friend Class AppWindowForm
        Inherits Form

        Private Const DeleteCommand As Short = 1023
        Private ReadOnly _app As Application
        Private ReadOnly _menuBar As New MenuStrip
        Private ReadOnly _list As New ListView
        Private ReadOnly _props As New ListView
        Private _refreshing As Boolean

        Friend Sub New(ByVal app As Application)
            _app = app
            Size = New Drawing.Size(900, 600)
            ' Beside the add-in's windows, which open at the screen's left.
            StartPosition = FormStartPosition.Manual
            Location = New Drawing.Point(320, 0)
            _list.Dock = DockStyle.Fill
            _list.View = View.Details
            _list.FullRowSelect = True
            _list.HideSelection = False
            _list.AllowDrop = True
            For Each col As String In New String() {"ID", "Text", "Master", "Expansion", "AD path"}
                _list.Columns.Add(col, If(col = "AD path", 300, 100))
            Next
            _props.Dock = DockStyle.Right
            _props.Width = 280
            _props.View = View.Details
            _props.Columns.Add("Shape data", 110)
            _props.Columns.Add("Value", 160)
            Controls.Add(_list)
            Controls.Add(_props)
            Controls.Add(_menuBar)
            MainMenuStrip = _menuBar
            AddHandler _app.Changed, AddressOf _refresh
            AddHandler _list.SelectedIndexChanged, AddressOf _selectionChanged
            AddHandler _list.DragEnter, AddressOf _dragEnter
            AddHandler _list.DragDrop, AddressOf _dragDrop
            AddHandler _list.MouseUp, AddressOf _mouseUp
            AddHandler _list.DoubleClick, AddressOf _doubleClick
            _refresh()
        End Sub

        Private ReadOnly Property _window As Window
            Get
                Return _app.ActiveWindow
            End Get
        End Property

        Protected Overrides Sub OnMove(ByVal e As EventArgs)
            MyBase.OnMove(e)
            ' In this stub Application.Window.GetWindowRect returns only what SetWindowRect last
            ' stored, so each move of the form is copied there. Visio reads the real window's
            ' position itself.
            _app.Window.SetWindowRect(Left, Top, Width, Height)
        End Sub

        Protected Overrides Sub OnFormClosed(ByVal e As FormClosedEventArgs)
            _app.Quit()
            MyBase.OnFormClosed(e)
        End Sub

        Private Sub _refresh()
            If _refreshing Then Exit Sub
            _refreshing = True
            Try
                _buildMenus()
                _list.Items.Clear()
                _props.Items.Clear()
                Text = "Microsoft Visio (stand-in)"
                If _window Is Nothing Then Exit Sub
                Text = _window.Document.Name & " - " & Text
                Dim selected As New List(Of Shape)
                For Each shp As Shape In _window.Selection
                    selected.Add(shp)
                Next
                For Each shp As Shape In _window.Page.Shapes
                    Dim item As New ListViewItem(New String() {shp.ID.ToString, shp.Text, If(shp.Master Is Nothing, "", shp.Master.NameU),
                                                                _cell(shp, "User.NDAD_ExpansionState"), _cell(shp, "User.NDAD_ADPath")})
                    item.Tag = shp
                    item.Selected = selected.Contains(shp)
                    _list.Items.Add(item)
                Next
                _showProps(selected)
            Finally
                _refreshing = False
            End Try
        End Sub

        ''' <summary>The Custom Properties window: the visible Prop rows of the first selected shape.</summary>
        Private Sub _showProps(ByVal selected As List(Of Shape))
            _props.Items.Clear()
            _props.Visible = _window.CustomProperties.Visible
            If selected.Count = 0 Then Exit Sub
            For Each rowName As String In selected(0).RowNames(VisSectionIndices.visSectionProp)
                If _cell(selected(0), "Prop." & rowName & ".Invisible") = "1" Then Continue For
                _props.Items.Add(New ListViewItem(New String() {_cell(selected(0), "Prop." & rowName & ".Label"), _cell(selected(0), "Prop." & rowName)}))
            Next
        End Sub

        Private Shared Function _cell(ByVal shp As Shape, ByVal name As String) As String
            If shp.CellExists(name, 0) = 0 Then Return ""
            Return shp.Cells(name).ResultStr(VisUnitCodes.visNoCast)
        End Function

        ''' <summary>The active drawing's menus; Visio's own File commands are the only ones that work.</summary>
        Private Sub _buildMenus()
            _menuBar.Items.Clear()
            Dim ui As UIObject = Nothing
            If _window IsNot Nothing Then ui = _window.Document.CustomMenus
            If ui Is Nothing Then ui = _app.BuiltInMenus
            Dim menuSet As MenuSet = ui.MenuSets.ItemAtID(VisUIObjSets.visUIObjSetDrawing)
            For i As Integer = 0 To menuSet.Menus.Count - 1
                Dim m As Menu = menuSet.Menus(i)
                Dim top As New ToolStripMenuItem(m.Caption)
                If m.Caption = "&File" Then
                    top.DropDownItems.Add("&Open...", Nothing, AddressOf _open)
                    top.DropDownItems.Add("&Close", Nothing, Sub() If _window IsNot Nothing Then _window.Document.Close())
                    top.DropDownItems.Add("E&xit", Nothing, Sub() Close())
                ElseIf m.Caption = "&Edit" Then
                    Dim delete As New ToolStripMenuItem("&Delete", Nothing, AddressOf _delete)
                    delete.ShortcutKeys = Keys.Delete
                    top.DropDownItems.Add(delete)
                End If
                For j As Integer = 0 To m.MenuItems.Count - 1
                    Dim mi As MenuItem = m.MenuItems(j)
                    If mi.BeginGroup AndAlso j > 0 Then top.DropDownItems.Add(New ToolStripSeparator)
                    Dim item As New ToolStripMenuItem(mi.Caption)
                    item.Checked = (mi.State = -1)
                    AddHandler item.Click, Sub() If String.Compare(mi.AddOnName, "QUEUEMARKEREVENT", True) = 0 Then _app.QueueMarkerEvent(mi.AddOnArgs)
                    top.DropDownItems.Add(item)
                Next
                _menuBar.Items.Add(top)
            Next
        End Sub

        Private Sub _open(ByVal sender As Object, ByVal e As EventArgs)
            Using dlg As New OpenFileDialog
                dlg.Filter = "Visio XML drawings (*.vdx)|*.vdx"
                If dlg.ShowDialog(Me) = DialogResult.OK Then _app.Documents.Open(dlg.FileName)
            End Using
        End Sub

        Private Sub _selectionChanged(ByVal sender As Object, ByVal e As EventArgs)
            If _refreshing OrElse _window Is Nothing Then Exit Sub
            Dim selected As New List(Of Shape)
            For Each item As ListViewItem In _list.SelectedItems
                selected.Add(CType(item.Tag, Shape))
            Next
            _refreshing = True
            Try
                _window.DeselectAll()
                For Each shp As Shape In selected
                    _window.Select(shp, VisSelectArgs.visSelect)
                Next
            Finally
                _refreshing = False
            End Try
            _showProps(selected)
        End Sub

        Private Sub _dragEnter(ByVal sender As Object, ByVal e As DragEventArgs)
            If e.Data.GetDataPresent(GetType(Master)) Then e.Effect = DragDropEffects.Copy
        End Sub

        ''' <summary>Drops the dragged master on the page, at the drop point (96 pixels an inch).</summary>
        Private Sub _dragDrop(ByVal sender As Object, ByVal e As DragEventArgs)
            Dim mst As Master = CType(e.Data.GetData(GetType(Master)), Master)
            If mst Is Nothing OrElse _window Is Nothing Then Exit Sub
            Dim pt As Drawing.Point = _list.PointToClient(New Drawing.Point(e.X, e.Y))
            ' Page.Drop takes inches, with y growing upward from the bottom as in Visio. The drop
            ' point is therefore measured from the list's bottom edge, with the list taking the
            ' page's place.
            _app.Run(Sub() _window.Page.Drop(mst, pt.X / 96, (_list.Height - pt.Y) / 96))
        End Sub

        Private Function _shapeAt(ByVal x As Integer, ByVal y As Integer) As Shape
            Dim item As ListViewItem = _list.GetItemAt(x, y)
            If item Is Nothing Then Return Nothing
            Return CType(item.Tag, Shape)
        End Function

        ''' <summary>A right-click shows the shape's Actions rows; a click runs the row's action.</summary>
        Private Sub _mouseUp(ByVal sender As Object, ByVal e As MouseEventArgs)
            If e.Button <> MouseButtons.Right Then Exit Sub
            Dim shp As Shape = _shapeAt(e.X, e.Y)
            If shp Is Nothing Then Exit Sub
            Dim menu As New ContextMenuStrip
            For Each rowName As String In shp.RowNames(VisSectionIndices.visSectionAction)
                Dim row As String = "Actions." & rowName
                If _cell(shp, row & ".Invisible") = "1" Then Continue For
                If _cell(shp, row & ".BeginGroup") = "1" AndAlso menu.Items.Count > 0 Then menu.Items.Add(New ToolStripSeparator)
                Dim item As ToolStripItem = menu.Items.Add(_cell(shp, row))
                item.Enabled = _cell(shp, row & ".ReadOnly") <> "1"
                Dim action As Cell = shp.Cells(row & ".Action")
                AddHandler item.Click, Sub() _app.Run(Sub() action.Trigger())
            Next
            menu.Show(_list, e.Location)
        End Sub

        Private Sub _doubleClick(ByVal sender As Object, ByVal e As EventArgs)
            If _list.SelectedItems.Count = 0 Then Exit Sub
            Dim shp As Shape = CType(_list.SelectedItems(0).Tag, Shape)
            _app.Run(Sub() shp.Cells("EventDblClick").Trigger())
        End Sub

        ''' <summary>Edit > Delete (the Delete key): Visio's Delete command on the selection.</summary>
        Private Sub _delete(ByVal sender As Object, ByVal e As EventArgs)
            If _window IsNot Nothing AndAlso _window.Selection.Count > 0 Then _app.DoCmd(DeleteCommand)
        End Sub
    End Class
End Namespace
