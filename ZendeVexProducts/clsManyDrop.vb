Imports Visio = Microsoft.Office.Interop.Visio

Partial Public Class VisManyConnector
	#Region "Enums and Constants"
		''' <summary>
		''' Section, row and cell indexes for connector cells, stored in the flat
		''' four-shorts-per-cell layout used by the setters below: vsObject goes in the section
		''' slot, vr1D and vrMisc in the row slot, and the vc values in the cell slot.
		''' </summary>
		Const vsObject As Short = 1
		Const vrMisc As Short = 17
		Const vr1D As Short = 4
		Const vcBegX As Short = 0
		Const vcBegY As Short = 1
		Const vcEndX As Short = 2
		Const vcEndY As Short = 3
		Const vcBegTrig As Short = 11
		Const vcEndTrig As Short = 12
		Const vcObjType As Short = 13

		''' <summary>
		''' The begin formula is written only for the first begin row set by _setBegFormula, and the
		''' end formula only for the first end row set by _setEndFormula (see the flags below).
		''' </summary>
		Const _BegFormula As String = "_WALKGLUE(BegTrigger,EndTrigger,WalkPreference)"
		Const _EndFormula As String = "_WALKGLUE(EndTrigger,BegTrigger,WalkPreference)"
		''' <summary>
		''' [ID] is replaced with a shape ID formatted in invariant culture, so for BegId 12 the
		''' text becomes _XFTRIGGER(Sheet.12!EventXFMod).
		''' </summary>
		Const _TriggerFormula As String = "_XFTRIGGER(Sheet.[ID]!EventXFMod)"
		Const _IdToken As String = "[ID]"
		''' <summary>
		''' Written to the ObjType cell of the shapes at either end of a connector.
		''' </summary>
		Const _ObjTypeFormula As String = "1"
	#End Region

    #Region "Class Level Vars"
		''' <summary>
		''' These are parallel flat arrays: _cellIDs holds four entries per cell (shape ID, section,
		''' row, cell) and _formulas holds one per cell, so formula k pairs with _cellIDs positions
		''' 4k to 4k+3.
		''' </summary>
		Private _cellIDs As Array
		Private _formulas As Array

		''' <summary>
		''' These are the next free positions in _cellIDs and _formulas; each setter advances both
		''' by matching amounts, which keeps the 4:1 ratio.
		''' </summary>
		Private _iCellIdIndex As Integer
		Private _iFormulaIndex As Integer
		''' <summary>
		''' These are set by the first _setBegFormula and _setEndFormula calls; later calls skip
		''' writing their formula slots but still advance the index past them.
		''' </summary>
		Private _bFirstBegTrigSet As Boolean = false
		Private _bFirstEndTrigSet As Boolean  = false

		''' <summary>
		''' Holds VisManyConnectItem entries; AddConnItem creates the list on its first call.
		''' </summary>
		Private _conns As ArrayList
		Private _visPage As Visio.Page
    #End Region

    #Region "Public Methods"
		''' <summary>
		''' Returns at once if AddConnItem was never called. The steps run in order because
		''' selecting connectors for SendToBack uses each item's ConnId.
		''' </summary>
		Public Sub DoConnectors(ByVal visPage As Visio.Page)
			If _conns Is Nothing Then Exit Sub
			_visPage = visPage
			_dropConnsAndSetIds
			_setConnectionFormulas
			_sendConnsToBack
		End Sub

		''' <summary>
		''' IDs of zero or less are not assigned, so those ends keep VisManyConnectItem's own
		''' defaults.
		''' </summary>
		Public Sub AddConnItem(ByVal idBeg As Short, ByVal idEnd As Short)
			Dim connItem As New VisManyConnectItem
			If idBeg > 0 Then connItem.BegId = idBeg
			If idEnd > 0 Then connItem.EndId = idEnd

			If _conns Is Nothing Then _conns = New ArrayList
			_conns.Add(connItem)
		End Sub
    #End Region

    #Region "Private Methods"
		''' <summary>
		''' Walks _cellIDs four entries at a time and builds one text line from shape ID, section,
		''' row, cell and, when present, the paired formula; j advances once per cell, matching the
		''' 4:1 layout.
		''' </summary>
		Private Sub _dump()
			Dim i, j As Integer
			Dim s As String
			For i = 0 To _cellIDs.Length - 1 Step 4
				s = _cellIDs.GetValue(i).ToString & ", "
				s &= _cellIDs.GetValue(i + 1).ToString & ", "
				s &= _cellIDs.GetValue(i + 2).ToString & ", "
				s &= _cellIDs.GetValue(i + 3).ToString & ", "
				If _formulas.GetValue(j) Is Nothing = False Then _
					s &= _formulas.GetValue(j).ToString
				j = j + 1
			Next
		End Sub

		''' <summary>
		''' Returns the index of the document master whose universal name is Dynamic Connector,
		''' ignoring case. If no such master exists, it drops the application's connector tool data
		''' object onto the document, which adds a master, and returns that master's index.
		''' </summary>
		Private Function _getConnMstIndex() As Short
			For Each m As Visio.Master In _visPage.Document.Masters
				If String.Compare(m.NameU,"Dynamic Connector",True)= 0 Then
					Return m.Index
				End If
			Next
			Dim visMst As Visio.Master = _
				_visPage.Document.Drop(_visPage.Application.ConnectorToolDataObject, _
					0, 0)

			return  visMst.Index

		End Function

		Private Function _getShape(ByVal id As Integer, ByVal pg As Visio.Page) As _
			Visio.Shape
			return  pg.Shapes.ItemFromID(id)
		End Function

		''' <summary>
		''' Puts every connector in _conns into one selection by ConnId and sends them back in one
		''' call, so the lines sit behind the shapes they join.
		''' </summary>
		Private Sub _sendConnsToBack()
			Dim  selAllConns As Visio.Selection = _
				_visPage.CreateSelection(Visio.VisSelectionTypes.visSelTypeEmpty,Visio.VisSelectMode.visSelModeSkipSuper)
			For Each myCI As VisManyConnectItem In _conns
				selAllConns.Select(_visPage.Shapes.ItemFromID(myCI.ConnId), _
					Visio.VisSelectArgs.visSelect)

			Next
			selAllConns.SendToBack
		End Sub

		''' <summary>
		''' Addresses the connector's BegX and BegY cells in the 1D row, using 8 _cellIDs slots and
		''' 2 formula slots. Starting from index 0, BegX fills positions 0-3, BegY fills 4-7, and
		''' formula slot 0 gets _BegFormula only on the first call.
		''' </summary>
		Private Sub _setBegFormula(ByVal connItem As VisManyConnectItem)
			Dim iStart As Integer = _iCellIdIndex
			Dim strTrigFormula As String = _
				_TriggerFormula.Replace(_idToken, _
					connItem.BegId.ToString(System.Globalization.CultureInfo.InvariantCulture))
			_cellIDs.SetValue(connItem.ConnId, iStart)
			_cellIDs.SetValue(vsObject, iStart + 1)
			_cellIDs.SetValue(vr1D, iStart + 2)
			_cellIDs.SetValue(vcBegX, iStart + 3)

			_cellIDs.SetValue(connItem.ConnId, iStart + 4)
			_cellIDs.SetValue(vsObject, iStart + 5)
			_cellIDs.SetValue(vr1D, iStart + 6)
			_cellIDs.SetValue(vcBegY, iStart + 7)
			_iCellIdIndex = _iCellIdIndex + 8

			If _bFirstBegTrigSet = false Then
				_formulas.SetValue(_BegFormula, _iFormulaIndex)
				_bFirstBegTrigSet = True
			End If

			_iFormulaIndex = _iFormulaIndex + 2
		End Sub
		''' <summary>
		''' Mirrors _setBegFormula for EndX and EndY, placing _EndFormula only on the first call.
		''' </summary>
		Private Sub _setEndFormula(ByVal connItem As VisManyConnectItem)
			Dim iStart As Integer = _iCellIdIndex
			_cellIDs.SetValue(connItem.ConnId, iStart)
			_cellIDs.SetValue(vsObject, iStart + 1)
			_cellIDs.SetValue(vr1D, iStart + 2)
			_cellIDs.SetValue(vcEndX, iStart + 3)

			_cellIDs.SetValue(connItem.ConnId, iStart + 4)
			_cellIDs.SetValue(vsObject, iStart + 5)
			_cellIDs.SetValue(vr1D, iStart + 6)
			_cellIDs.SetValue(vcEndY, iStart + 7)
			_iCellIdIndex = _iCellIdIndex + 8

			If _bFirstEndTrigSet = false Then
				_formulas.SetValue(_EndFormula, _iFormulaIndex)
				_bFirstEndTrigSet = True
			End If
			_iFormulaIndex = _iFormulaIndex + 2
		End Sub
		''' <summary>
		''' Addresses the connector's BegTrig cell in the misc row and pairs it with a trigger
		''' formula built from BegId. It uses 4 _cellIDs slots and 1 formula slot.
		''' </summary>
		Private Sub _setBegTriggerFormula(ByVal connItem As VisManyConnectItem)
			Dim iStart As Integer = _iCellIdIndex
			Dim strTrigFormula As String = _
				_TriggerFormula.Replace(_idToken, _
					connItem.BegId.ToString(System.Globalization.CultureInfo.InvariantCulture))
			_cellIDs.SetValue(connItem.ConnId, iStart)
			_cellIDs.SetValue(vsObject, iStart + 1)
			_cellIDs.SetValue(vrMisc, iStart + 2)
			_cellIDs.SetValue(vcBegTrig, iStart + 3)
			_iCellIdIndex = _iCellIdIndex + 4

			_formulas.SetValue(strTrigFormula, _iFormulaIndex)
			_iFormulaIndex = _iFormulaIndex + 1
		End Sub
		''' <summary>
		''' Same as _setBegTriggerFormula, but for the EndTrig cell, with the formula built from
		''' EndId.
		''' </summary>
		Private Sub _setEndTriggerFormula(ByVal connItem As VisManyConnectItem)
			Dim iStart As Integer = _iCellIdIndex
			Dim strTrigFormula As String = _
				_TriggerFormula.Replace(_idToken, _
					connItem.EndId.ToString(System.Globalization.CultureInfo.InvariantCulture))
			_cellIDs.SetValue(connItem.ConnId, iStart)
			_cellIDs.SetValue(vsObject, iStart +1)
			_cellIDs.SetValue(vrMisc, iStart + 2)
			_cellIDs.SetValue(vcEndTrig, iStart + 3)
			_iCellIdIndex = _iCellIdIndex + 4

			_formulas.SetValue(strTrigFormula, _iFormulaIndex)
			_iFormulaIndex = _iFormulaIndex + 1
		End Sub
		''' <summary>
		''' Addresses the ObjType cell of the begin shape, not the connector, and sets it to 1.
		''' </summary>
		Private Sub _setFromShapeObjTypeformula(ByVal connItem As VisManyConnectItem)
			Dim iStart As Integer = _iCellIdIndex
			_cellIDs.SetValue(connItem.BegId, iStart)
			_cellIDs.SetValue(vsObject, iStart +1)
			_cellIDs.SetValue(vrMisc, iStart +2)
			_cellIDs.SetValue(vcObjType, iStart +3)
			_formulas.SetValue(_ObjTypeFormula, _iFormulaIndex)

			_iCellIdIndex = _iCellIdIndex + 4
			_iFormulaIndex = _iFormulaIndex + 1
		End Sub
		''' <summary>
		''' Same as _setFromShapeObjTypeformula, but for the end shape's ObjType cell.
		''' </summary>
		Private Sub _setToShapeObjTypeformula(ByVal connItem As VisManyConnectItem)
			Dim iStart As Integer = _iCellIdIndex
			_cellIDs.SetValue(connItem.EndId, iStart)
			_cellIDs.SetValue(vsObject, iStart +1)
			_cellIDs.SetValue(vrMisc, iStart +2)
			_cellIDs.SetValue(vcObjType, iStart +3)
			_formulas.SetValue(_ObjTypeFormula, _iFormulaIndex)

			_iCellIdIndex = _iCellIdIndex + 4
			_iFormulaIndex = _iFormulaIndex + 1
		End Sub
	#End Region
End Class

''' <summary>
''' Describes one shape in the tree: its master, the shape ID it has or will receive, the formulas
''' and text to apply, and its child items.
''' </summary>
Public Class VisManyDropItem
	''' <summary>
	''' Quote character, used to build formula string literals.
	''' </summary>
	Private Const QT as Char = """"c
	Private _vmMaster As VisManyMaster
	Private _shapeId As Short
	Private _formulas As ArrayList
	Private _childItems As ArrayList
	Private _text As String = String.Empty

	#Region "Public Props"
        Public ReadOnly Property Master() As VisManyMaster
            Get
                Return _vmMaster
            End Get
        End Property
		Public Property ShapeId As Short
			Get
				Return _shapeId
			End Get
			Set
                _shapeId = Value
			End Set
		End Property
		Public Property Text As String
			Get
				Return _text
			End Get
			Set
			  _text = Value
			End Set
		End Property
        Public ReadOnly Property Formulas() As ArrayList
            Get
                Return _formulas
            End Get
        End Property
		''' <summary>
		''' Returns 0 before any child is added, because the list is created lazily.
		''' </summary>
		Public ReadOnly Property ChildCount() As Integer
			Get
				If _childItems Is Nothing Then Return 0
				Return _childItems.Count
			End Get
		End Property
        Public ReadOnly Property ChildItems() As ArrayList
            Get
                Return _childItems
            End Get
        End Property
	#End Region

	#Region "Constructors"
		''' <summary>
		''' Used for a shape already on the page, which has no master wrapper.
		''' </summary>
		Public Sub New(ByVal idShape As Short)
			_shapeId = idShape
		End Sub

		''' <summary>
		''' Used for an existing page shape whose master is wrapped so its cells can be resolved.
		''' </summary>
		Public Sub New(ByVal idShape As Short, ByRef visMaster As Visio.Master)
			_shapeId = idShape
			_vmMaster = New VisManyMaster(visMaster)
		End Sub

		''' <summary>
		''' Used by VisManyDropper.AddDropItem; ShapeId stays 0 until _setShapeIds copies in the ID
		''' returned by DropMany.
		''' </summary>
		Public Sub New(ByRef vmMaster As VisManyMaster)
			_vmMaster = vmMaster

		End Sub
	#End Region

	#Region "Public Methods"
		Public Sub AddChildItem(ByRef vmdiChild As VisManyDropItem)
			If _childItems Is Nothing Then _childItems = New ArrayList
			_childItems.Add(vmdiChild)
		End Sub

		''' <summary>
		''' Resolves the cell through the master's default Cell property, which gives Nothing when
		''' the master shape lacks the cell. The formula text is stored as given, so it is evaluated
		''' as an expression.
		''' </summary>
		Public Sub AddFormula(ByRef cellNameU As String, ByRef formula As String)
			If _formulas Is Nothing Then _formulas = New ArrayList
			Dim fs As New FormulaSrc(_vmMaster(cellNameU), formula)
			_formulas.Add(fs)
		End Sub

		''' <summary>
		''' Turns plain text into a formula string literal by doubling inner quotes and then
		''' wrapping the whole in quotes, so ab"c becomes "ab""c".
		''' </summary>
		Public Sub AddStringFormula(ByRef cellNameU As String, ByRef formula As String)
			If _formulas Is Nothing Then _formulas = New ArrayList
			Dim strForm As String = formula.Replace(QT, QT & QT)
			strForm = QT & strForm & QT
			Dim fs As New FormulaSrc(_vmMaster(cellNameU), strForm)
			_formulas.Add(fs)
		End Sub
	#End Region
End Class

''' <summary>
''' Pairs a master cell address with formula text; ShapeId is filled in later by
''' VisManyDropper._addItemFormulas.
''' </summary>
Public Class FormulaSrc
	Public Cell As CellSrc
	Public ShapeId As Short
	Public Formula As String

	Public Sub New(ByVal theCellSrc As CellSrc, ByVal theFormulaString As String)
		Cell = theCellSrc 'need to set a ref to the masters cell here
		Formula = theFormulaString
	End sub
End Class

''' <summary>
''' Queues drop items against one page, drops them together, writes all their formulas in one call,
''' then connects parents to children.
''' </summary>
Public Class VisManyDropper
	Private _dropItems As ArrayList
	Private _hshVmMasters As Hashtable
	Private _visPage As Visio.Page
	Private _formulaResults As Array
	Private _formulas As ArrayList
	Private _mastersToDrop As Array
	Private _xyArray As Array
	Private _shapeIDArray As Array
	Private _iShapeCt As Integer
	Private _idTopShape As Short

	Private Const VisSectObj As Short = 1
	Private Const VisRowXform As Short = 1
	Private Const VisRowPinX As Short = 0
	Private Const VisRowPinY As Short = 1

	#Region "Public Props"
		Public Property IdTopShape As Short
			Get
				Return _idTopShape
			End Get
			Set
			  _idTopShape = Value
			End Set
		End Property
	#End Region

    #Region "Constructors"
        Public Sub New(ByRef visPage As Visio.Page)
            _visPage = visPage
            _dropItems = new ArrayList
            _hshVmMasters = New Hashtable
        End sub
	#End Region

    #Region "Public Methods"

        ''' <summary>
        ''' Wraps the named master, cached per name, in a new item and queues it. The queue order
        ''' becomes the DropMany order and is later used to map the returned IDs back onto items.
        ''' </summary>
        Public Function AddDropItem(masterNameU As String) As VisManyDropItem
            Dim vmdiReturn As VisManyDropItem
            Dim vmMaster As VisManyMaster = _getMaster(masterNameU)
            vmdiReturn = New VisManyDropItem(vmMaster)
            _dropItems.Add(vmdiReturn)
            Return vmdiReturn
        End Function

        ''' <summary>
        ''' Drops every item's master in one DropMany in a row below the top shape, gives each item
        ''' its shape ID, writes all the items' formulas (the top item's too) in one SetFormulas,
        ''' sets the texts and joins each parent to its children with connectors.
        ''' </summary>
        Public Sub ExpandTree(ByRef vmdiTop As VisManyDropItem)
            _idTopShape = vmdiTop.ShapeId
            If _dropItems.Count > 0 Then
                Dim visShpTop As Visio.Shape = _visPage.Shapes.ItemFromID(_idTopShape)
                Dim x As Double = visShpTop.Cells("PinX").ResultIU
                ' Items form a row one internal unit below the top shape's pin, each one unit
                ' right of the previous; with the top pin at (2,5), item i lands at (2+i,4).
                Dim y As Double = visShpTop.Cells("PinY").ResultIU - 1
                _mastersToDrop = Array.CreateInstance(GetType(Object), _dropItems.Count)
                _xyArray = Array.CreateInstance(GetType(Double), _dropItems.Count * 2)
                For i As Integer = 0 To _dropItems.Count - 1
                    _mastersToDrop.SetValue(DirectCast(_dropItems(i), VisManyDropItem).Master.Index, i)
                    _xyArray.SetValue(x + i, i * 2)
                    _xyArray.SetValue(y, i * 2 + 1)
                Next
                ' DropMany fills _shapeIDArray with the new shapes' IDs in the same order as
                ' _mastersToDrop.
                _visPage.DropMany(_mastersToDrop, _xyArray, _shapeIDArray)
                _setShapeIds()
            End If

            ' The top item's formulas are queued first, then each dropped item's, which runs only
            ' after _setShapeIds has assigned their IDs.
            _addItemFormulas(vmdiTop)
            _addAllFormulas()
            _setFormulas()

            If vmdiTop.Text <> String.Empty Then _visPage.Shapes.ItemFromID(vmdiTop.ShapeId).Text = vmdiTop.Text
            _setText()
            _dropConnectors(vmdiTop)
        End Sub

    #End Region

    #Region "Private Methods"
        ''' <summary>
        ''' Adds one connector from the top shape to each of its children, then one from each queued
        ''' item to each of its own children, and hands them all to VisManyConnector in a single
        ''' DoConnectors call.
        ''' </summary>
        Private Sub _dropConnectors(ByRef vmdiTop As VisManyDropItem)
            Dim vmc As New VisManyConnector

            If vmdiTop.ChildCount > 0 Then
                For Each vmdi As VisManyDropItem In vmdiTop.ChildItems
                    vmc.AddConnItem(vmdiTop.ShapeId, vmdi.ShapeId)
                Next
            End If


            For Each vmdiChild As VisManyDropItem In _dropItems
                If vmdiChild.ChildCount > 0 Then
                    For Each vmdiGrand As VisManyDropItem In vmdiChild.ChildItems
                        vmc.AddConnItem(vmdiChild.ShapeId, vmdiGrand.ShapeId)
                    Next
                End If
            Next
            vmc.DoConnectors(_visPage)
        End Sub

		''' <summary>
		''' Counts only the children of queued items; the top item's children are not included.
		''' </summary>
		Private Function _getConnectorCount() As Integer
			Dim iReturn As Integer
			For Each vmdi As VisManyDropItem In _dropItems
				iReturn += vmdi.ChildCount
			Next

			Return iReturn
		End Function

		''' <summary>
		''' Caches one VisManyMaster per requested name, matching document masters while ignoring
		''' case. When no master matches, nothing is cached, and the Hashtable lookup returns
		''' Nothing.
		''' </summary>
		Private Function _getMaster(ByVal masterNameU As String) As VisManyMaster
			Dim vMaster As Visio.Master
			If _hshVmMasters.ContainsKey(masterNameU) = False Then
				For Each vMaster In _visPage.Document.Masters
					If String.Compare(masterNameU,vMaster.NameU,True) = 0 Then
						Dim oVmMaster As new VisManyMaster(vMaster)
						_hshVmMasters.Add(masterNameU, oVmMaster)
					End If
				Next
			End If

			return DirectCast(_hshVmMasters.Item(masterNameU),VisManyMaster)
		End Function

		Private Sub _layout()

		End Sub

		Private Sub _addAllFormulas()
			For Each vmdi As VisManyDropItem In _dropItems
				_addItemFormulas(vmdi)
			Next
		End Sub

		''' <summary>
		''' Stamps each FormulaSrc with the item's current ShapeId, so it must run after
		''' _setShapeIds. The same FormulaSrc objects are added by reference.
		''' </summary>
		Private Sub _addItemFormulas(ByRef vdmi As VisManyDropItem)
			If _formulas Is Nothing Then _formulas = New ArrayList
			For Each fSrc As FormulaSrc In vdmi.Formulas
				fSrc.ShapeId = vdmi.ShapeId
				_formulas.Add(fSrc)
			Next
		End Sub

		''' <summary>
		''' Writes the collected formulas in one SetFormulas: four shorts a cell (shape ID, section,
		''' row, cell). Cells the master lacks are left out.
		''' </summary>
		Private Sub _setFormulas()
			' Returns when no item formulas were ever queued.
			If _formulas Is Nothing Then Exit Sub
			Dim srcs As New ArrayList
			For Each fSrc As FormulaSrc In _formulas
				' Keeps only sources whose cell resolved to a named master cell.
				If fSrc.Cell.NameU IsNot Nothing Then srcs.Add(fSrc)
			Next
			' Each cell takes four shorts, so with 3 sources sidSrc has 12 entries and
			' formulaArray has 3.
			Dim sidSrc As Array = Array.CreateInstance(GetType(Short), srcs.Count * 4)
			Dim formulaArray As Array = Array.CreateInstance(GetType(Object), srcs.Count)
			For i As Integer = 0 To srcs.Count - 1
				Dim fSrc As FormulaSrc = DirectCast(srcs(i), FormulaSrc)
				sidSrc.SetValue(fSrc.ShapeId, i * 4)
				sidSrc.SetValue(fSrc.Cell.S, i * 4 + 1)
				sidSrc.SetValue(fSrc.Cell.R, i * 4 + 2)
				sidSrc.SetValue(fSrc.Cell.C, i * 4 + 3)
				formulaArray.SetValue(fSrc.Formula, i)
			Next
			_visPage.SetFormulas(sidSrc, formulaArray, 0)
		End Sub

		''' <summary>
		''' Copies IDs back by position: the i-th ID returned by DropMany belongs to the i-th queued
		''' item.
		''' </summary>
		Private Sub _setShapeIds()
			If _shapeIDArray Is Nothing Then Exit Sub
			For i As Integer = 0 To _shapeIDArray.Length - 1
				DirectCast(_dropItems(i),VisManyDropItem).ShapeId = _
					CType(_shapeIDArray.GetValue(i),Short)
			Next
		End Sub

		Private Sub _setText()
			For Each  vmdi As VisManyDropItem In _dropItems
				If vmdi.Text <> String.Empty Then
					_visPage.Shapes.ItemFromID(vmdi.ShapeId).Text = vmdi.Text

				End If
			Next
		End Sub
	#End Region
End Class

''' <summary>
''' Builds drop items from an NdadNode tree rooted at an existing page shape, loads each item with
''' path, text, expansion-state and property formulas, and hands the tree to VisManyDropper to drop
''' and connect.
''' </summary>
Public Class VisManyFromNdadNode
	Private _vmdDropper As VisManyDropper
	Private _vmdiTopShape As VisManyDropItem
	Private _visDoc As Visio.Document
	Private _visPage As Visio.Page
	Private _ndnTopNode As NdadNode

	''' <summary>
	''' The numeric value is written as text to User.NDAD_ExpansionState; for example, Info writes
	''' 2.
	''' </summary>
	Public Enum ExpansionStates
		Expand = 0
		Collapse = 1
		Info = 2
		Ambiguous = 3
	End Enum

	#Region "Constructors"
		Public Sub New(ByRef nodeNdad As NdadNode, ByRef visShape As Visio.Shape)
			_visPage = visShape.ContainingPage
			_visDoc = visShape.Document
			_vmdDropper = New VisManyDropper(_visPage)
			_ndnTopNode = nodeNdad

			' Convert.ToInt16 throws an OverflowException for shape IDs above 32767.
			_vmdiTopShape = New VisManyDropItem(Convert.ToInt16(visShape.ID),visShape.Master)
			_vmdiTopShape.Text = nodeNdad.DisplayName
		End Sub

	#End Region

	#Region "Public Methods"

        ''' <summary>
        ''' Builds the full child tree first, then queues the top item's text, property, path and
        ''' expansion-state formulas, so they are written in the same SetFormulas call as the
        ''' children's.
        ''' </summary>
        Public Sub DropTree()
            _getAllItems(_vmdiTopShape, _ndnTopNode)
            _vmdiTopShape.AddStringFormula("User.text", _ndnTopNode.DisplayName)

            _addFormulasAdProps(_vmdiTopShape, _ndnTopNode)
            _addFormulasPathInfo(_vmdiTopShape, _ndnTopNode)
            _addFormulasExpStateTopNode()
            _vmdDropper.ExpandTree(_vmdiTopShape)
        End Sub

		''' <summary>
		''' Queues Collapse for the top item, then _addFormulasExpStateTopNode queues a second value
		''' for the same cell; both go out in one SetFormulas, in that order.
		''' </summary>
		Public Sub ExpandTree()
			_addFormulasExpState(_vmdiTopShape, ExpansionStates.Collapse)
			_getAllItems(_vmdiTopShape, _ndnTopNode)
			_addFormulasExpStateTopNode
			_vmdDropper.ExpandTree(_vmdiTopShape)
		End Sub
	#End Region

	#Region "Private Methods"
		Private Function _addDropItem(ByRef ndadNode As NdadNode) As VisManyDropItem
			Dim vmdReturn As VisManyDropItem = _
				_vmdDropper.AddDropItem(ndadNode.GetVisioMaster(_visDoc).NameU)
			_addFormulasForItem(vmdReturn, ndadNode)
			vmdReturn.Text = ndadNode.DisplayName
			Return vmdReturn
		End Function

		''' <summary>
		''' Returns without queuing anything when the node has no properties. Otherwise names and
		''' values are flattened into two strings joined by /;/ and stored as quoted literals.
		''' </summary>
		Private Sub _addFormulasAdProps(ByRef vmdi As VisManyDropItem, ByRef ndn As NdadNode)
			If ndn.Properties Is Nothing Then Exit Sub
			Dim propNames, propVals As String
			ndn.Properties.GetLists(propNames, propVals, "/;/")
			vmdi.AddStringFormula("Prop.NDAD_ADPropNames", propNames)
			vmdi.AddStringFormula("Prop.NDAD_ADPropValues", propVals)

		End Sub

		Private Sub _addFormulasPathInfo(ByRef vmdi As VisManyDropItem, ByRef ndn As NdadNode)
			vmdi.AddStringFormula("User.NDAD_ADPath", ndn.AdPath)
			vmdi.AddStringFormula("User.NDAD_ADPath.Prompt", ndn.DomainName)
		End Sub

		''' <summary>
		''' If the top node has children but its Children list is Nothing, it gets Expand; if the
		''' list is present, Collapse; if it has no children, Info.
		''' </summary>
		Private Sub _addFormulasExpStateTopNode()
			If _ndnTopNode.HasChildren Then
				If _ndnTopNode.Children Is Nothing Then
					_addFormulasExpState(_vmdiTopShape, ExpansionStates.Expand)
				Else
					_addFormulasExpState(_vmdiTopShape, ExpansionStates.Collapse)
				End If
			Else
				_addFormulasExpState(_vmdiTopShape, ExpansionStates.Info)
			End If
		End Sub

		''' <summary>
		''' Writes the enum value unquoted, so the cell holds a number; for example, Collapse gives
		''' 1.
		''' </summary>
		Private Sub _addFormulasExpState(ByRef vmdi As VisManyDropItem, ByVal state As ExpansionStates)
			Dim numericVal As Short = CType(state, Short)
			vmdi.AddFormula("User.NDAD_ExpansionState", numericVal.ToString)
		End Sub

		Private Sub _addFormulasForItem(ByRef vmdi As VisManyDropItem, ByRef ndn As NdadNode)
			_addFormulasPathInfo(vmdi, ndn)
			vmdi.AddStringFormula("User.Text", ndn.DisplayName)

			' Child items never get Collapse; only the top item is marked Collapse, in
			' _addFormulasExpStateTopNode or ExpandTree.
			If ndn.HasChildren Then
				_addFormulasExpState(vmdi, ExpansionStates.Expand)
			else
				_addFormulasExpState(vmdi, ExpansionStates.Info)
			End If

			_addFormulasAdProps(vmdi, ndn)
		End Sub

		''' <summary>
		''' Depth-first: each child is queued and linked to its parent before its own children, so a
		''' parent is always queued before its descendants. A child recurses only when
		''' ChildCount(False) is above zero.
		''' </summary>
		Private Sub _getAllItems(ByRef vmdiParent As VisManyDropItem, _
			ByRef ndadParent As NdadNode)
			If ndadParent.Children Is Nothing Then Exit Sub
			Dim vmdiChild As VisManyDropItem
            Dim ndadChild As NdadNode
			For Each ndadChild In ndadParent.Children
				vmdiChild = _addDropItem(ndadChild)
				vmdiParent.AddChildItem(vmdiChild)
				If ndadChild.ChildCount(False) > 0 Then _getAllItems(vmdiChild, ndadChild)
			Next
		End Sub
	#End Region
End Class

''' <summary>
''' Wraps a master by its index and first shape, and resolves cell names to section, row and column
''' addresses, caching each per name.
''' </summary>
Public Class VisManyMaster
	Private _masterName As String
	Private _masterIndex As Integer
	Private _hshCells As Hashtable
	Private _visShp As Visio.Shape

	#Region "Public Props"
		Public ReadOnly Property Index As Integer
			Get
				return _masterIndex
			End Get
		End Property

		''' <summary>
		''' Default property, so vmMaster("User.Text") returns that cell's address.
		''' </summary>
		Public Default ReadOnly Property Cell(ByVal cellNameU As String) As CellSrc
			Get
				return _getCell(cellNameU)
			End Get
		End Property
	#End Region

	#Region "Constructors"
		Public Sub New(ByRef visMst As Visio.Master)
			' Cells are resolved on the master's first shape.
			_visShp = visMst.Shapes(1)
			_masterIndex = visMst.Index
		End Sub
	#End Region

	#Region "Private Methods"
		Private Function _getCell(ByVal cellNameU As String) As CellSrc
			' Names the master shape lacks give Nothing and are not cached, so they are checked
			' again on every lookup.
			If _visShp.CellExistsU(cellNameU,Visio.VisExistsFlags.visExistsAnywhere) = 0 Then Return Nothing
			If _hshCells Is Nothing Then _hshCells = New Hashtable

			If _hshCells.Contains(cellNameU) = False then
				Dim cellM As Visio.Cell = _visShp.CellsU(cellNameU)
				Dim cSrc As New CellSrc
				cSrc.NameU = cellNameU
				cSrc.S = cellM.Section
				cSrc.R = cellM.Row
				cSrc.C = cellM.Column
				_hshCells.Add(cellNameU,cSrc)
			End If
			Dim foundCell As Object  = _hshCells.Item(cellNameU)
			If foundCell Is Nothing = True then Return Nothing
			Return DirectCast(foundCell, CellSrc)
		End Function
	#End Region
End Class
