Imports Microsoft.Office.Interop

' Wraps Visio.Document, handles all events for the document.
'
Public Class NDAD_VisioDoc

    Private WithEvents _visApp As Visio.Application
    Private WithEvents _visDoc As Visio.Document
    Private _isMetric As Boolean

    Private _shapesToDelete As New ArrayList
    Private _shapesToLayout As New ArrayList
    Private _nonSolShapesToDelete As Visio.Selection
    Private _bCodeDroppingShapes As Boolean
    Private _nodeDragging As TreeNodeAd

    ''' <summary>
    ''' IsMetric is read once here and is not refreshed if the document cell changes later. Only
    ''' page 1 gets layout settings here; pages added later get them in _visDoc_PageAdded.
    ''' </summary>
    Public Sub New(ByVal visDoc As Visio.Document)
        MyBase.New()

        _visDoc = visDoc
        _visApp = visDoc.Application

        ' change the metric setting
        Me._isMetric = UtilsVisio.CellResultBool(visDoc.DocumentSheet, "User.isMetric")

        ' change the page layout settings
        Me._setPageLayoutSettings(_visDoc.Pages.Item(1))
    End Sub

#Region " Properties "

    Public ReadOnly Property IsMetric() As Boolean
        Get
            Return Me._isMetric
        End Get
    End Property

    ''' <summary>
    ''' Must be set before the drop. The next handled ShapeAdded consumes it and resets it to
    ''' Nothing.
    ''' </summary>
    Public WriteOnly Property DraggedTreeNode() As TreeNodeAd
        Set(ByVal Value As TreeNodeAd)
            _nodeDragging = Value
        End Set
    End Property

#End Region

#Region " Public Methods "

    ''' <summary>
    ''' A negative id acts on every shape in the current selection. Zero acts on the first selected
    ''' shape, and a positive id acts on the shape with that ID on the active page. Errors are
    ''' logged, not raised.
    ''' </summary>
    Public Sub CollapseNode(ByVal id As Integer)
        Try
            If id < 0 Then
                Dim visSel As Visio.Selection = UtilsVisio.GetSelectedShapes(Me._visDoc)
                If Not visSel Is Nothing Then
                    Me._collapseNode(visSel)
                End If
            Else
                Dim visShp As Visio.Shape = Me._getMarkerShape(id)
                If Not visShp Is Nothing Then
                    Me._collapseNode(visShp)
                End If
            End If
        Catch ex As Exception
            LogFile.AddError(ex.Message, System.Reflection.MethodBase.GetCurrentMethod().Name, Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' ToSheet is the shape the connector is glued to. Only gluing to a solution shape changes its
    ''' expansion state.
    ''' </summary>
    Public Sub ConnectionAdded(ByVal cnnct As Visio.Connect)
        ' if in the process of dropping shapes then exit
        If Me._bCodeDroppingShapes Then Exit Sub

        Dim visShp As Visio.Shape = cnnct.ToSheet
        If Not UtilsVisio.IsSolutionShape(visShp) Then Exit Sub

        ' the connection must have connected to a solution shape,
        ' so expand the node
        Dim ndadShp As NDAD_Shape
        ndadShp = New NDAD_Shape(visShp)

        ndadShp.UpdateExpansionState()
    End Sub

    Public Sub ConnectionDeleted(ByVal cnnct As Visio.Connect)
        ' if in the process of dropping shapes then exit
        If Me._bCodeDroppingShapes Then Exit Sub

        Dim visShp As Visio.Shape = cnnct.ToSheet
        If Not UtilsVisio.IsSolutionShape(visShp) Then Exit Sub

        ' a solution connector was deleted, so the marker shape
        ' will need to update it's ExpandSource cell
        Dim ndadShp As NDAD_Shape
        ndadShp = New NDAD_Shape(visShp)

        ndadShp.UpdateExpansionState()
    End Sub

    Public Sub ExpandNode(ByVal id As Integer)
        Try
            If id < 0 Then
                Dim visSel As Visio.Selection = UtilsVisio.GetSelectedShapes(Me._visDoc)
                If Not visSel Is Nothing Then
                    Me._expandNode(visSel)
                End If
            Else
                Dim visShp As Visio.Shape = Me._getMarkerShape(id)
                If Not visShp Is Nothing Then
                    Me._expandNode(visShp)
                End If
            End If
        Catch ex As Exception
            LogFile.AddError(ex.Message, System.Reflection.MethodBase.GetCurrentMethod().Name, Nothing)
        End Try
    End Sub

    Public Sub LayoutSelection()
        Try
            Dim visSel As Visio.Selection = UtilsVisio.GetSelectedShapes(Me._visDoc)
            If Not visSel Is Nothing Then
                visSel.Layout()
            End If
        Catch ex As Exception
            LogFile.AddError(ex.Message, System.Reflection.MethodBase.GetCurrentMethod().Name, Nothing)
        End Try
    End Sub

    Public Sub LayoutChildren(ByVal id As Integer)
        Try
            ' select all the sub dirs
            Me.SelectAllSubdirs(id)

            ' layout the selection
            Dim visWnd As Visio.Window = Me._visApp.ActiveWindow
            Dim visShp As Visio.Shape = Me._getMarkerShape(id)
            ' SelectAllSubdirs selected the marker and its subtree, and removing the marker leaves
            ' only its children and connectors for the layout.
            visWnd.Select(visShp, Visio.VisSelectArgs.visDeselect)                ' select entire shape
            LayoutSelection()
            visWnd.DeselectAll()

            ' The window selection is cleared after layout. Only when id is zero or less is the
            ' marker put back in the selection.
            If (id <= 0) Then
                ' reselect the marker shape
                visWnd.Select(visShp, Visio.VisSelectArgs.visSelect) ' add to selection
            End If

        Catch ex As Exception
            LogFile.AddError(ex.Message, System.Reflection.MethodBase.GetCurrentMethod().Name, Nothing)
        End Try
    End Sub

    Public Sub LayoutPage()
        Try
            If Me._visApp.ActivePage.Document Is Me._visDoc Then
                Me._visApp.ActivePage.Layout()
            End If
        Catch ex As Exception
            LogFile.AddError(ex.Message, System.Reflection.MethodBase.GetCurrentMethod().Name, Nothing)
        End Try
    End Sub

    Public Sub SelectAllSubdirs(ByVal id As Integer)
        Try
            Dim visSel As Visio.Selection
            Dim visSelShp As Visio.Shape
            Dim visSelResult As Visio.Selection
            Dim arsels As New ArrayList
            Dim ndadShp As NDAD_Shape

            ' The marker selection itself is the first entry, so the merged result holds the
            ' solution shapes plus every child shape and connector of each.
            visSel = Me._getMarkerSelection(id)
            arsels.Add(visSel)

            For Each visSelShp In visSel
                ndadShp = New NDAD_Shape(visSelShp)
                arsels.Add(ndadShp.GetAllChildShapesAndConnsSelection())
            Next

            visSelResult = UtilsVisio.MergeSelections(arsels)
            UtilsVisio.SelectSelection(visSelResult, False)
        Catch ex As Exception
            LogFile.AddError(ex.Message, System.Reflection.MethodBase.GetCurrentMethod().Name, Nothing)
        End Try
    End Sub

    Public Sub EditAdCallout(ByVal idTargetShape As Integer)
        Try
            Dim shp As Visio.Shape = Me._getMarkerShape(idTargetShape)
            If Not shp Is Nothing Then

                ' get the current check list for visibility
                Dim names As String = shp.CellsU("User.names").ResultStr(Visio.VisUnitCodes.visNoCast)
                Dim values As String = shp.CellsU("User.values").ResultStr(Visio.VisUnitCodes.visNoCast)
                Dim indices As String = shp.CellsU("User.indices").ResultStr(Visio.VisUnitCodes.visNoCast)
                Dim sep As String = shp.CellsU("User.sep").ResultStr(Visio.VisUnitCodes.visNoCast)

                Dim result As String = FormCheckedItems.GetVisibilityList("NetDoc AD", names, values, indices, sep, ";", Me._visApp)
                ' The dialog result is wrapped in quotes so the cell holds a string, and
                ' FormulaForceU writes it even if the cell is guarded.
                shp.CellsU("User.indices").FormulaForceU = """" & result & """"
            End If
        Catch ex As Exception
            LogFile.AddError(ex.Message, System.Reflection.MethodBase.GetCurrentMethod().Name, Nothing)
        End Try
    End Sub

    Public Sub AddCalloutShape(ByVal idTargetShape As Integer)
        Try
            Dim target As Visio.Shape = Me._getMarkerShape(idTargetShape)
            If Not target Is Nothing Then

                ' create a callout for the target shape
                Dim callout As CalloutShape = New CalloutShape
                ' The visibility lists are read from the new callout shape, not from the target.
                Dim visShp As Visio.Shape = callout.AddToPage(target)

                ' get the current check list for visibility
                Dim names As String = visShp.CellsU("User.names").ResultStr(Visio.VisUnitCodes.visNoCast)
                Dim values As String = visShp.CellsU("User.values").ResultStr(Visio.VisUnitCodes.visNoCast)
                Dim indices As String = visShp.CellsU("User.indices").ResultStr(Visio.VisUnitCodes.visNoCast)
                Dim sep As String = visShp.CellsU("User.sep").ResultStr(Visio.VisUnitCodes.visNoCast)

                Dim result As String = FormCheckedItems.GetVisibilityList("NetDoc AD", names, values, indices, sep, ";", Me._visApp)
                visShp.CellsU("User.indices").FormulaForceU = """" & result & """"
            End If
        Catch ex As Exception
            LogFile.AddError(ex.Message, System.Reflection.MethodBase.GetCurrentMethod().Name, Nothing)
        End Try
    End Sub

    Public Sub Refresh(ByVal id As Integer)
        Try
            ' get all the selected shapes on the doc
            Dim sel As Visio.Selection = Me._getMarkerSelection(id)
            For Each visShp As Visio.Shape In sel
                If UtilsVisio.IsSolutionShape(visShp) Then
                    Dim mshp As NDAD_Shape = New NDAD_Shape(visShp)
                    mshp.Refresh()
                End If
            Next
        Catch ex As Exception
            LogFile.AddError(ex.Message, System.Reflection.MethodBase.GetCurrentMethod().Name, Nothing)
        End Try
    End Sub

    Public Sub ShowADProps(ByVal id As Integer)
        Try
            Dim visSelShp As Visio.Shape = Me._getMarkerShape(id)
            If visSelShp Is Nothing Then Exit Sub

            UtilsVisio.SelectShape(visSelShp, True)

        Catch ex As Exception
            LogFile.AddError(ex.Message, System.Reflection.MethodBase.GetCurrentMethod().Name, Nothing)
        End Try
    End Sub

#End Region

#Region " Private Methods "

    Private Sub _collapseNode(ByVal visShp As Visio.Shape)
        ' if the shape does not exist, then exit
        If visShp Is Nothing Then Exit Sub

        ' create a selection
        Dim visSel As Visio.Selection = UtilsVisio.MakeEmptySelection(visShp)

        ' add the shape to the selection
        UtilsVisio.AddShapeToSelection(visShp, visSel)

        ' collapse the node
        Me._collapseNode(visSel)
    End Sub

    Private Sub _collapseNode(ByVal visSel As Visio.Selection)
        If visSel Is Nothing Then Exit Sub
        If visSel.Count = 0 Then Exit Sub

        For Each visSelShp As Visio.Shape In visSel
            If UtilsVisio.IsSolutionShape(visSelShp) Then
                Dim ndadShp As NDAD_Shape
                ndadShp = New NDAD_Shape(visSelShp)
                ndadShp.Collapse()
            End If
        Next
    End Sub

    Private Sub _deleteConnectors(ByVal visShp As Visio.Shape)
        If UtilsVisio.IsSolutionShape(visShp) = False Then Exit Sub

        Dim ndadShp As NDAD_Shape
        ndadShp = New NDAD_Shape(visShp)

        ' find the associated connectors and remove them
        For Each visConnShape As Visio.Shape In ndadShp.GetConnectors
            ' Connectors shared by two shapes are queued once.
            If Not Me._shapesToDelete.Contains(visConnShape) Then
                Me._shapesToDelete.Add(visConnShape)
            End If
        Next
    End Sub

    Private Sub _expandNode(ByVal visShp As Visio.Shape)
        ' if the shape does not exist, then exit
        If visShp Is Nothing Then Exit Sub

        ' create a selection
        Dim visSel As Visio.Selection = UtilsVisio.MakeEmptySelection(visShp)

        ' add the shape to the selection
        UtilsVisio.AddShapeToSelection(visShp, visSel)

        ' expand the selected shape
        Me._expandNode(visSel)
    End Sub

    Private Sub _expandNode(ByVal visSel As Visio.Selection)
        If visSel Is Nothing Then Exit Sub
        If visSel.Count = 0 Then Exit Sub

        ' set the flag to true so that the expand code is not called
        ' for each add shape event.
        Me._bCodeDroppingShapes = True

        ' try to expand any solution shapes
        For Each visSelShp As Visio.Shape In visSel
            ' The flag set above stays on after this method returns. It is cleared only by the
            ' next NoEventsPending.
            If UtilsVisio.IsSolutionShape(visSelShp) Then
                Dim ndadShp As NDAD_Shape
                ndadShp = New NDAD_Shape(visSelShp)
                ndadShp.Expand()
            End If
        Next
    End Sub

    ''' <summary>
    ''' Zero or less falls back to the first selected shape in the active window. Either lookup
    ''' returns Nothing instead of throwing, for example for an unknown ID or an empty selection.
    ''' </summary>
    Private Function _getMarkerShape(ByVal id As Integer) As Visio.Shape
        If id > 0 Then
            Return Me._getShapeByID(id)
        End If
        Return Me._getSelectedShape()
    End Function

    ''' <summary>
    ''' A positive id gives a selection of that one shape; otherwise the active window's selection
    ''' is used. Non-solution shapes are then removed, so callers see only solution shapes.
    ''' </summary>
    Private Function _getMarkerSelection(ByVal id As Integer) As Visio.Selection
        Dim sel As Visio.Selection
        Dim visShp As Visio.Shape
        'If more than one shape is on the dropped shape both are returned

        If id > 0 Then
            visShp = Me._getShapeByID(id)
            sel = UtilsVisio.MakeEmptySelection(visShp)
            sel.Select(visShp, Visio.VisSelectArgs.visSelect)
        Else
            sel = UtilsVisio.ActiveWindow(Me._visDoc).Selection
        End If

        ' make sure to remove any non-solution shapes; from the last, as each removal shifts the rest
        For i As Integer = sel.Count To 1 Step -1
            visShp = sel(i)
            If UtilsVisio.IsSolutionShape(visShp) = False Then
                sel.Select(visShp, Visio.VisSelectArgs.visDeselect)
            End If
        Next

        Return sel
    End Function

    Private Function _getShapeByID(ByVal id As Integer) As Visio.Shape
        Try
            Return Me._visApp.ActivePage.Shapes.ItemFromID(id)
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    Private Function _getSelectedShape() As Visio.Shape
        Try
            Return Me._visApp.ActiveWindow.Selection(1)
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Applied to the first page on open and to every page added later, so all pages share these
    ''' placement and routing values.
    ''' </summary>
    Private Sub _setPageLayoutSettings(ByVal visPage As Visio.Page)
        Dim visPageSheet As Visio.Shape = visPage.PageSheet

        visPageSheet.Cells("PlaceStyle").ResultIU = 2
        visPageSheet.Cells("PlaceDepth").ResultIU = 3
        visPageSheet.Cells("RouteStyle").ResultIU = 6
        visPageSheet.Cells("ENABLEGRID").ResultIU = 1 ' default is ON, so do not need to know when toggled
        visPageSheet.Cells("LineJumpStyle").ResultIU = 2 ' circles
    End Sub

    ' the shape is only partially setup here, that is the main property data is inserted
    ' into the shape by the calling code
    '
    Private Sub _shapeSetup(ByVal visShp As Visio.Shape, ByVal tn As TreeNode)
        ' record the LDAP path of the directroy object
        visShp.Cells("User.NDAD_ADPath").FormulaU = """" & CStr(tn.Tag) & """"

    End Sub
    ''' <summary>
    ''' Both overloads store the path as a quoted string literal in the cell formula.
    ''' </summary>
    Private Sub _shapeSetup(ByVal visShp As Visio.Shape, ByVal de As DirectoryServices.DirectoryEntry)
        ' record the LDAP path of the directroy object
        visShp.Cells("User.NDAD_ADPath").FormulaU = """" & de.Path & """"

    End Sub

#End Region

#Region " Visio Event Handlers "

    ''' <summary>
    ''' Work queued by the delete handler is done here, once Visio is idle. Pending non-solution
    ''' shapes are deleted first, then the queued solution shapes with their connectors, and then
    ''' the surviving parents are laid out.
    ''' </summary>
    Private Sub _visApp_NoEventsPending(ByVal app As Microsoft.Office.Interop.Visio.Application) Handles _visApp.NoEventsPending
        ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        ' Subject: private _visApp_NoEventsPending()
        '
        ' Output: none.
        '
        ' Notes:
        '   At times when the user is changing views and doing explorations
        '   the runtime may call this routine. It seems the do not block  the
        '   OEM get out of the modal loop. It will just call the modal loop
        '   again immediately.
        '
        ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''

        ' delete all non-solution shapes
        Try
            ' If Delete throws, the selection is emptied but kept instead of set to Nothing, so
            ' those shapes are not retried on the next idle pass.
            If Not Me._nonSolShapesToDelete Is Nothing Then
                Me._nonSolShapesToDelete.Delete()
                Me._nonSolShapesToDelete = Nothing
            End If
        Catch ex As Exception
            ' catch this exception, as it occured in rare instances
            ' when a shape was being dropped and the change page size
            ' dialog was presented
            Me._nonSolShapesToDelete.DeselectAll()
        End Try
        
        ' Delete all connected shapes to solution shapes
        Try
            ' The first queued shape seeds the selection, which is why the count is checked first.
            ' Each queued shape's connectors are added too. On any failure the whole list is
            ' dropped rather than retried.
            If Me._shapesToDelete.Count > 0 Then
                Dim visSel As Visio.Selection
                Dim visSelShp As Visio.Shape, ndadShp As NDAD_Shape

                ' add all the shapes
                visSel = UtilsVisio.MakeEmptySelection(Me._shapesToDelete(0))
                For Each visSelShp In Me._shapesToDelete
                    visSel.Select(visSelShp, Visio.VisSelectArgs.visSelect)

                    ndadShp = New NDAD_Shape(visSelShp)
                    For Each visConnShp As Visio.Shape In ndadShp.GetConnectors
                        visSel.Select(visConnShp, Visio.VisSelectArgs.visSelect)
                    Next
                Next
                visSel.Delete()

                ' clear the list
                Me._shapesToDelete.Clear()
            End If
        Catch ex As Exception
            Me._shapesToDelete.Clear()
        End Try

        ' Layout the children of any solution shape
        Try
            ' Expansion state is refreshed before layout. Only the children of the queued parents
            ' go into the layout selection, not the parents themselves, and all of them are laid
            ' out in one call.
            If Me._shapesToLayout.Count > 0 Then

                ' update the shape's expansion state
                For Each visSelShp As Visio.Shape In Me._shapesToLayout
                    Dim ndadShp As NDAD_Shape
                    ndadShp = New NDAD_Shape(visSelShp)
                    ndadShp.UpdateExpansionState()
                Next

                ' create a selection to all the shapes
                Dim visSelTotal As Visio.Selection = UtilsVisio.MakeEmptySelection(Me._shapesToLayout(0))
                For Each visSelShp As Visio.Shape In Me._shapesToLayout
                    Dim ndadShp As NDAD_Shape
                    ndadShp = New NDAD_Shape(visSelShp)

                    ' add all the children
                    For Each visShp As Visio.Shape In ndadShp.GetAllChildren
                        visSelTotal.Select(visShp, Visio.VisSelectArgs.visSelect)
                    Next
                Next
                visSelTotal.Layout()

                ' clear the list
                Me._shapesToLayout.Clear()
            End If
        Catch ex As Exception
            Me._shapesToLayout.Clear()
        Finally
            ' This is the only place the drop flag is cleared. Once _expandNode or a drop sets it,
            ' connection events and further drops are ignored until Visio next reports that no
            ' events are pending.
            Me._bCodeDroppingShapes = False
        End Try

    End Sub

    Private Sub _visDoc_BeforeDocumentClose(ByVal doc As Microsoft.Office.Interop.Visio.Document) Handles _visDoc.BeforeDocumentClose
    End Sub

    Private Sub _visDoc_PageAdded(ByVal Page As Microsoft.Office.Interop.Visio.Page) Handles _visDoc.PageAdded
        ' set the correct page layout settings
        Me._setPageLayoutSettings(Page)
    End Sub

    Private Function _visDoc_QueryCancelSelectionDelete(ByVal Selection As Microsoft.Office.Interop.Visio.Selection) As Boolean Handles _visDoc.QueryCancelSelectionDelete
        '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        ' Subject: private _visDoc_QueryCancelSelectionDelete()
        '
        '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''

        ' collect all the shapes to be deleted
        ' unless the marker shape is deleted, then don't 
        ' record and of its children because all the children will also
        ' have been deleted (i.e. leaf shapes)

        Dim arshpsCheck As New ArrayList
        Dim arshpsToLayout As New ArrayList
        Dim visSelNonSols As Visio.Selection = Nothing

        ' The first solution shape seeds arshpsCheck with its descendants. A later selected shape
        ' that is already in the list is a descendant of one already recorded, so it is skipped.
        ' Any other shape adds itself and its descendants without duplicates. For example,
        ' selecting a parent and one of its children records the parent's subtree once.
        For Each visSelShp As Visio.Shape In Selection
            If UtilsVisio.IsSolutionShape(visSelShp) Then
                Dim ndadShp As NDAD_Shape
                ndadShp = New NDAD_Shape(visSelShp)

                ' if arshpsCheck has not yet been set,
                ' then set it
                If arshpsCheck.Count = 0 Then arshpsCheck = ndadShp.GetAllChildren

                ' if the marker shape is being deleted data from the parent shape is expected
                If Not arshpsCheck.Contains(visSelShp) Then
                    ' only record the shapes that will be deleted
                    For Each visShpChild As Visio.Shape In ndadShp.GetAllChildren
                        If Not arshpsCheck.Contains(visShpChild) Then
                            arshpsCheck.Add(visShpChild)
                        End If
                    Next
                    arshpsCheck.Add(visSelShp)
                End If

                ' Look for a parent shape and if found then 
                ' add this as a shape to layout after the delete
                Dim visShp As Visio.Shape = ndadShp.GetParentShape
                ' Parents already marked for deletion are not laid out. A parent recorded here may
                ' be marked by a later shape in the loop, so the list is filtered again after the
                ' loop.
                If Not visShp Is Nothing Then
                    If Not arshpsCheck.Contains(visShp) Then
                        arshpsToLayout.Add(visShp)
                    End If
                End If

            Else
                ' a non-solution shape is being deleted
                If visSelNonSols Is Nothing Then
                    visSelNonSols = UtilsVisio.MakeEmptySelection(visSelShp)
                End If
                visSelNonSols.Select(visSelShp, Visio.VisSelectArgs.visSelect)

                ' if the non-solution shape is a dynamic connector
                ' then add the parent shapes to the list of nodes
                ' to layout later
                If visSelShp.OneD Then
                    ' A one-dimensional shape is treated as a connector. The solution shape it
                    ' reports as its connected parent is laid out after the delete.
                    Dim ndadConn As NDAD_Connector = New NDAD_Connector(visSelShp)
                    Dim visShp As Visio.Shape = ndadConn.GetConnectedParent
                    If Not visShp Is Nothing Then
                        arshpsToLayout.Add(visShp)
                    End If
                End If
            End If
        Next

        ' delete all the non-solution shapes
        If Not visSelNonSols Is Nothing Then
            ' This replaces any selection from an earlier delete that the idle pass has not yet
            ' handled.
            Me._nonSolShapesToDelete = visSelNonSols
        End If

        ' remove the shape from the shapes to layout list if neccesary
        Dim count As Integer
        ' Runs backwards so that removing an entry does not shift entries not yet visited.
        For count = arshpsToLayout.Count - 1 To 0 Step -1
            Dim visShp As Visio.Shape = arshpsToLayout(count)
            If arshpsCheck.Contains(visShp) Then
                arshpsToLayout.Remove(visShp)
            End If

        Next

        ' add the leaf shapes to the shape to delete list
        For Each visShp As Visio.Shape In arshpsCheck
            Me._shapesToDelete.Add(visShp)
        Next
        For Each visShp As Visio.Shape In arshpsToLayout
            Me._shapesToLayout.Add(visShp)
        Next

        ' prevent a user from deleting a marker shape incorrectly
        ' cannot delete a solution shape across two or more ranks
        If Not Me._visApp.CurrentScope = 1023 And Not Me._visApp.CurrentScope = 1020 Then
            ' enable the delete
            Return False
        End If

        ' disable the delete
        Return True
    End Function

    ''' <summary>
    ''' Only a drop that follows DraggedTreeNode builds a tree. Finally clears the node, so only the
    ''' first ShapeAdded after a drag builds a tree, and shapes added by the tree builder are
    ''' ignored through the drop flag.
    ''' </summary>
    Private Sub _visDoc_ShapeAdded(ByVal visShp As Microsoft.Office.Interop.Visio.Shape) Handles _visDoc.ShapeAdded
        ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        ' Subject: private sub _visDoc_ShapeAdded()
        '
        ' inputs:	Visio.Shape
        '
        ' Output:	none.
        '
        ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        ' For adding the subdirectory information - it should not expand all the subdirectories

        ' make sure that there is a treenode being dragged
        If Me._nodeDragging Is Nothing Then Exit Sub

        ' ignore any drops if the code is in the process of building other shapes
        If Me._bCodeDroppingShapes Then Exit Sub

        Try
            ' make sure no resizing until all the shapes are dropped
            Me._visApp.DeferRecalc = True

            ' get the node to drop
            Dim nodeToDrop As NdadNode = NodeCreator.GetNdadNodeTree(Me._nodeDragging, True)

            ' Exiting here still runs Finally, which restores DeferRecalc and clears the dragged
            ' node. The drop flag is not set on this path.
            If nodeToDrop Is Nothing Then Exit Sub

            ' create a top level parent shape
            Dim visMng As VisManyFromNdadNode

            ' set the flag to true so that the expand code is not called
            ' for each add shape event.
            Me._bCodeDroppingShapes = True
            ' The dropped shape becomes the root of the tree. Its ID is positive, so
            ' LayoutChildren works on this shape rather than on the current selection.
            visMng = New VisManyFromNdadNode(nodeToDrop, visShp)
            visMng.DropTree()

            ' call layout code
            Me.LayoutChildren(visShp.ID)

        Catch ex As Exception
            LogFile.AddError(ex.Message, System.Reflection.MethodBase.GetCurrentMethod().Name, Nothing)
        Finally
            ' Always restored, even when the drop fails or exits early.
            Me._visApp.DeferRecalc = False
            Me._nodeDragging = Nothing

        End Try

        ' select the new shape
        UtilsVisio.SelectShape(visShp, True)
    End Sub

#End Region

End Class
