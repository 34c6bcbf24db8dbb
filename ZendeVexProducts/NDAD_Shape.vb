Imports System.Windows.Forms
Imports Visio = Microsoft.Office.Interop.Visio

Public Class NDAD_Shape
    Private m_visShp As Visio.Shape

    Private m_adPath As String
    Public ReadOnly Property AdPath() As String
        Get
            Return m_adPath
        End Get
    End Property

    Private m_domainName As String
    Public ReadOnly Property DomainName() As String
        Get
            Return m_domainName
        End Get
    End Property

    ''' <summary>
    ''' Both values are read once and cached. Later edits to the User.NDAD_ADPath cell or its Prompt
    ''' are not seen by this instance.
    ''' </summary>
    Public Sub New(ByVal visShp As Visio.Shape)
        m_visShp = visShp

        m_adPath = UtilsVisio.CellResultStr(m_visShp, "User.NDAD_ADPath")
        m_domainName = UtilsVisio.CellResultStr(m_visShp, "User.NDAD_ADPath.Prompt")
    End Sub
    Sub Expand()
        'Select a tree of shapes from current shape. Will stop at 1D (but not collapsed) shapes.
        '	Create Ndad-tree from Ad
        'Create group of it there are multi-children
        'Layout
        Dim visApp As Visio.Application = m_visShp.Application

        Try
            Dim ndadNode As NdadNode = NodeCreator.GetNdadNodeWithConfirmedChildren(m_domainName, m_adPath, True)
            ' A Nothing node means the AD path could not be resolved. The user is told and the
            ' shape is highlighted before returning.
            If ndadNode Is Nothing Then
                MessageBox.Show("Can't find this node in the active directory. Perhaps it no longer exists?")
                m_highlightError()
                Exit Sub
            End If

            If ndadNode Is Nothing Then Exit Sub
            ' When there are no children there is nothing to draw. DeferRecalc has not been turned
            ' on yet at this point.
            If ndadNode.Children.Count = 0 Then Exit Sub

            ' Defers recalculation while many shapes are added. The Finally block turns it back on
            ' on every exit, including after an exception.
            visApp.DeferRecalc = True
            'Retrieve the existing node sub-tree...
            '  Look to remove any immediate child (shapes) from the node...
            '   Remove them from the node...

            'Get shapes with children
            Dim visShp As Visio.Shape
            Dim ndadShp As NDAD_Shape
            ' Children that already have shapes are pruned by AD path, so ExpandTree only adds the
            ' missing ones. A shape's AD path must equal the node's AdPath exactly for it to be
            ' pruned.
            For Each visShp In m_getImmediateChildShapes(m_visShp)
                ndadShp = New NDAD_Shape(visShp)
                ndadNode.PruneChild(ndadShp.AdPath)
            Next


            'Create a new node Group(s) and/or Ndad-tree from Ad
            Dim visT As New VisManyFromNdadNode(ndadNode, m_visShp)
            visT.ExpandTree()


            'Layout (the expanded selection of this shape)
            m_layout(m_visShp)

            'Select the shape that was expanded
            m_selectMe()

            m_visShp.Application.DeferRecalc = False
        Catch ex As Exception
            ' The error is logged and not rethrown, so callers see no failure.
            LogFile.AddError(ex.Message, System.Reflection.MethodBase.GetCurrentMethod().Name, ex.Source)
        Finally
            If visApp Is Nothing = False Then
                visApp.DeferRecalc = False
            End If
        End Try


    End Sub
    ''' <summary>
    ''' The state cell is set to Expand because after the delete the shape offers expansion again.
    ''' </summary>
    Sub Collapse()
        'Get all children from current shape. Stop at Collapsed nodes, so their subtrees are collapsed too.
        m_setExpansionState(m_visShp, ExpansionStates.Expand)

        'Get all the shapes on the page which form a tree rooted from this shape (and subtrees at collapsed shapes)
        Dim arrChildShapes As New ArrayList
        Dim arrConnShapes As New ArrayList
        ' Gathers every descendant shape and connector reached through connectors whose begin is
        ' glued to this shape, at any depth.
        m_getConnectedSubShapes(m_visShp, arrChildShapes, arrConnShapes)

        'Put the Child shapes into a selection (don' forget the connectors)
        Dim visSel As Visio.Selection = UtilsVisio.MakeEmptySelection(m_visShp)

        Dim visShp As Visio.Shape
        For Each visShp In arrChildShapes
            visSel.Select(visShp, Visio.VisSelectArgs.visSelect)
        Next
        For Each visShp In arrConnShapes
            visSel.Select(visShp, Visio.VisSelectArgs.visSelect)
        Next

        'Remove all the children
        If visSel.Count > 0 Then
            ' The layout runs only when something was deleted.
            visSel.Delete()

            'Layout (the collapsed selection of this shape)
            m_layout(m_visShp)
        End If

    End Sub
    Sub Refresh()
        'Rebuild NodeProperties from AD. 
        '  The nodeProperties will be sync'd automatically from the shape.
        Try
            Dim ndadNode As NdadNode = NodeCreator.GetNdadNode(m_domainName, m_adPath, True)
            If ndadNode Is Nothing Then
                MessageBox.Show("Can't find this node in the active directory. Perhaps it no longer exists?")
                m_highlightError()
                Exit Sub
            End If

            Dim nodeListNames As String
            Dim nodeListValues As String
            ' Names and values come back as two strings, each joined with "/;/".
            ndadNode.Properties.GetLists(nodeListNames, nodeListValues, "/;/")

            'Display Name MAY have changed. Refresh it
            m_visShp.CellsU("User.Text").FormulaForceU = UtilsVisio.QuoteString(ndadNode.DisplayName)

            m_visShp.CellsU("Prop.NDAD_ADPropNames").FormulaForceU = UtilsVisio.QuoteString(nodeListNames)
            m_visShp.CellsU("Prop.NDAD_ADPropValues").FormulaForceU = UtilsVisio.QuoteString(nodeListValues)

        Catch ex As Exception
            ' The error is logged and not rethrown. If a later write fails, the cells written
            ' before it keep their new values.
            LogFile.AddError(ex.Message, System.Reflection.MethodBase.GetCurrentMethod().Name, Nothing)
        End Try

    End Sub
    Sub SelectEntireTree()
        'Select ALL the shapes and connectors in the tree...
        m_selectEntireTree(m_visShp)
    End Sub
    Sub UpdateExpansionState()
        'Update this nodes Expansion State. To determine expansion state, look at ndadNode and
        '  Visio Shape, and possibly their status in AD.
        Dim expState As ExpansionStates
        Dim ndadNode As NdadNode = NodeCreator.GetNdadNodeWithImmediateChildren(m_domainName, m_adPath, False)
        If ndadNode Is Nothing Then Exit Sub

        ' No AD children gives Info. AD children but no drawn children gives Expand. Drawn
        ' children that exactly match the AD children give Collapse. Any other mix gives
        ' Ambiguous.
        If Not ndadNode.HasChildren Then
            expState = ExpansionStates.Info
        Else
            Dim arrChildShapes As ArrayList = m_getImmediateChildShapes(m_visShp)
            If arrChildShapes.Count = 0 Then
                expState = ExpansionStates.Expand
            ElseIf m_allImmChildrenPresent(ndadNode.Children, arrChildShapes) Then
                expState = ExpansionStates.Collapse
            Else
                expState = ExpansionStates.Ambiguous
            End If
        End If

        ' Exceptions from writing the state cell are swallowed. A missing cell only asserts in
        ' debug builds.
        Try
            m_setExpansionState(m_visShp, expState)
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Equal counts are required first. After that, each AD child's path removes one matching shape
    ''' path. ArrayList.Remove uses case-sensitive string equality and removes only the first match.
    ''' Example: shapes [A, B] and children [A, C] leave [B], so the result is False.
    ''' </summary>
    Private Function m_allImmChildrenPresent(ByVal ndsChildren As NDAD_Nodes, ByVal arrChildShapes As ArrayList) As Boolean
        'Returns true if all children have a corresponding shape in the tree

        'Test if different counts
        If ndsChildren.Count <> arrChildShapes.Count Then Return False

        'Test if different adPaths (use ArrayList)
        Dim arrAdPaths As New ArrayList
        Dim ndadShp As NDAD_Shape
        Dim visShp As Visio.Shape

        For Each visShp In arrChildShapes
            ndadShp = New NDAD_Shape(visShp)
            arrAdPaths.Add(ndadShp.AdPath)
        Next

        Dim ndadNode As NdadNode
        For Each ndadNode In ndsChildren
            arrAdPaths.Remove(ndadNode.AdPath)
        Next

        'Return True if all were removed successfully
        Return arrAdPaths.Count = 0
    End Function
    ''' <summary>
    ''' Unlike GetAllChildShapesAndConnsSelection, this selection also includes the starting shape.
    ''' </summary>
    Private Sub m_selectEntireTree(ByVal visShp As Visio.Shape)
        'Select this shapes base shape and ALL shapes in child tree (including starting shape)

        'Get a selection of the current shape
        Dim visSel As Visio.Selection = UtilsVisio.MakeEmptySelection(m_visShp)
        visSel.Select(visShp, Visio.VisSelectArgs.visSelect)

        'Select all the child shapes
        Dim selShpTree As Visio.Selection = m_getAllChildShapesAndConnsSelection(visShp)
        Dim visShpChild As Visio.Shape
        For Each visShpChild In selShpTree
            visSel.Select(visShpChild, Visio.VisSelectArgs.visSelect)
        Next

        UtilsVisio.SelectSelection(visSel, False)
    End Sub
    Public Function GetAllChildShapesAndConnsSelection() As Visio.Selection
        'Returns ALL the child shapes (and their connectors) of a shape - forming a tree
        Return m_getAllChildShapesAndConnsSelection(m_visShp)

    End Function
    Public Function GetAllChildren() As ArrayList
        'Returns ALL the child shapes (excluding connectors) of a shape
        Return m_getAllChildShapes(m_visShp)

    End Function
    Public Function GetImmediateChildren() As ArrayList
        'Returns ALL the IMMEDIATE child shapes (excluding connectors) of a shape
        Return m_getImmediateChildShapes(m_visShp)

    End Function
    Public Function GetConnectors() As ArrayList
        'Returns ALL the "outbound-connector" shapes from current shape
        Return m_getConnectors(m_visShp)
    End Function
    Public Function GetParentShape() As Visio.Shape
        'Returns parent shape (located by "IN" conns)
        Return m_getParentShape(m_visShp)
    End Function
    Private Function m_getAllChildrenSelection(ByVal visShp As Visio.Shape) As Visio.Selection
        'Get all the "outbound-connector" shapes from current shape
        '  For each "outbound-connector" get the shape it points to
        '    If it's a solutionShape, not already represented, then
        '      Add the node.
        '      Get connected shapes of this node (recurse).

        Dim arrAllChildren As ArrayList = m_getAllChildShapes(visShp)

        'Select shapes
        Dim selShpTree As Visio.Selection = UtilsVisio.MakeEmptySelection(visShp)
        Dim visShpChild As Visio.Shape
        For Each visShpChild In arrAllChildren
            selShpTree.Select(visShpChild, Visio.VisSelectArgs.visSelect)
        Next
        Return selShpTree
    End Function
    Private Function m_getAllChildShapes(ByVal visShp As Visio.Shape) As ArrayList
        'Returns ALL the child shapes of a shape - forming a tree - but not connecting 1D shapes
        Dim arrAllChildren As New ArrayList
        ' Nothing is passed for connectors, so only 2D shapes are collected.
        m_recurseChildShapes(visShp, arrAllChildren, Nothing)

        Return arrAllChildren
    End Function
    Private Function m_getAllChildShapesAndConnsSelection(ByVal visShp As Visio.Shape) As Visio.Selection
        'Returns All the child shapes AND their connectors, of a shape - forming a tree

        Dim arrChildShapes As New ArrayList
        Dim arrConnShapes As New ArrayList
        m_getConnectedSubShapes(visShp, arrChildShapes, arrConnShapes)

        Dim visSel As Visio.Selection = UtilsVisio.MakeEmptySelection(m_visShp)

        Dim visShpChild As Visio.Shape
        For Each visShpChild In arrChildShapes
            visSel.Select(visShpChild, Visio.VisSelectArgs.visSelect)
        Next
        For Each visShpChild In arrConnShapes
            visSel.Select(visShpChild, Visio.VisSelectArgs.visSelect)
        Next
        Return visSel
    End Function
    ''' <summary>
    ''' FromConnects lists glues made onto visShpFrom, and FromSheet is the gluing connector.
    ''' byBegin and byEnd choose which connector end must be glued here. When both are True, either
    ''' end is accepted. When both are False, the result is Nothing.
    ''' </summary>
    Private Function m_getConnectedShapesByEnd(ByVal visShpFrom As Visio.Shape, ByVal byBegin As Boolean, ByVal byEnd As Boolean, ByVal includeConnectors As Boolean) As ArrayList
        If byBegin = False And byEnd = False Then Return Nothing
        Dim arrConnectedShps As New ArrayList

        Dim visShpConns As Visio.Connects = visShpFrom.FromConnects
        Dim visShpConnector As Visio.Shape
        Dim visConn As Visio.Connect
        Dim visConnConn As Visio.Connect
        Dim bGoodEnd As Boolean = False

        For Each visConn In visShpConns
            visShpConnector = visConn.FromSheet
            If visShpConnector.OneD Then 'Is this a connector

                'Does this connector satisfy the request to get "In" and/or "Out" end?
                If byBegin And byEnd Then
                    bGoodEnd = True
                Else
                    If byBegin Then
                        bGoodEnd = (visConn.FromPart = Visio.VisConnectIndices.visBegin)
                    End If
                    If byEnd Then
                        bGoodEnd = (visConn.FromPart = Visio.VisConnectIndices.visEnd)
                    End If
                End If

                If bGoodEnd Then
                    ' The connector's other glue gives the shape at its far end. When
                    ' includeConnectors is True, the connector is added after each such shape.
                    For Each visConnConn In visShpConnector.Connects
                        If Not (visConnConn Is visConn) Then
                            arrConnectedShps.Add(visConnConn.ToSheet)
                            If includeConnectors Then
                                arrConnectedShps.Add(visShpConnector)
                            End If
                        End If
                    Next
                End If
            End If
            ' Reset for every glue so that one match does not carry over to the next connector.
            bGoodEnd = False
        Next
        ' The result is Nothing rather than an empty list, so callers must test for Nothing.
        If arrConnectedShps.Count = 0 Then Return Nothing
        Return arrConnectedShps
    End Function
    Private Function m_getConnectedShapes(ByVal visShp As Visio.Shape) As ArrayList
        'Get all the "outbound-connector" shapes from current shape
        '  For each "outbound-connector" get the shape it points to
        '    If it's a solutionShape then
        Dim arrConnectedShapes As New ArrayList

        Dim arrConnectors As ArrayList = m_getConnectors(visShp)

        Dim visShpConnector As Visio.Shape
        Dim visShpConn As Visio.Shape

        Dim visConn As Visio.Connect

        For Each visShpConnector In arrConnectors
            For Each visConn In visShpConnector.Connects
                visShpConn = visConn.ToSheet
                ' This skips the shape itself, other 1D shapes, and shapes that are not solution
                ' shapes.
                If visShpConn Is visShp = False And visShpConn.OneD = 0 And UtilsVisio.IsSolutionShape(visShpConn) Then
                    arrConnectedShapes.Add(visShpConn)
                End If
            Next
        Next
        Return arrConnectedShapes
    End Function
    Private Function m_getConnectors(ByVal visShp As Visio.Shape) As ArrayList
        'Get all the outbound connectors from a given shape
        Dim arrConns As New ArrayList
        Dim visShpConnector As Visio.Shape
        Dim visConn As Visio.Connect
        For Each visConn In visShp.FromConnects
            visShpConnector = visConn.FromSheet
            ' Any glued 1D shape is counted, whichever of its ends is glued here.
            If visShpConnector.OneD <> 0 Then arrConns.Add(visShpConnector)
        Next
        Return arrConns
    End Function
    Private Sub m_getConnectedSubShapes(ByVal visShp As Visio.Shape, ByRef arrChildShapes As ArrayList, ByRef arrConnShapes As ArrayList, Optional ByVal allLevels As Boolean = True)
        'Recurses the shape, extracts all 2D subshapes connected to it by branches from only it's 1D parent connectors
        '  [out] arrChildShapes: the child shapes extracted from the shape
        '  [out] arrConnShapes: the 1D connectors used to frame the tree
        '  [in] allLevels: False stops at the shape's immediate children

        Dim arrNodeShapes As New ArrayList
        Dim arrSolTreeShapes As New ArrayList
        Dim visConnNode As Visio.Connect
        Dim visConnConnector As Visio.Connect
        Dim visShpConnector As Visio.Shape
        Dim visShpNode As Visio.Shape

        For Each visConnNode In visShp.FromConnects
            visShpConnector = visConnNode.FromSheet
            ' Only connectors whose begin is glued here are followed. The begin end marks the
            ' parent side and the end marks the child side. m_getParentShape relies on the same
            ' convention.
            If visShpConnector.OneD <> 0 AndAlso visConnNode.FromPart = Visio.VisConnectIndices.visBegin Then
                For Each visConnConnector In visShpConnector.Connects
                    If Not (visConnConnector Is visConnNode) Then
                        visShpNode = visConnConnector.ToSheet

                        'If connector connected to node, and, the node is a solutionShape, then cache the node.
                        If UtilsVisio.IsSolutionShape(visShpNode) Then
                            ' A shape already collected is not descended into again, so a connector
                            ' drawn back to an ancestor cannot make the walk go round for ever.
                            Dim isNewNode As Boolean = arrChildShapes Is Nothing OrElse Not arrChildShapes.Contains(visShpNode)
                            ' Either output list may be Nothing, in which case it is not
                            ' collected. The Contains checks keep each list free of duplicates
                            ' when several connectors reach the same shape.
                            If Not arrConnShapes Is Nothing Then
                                If Not arrConnShapes.Contains(visShpConnector) Then
                                    arrConnShapes.Add(visShpConnector)
                                End If
                            End If

                            If Not arrChildShapes Is Nothing Then
                                If Not arrChildShapes.Contains(visShpNode) Then
                                    arrChildShapes.Add(visShpNode)
                                End If
                            End If
                            If isNewNode AndAlso Not arrNodeShapes.Contains(visShpNode) Then
                                arrNodeShapes.Add(visShpNode)
                            End If
                        End If
                    End If
                Next
            End If
        Next

        'Recurse with each of the captured nodeShapes
        Dim visShpChild As Visio.Shape
        ' Recurses into every new child found at this level, so the results cover all depths.
        If allLevels Then
            For Each visShpChild In arrNodeShapes
                m_getConnectedSubShapes(visShpChild, arrChildShapes, arrConnShapes)
            Next
        End If

    End Sub
    Private Function m_getImmediateChildShapes(ByVal visShp As Visio.Shape) As ArrayList
        Dim arrChildShapes As New ArrayList
        m_getConnectedSubShapes(visShp, arrChildShapes, Nothing, False)
        Return arrChildShapes
    End Function
    Private Function m_getParentShape(ByVal visShp As Visio.Shape) As Visio.Shape
        ' Connectors whose end is glued here lead to the parent at their begin. If there are
        ' several, the first one found is used.
        Dim arrParentShapes As ArrayList = m_getConnectedShapesByEnd(visShp, False, True, False)
        If arrParentShapes Is Nothing Then
            Return Nothing
        Else
            Return CType(arrParentShapes(0), Visio.Shape)
        End If
    End Function
    Private Sub m_highlightError()
        Dim hs As New HighlightShape(m_visShp)
        hs.CreateErrorHighlightShape()
    End Sub
    Private Sub m_layout(ByVal visShp As Visio.Shape)
        Dim visShpParent As Visio.Shape = m_getParentShape(visShp)
        ' A shape with no parent lays out its own subtree. Otherwise the parent's subtree is laid
        ' out so that siblings are rearranged too.
        If visShpParent Is Nothing Then
            visShpParent = visShp
        End If
        Dim selShp As Visio.Selection = m_getAllChildrenSelection(visShpParent)

        'Layout
        If selShp.Count > 0 Then selShp.Layout()
    End Sub
    Private Sub m_recurseChildShapes(ByVal visShp As Visio.Shape, ByRef arrAllChildren As ArrayList, ByVal arrAllConnectors As ArrayList)
        'Recurses the shape, extracts all 2D subshapes connected to it by branches from only it's 1D parent connectors

        Dim arrChildShapes As New ArrayList
        Dim arrConnectors As New ArrayList
        Dim bAddedNodes As Boolean = False

        'Get solution shapes connected to specified shape in an "OUT" part of connector 
        'Here, we can pass nothing for the arrConnShapes (and, if we wish, compare to any connectors returned)
        m_getConnectedSubShapes(visShp, arrChildShapes, arrConnectors)

        Dim visShpChild As Visio.Shape
        Dim visShpConnector As Visio.Shape

        ' When arrAllChildren is Nothing, no nodes are added, so no recursion happens.
        If arrChildShapes.Count > 0 And arrAllChildren Is Nothing = False Then
            For Each visShpChild In arrChildShapes
                'Add if not there
                If arrAllChildren.Contains(visShpChild) = False Then
                    arrAllChildren.Add(visShpChild)
                    bAddedNodes = True
                End If
            Next
        End If
        If arrConnectors.Count > 0 And arrAllConnectors Is Nothing = False Then
            'Check for happy condition
            For Each visShpConnector In arrChildShapes
                If arrAllConnectors.Contains(visShpConnector) = False Then
                    arrAllConnectors.Add(visShpConnector)
                End If
            Next
        End If

        ' Recursion happens only when a new shape was added. A shape that was already collected
        ' does not trigger another descent.
        If bAddedNodes Then
            'USE the subcollection of child nodes to recurse if got here
            For Each visShpChild In arrChildShapes
                m_recurseChildShapes(visShpChild, arrAllChildren, arrAllConnectors)
            Next
        End If
    End Sub
    Private Sub m_selectMe()
        UtilsVisio.SelectShape(m_visShp, True)
    End Sub
    Private Sub m_setExpansionState( _
    ByVal visShp As Visio.Shape, _
    ByVal value As ExpansionStates)

        Const cellName As String = "User.NDAD_ExpansionState"

        ' A missing cell only asserts in debug builds and is otherwise skipped silently.
        If visShp.CellExists(cellName, Visio.VisExistsFlags.visExistsAnywhere) = True Then
            ' The enum's integer value is written as the cell formula.
            visShp.Cells(cellName).FormulaForceU = CInt(value).ToString
        Else
            Debug.Assert(False, "Shape has no Expansion status cell") 'ERROR
        End If
    End Sub
End Class
