' Stand-in for Visio 2003: shapes and their ShapeSheet cells, selections and glue.
Imports System.Text.RegularExpressions

Namespace Microsoft.Office.Interop.Visio

    Public Class Shape
        Private Shared ReadOnly _rowSections As New Dictionary(Of String, Short)(StringComparer.OrdinalIgnoreCase) From {
            {"User", VisSectionIndices.visSectionUser}, {"Prop", VisSectionIndices.visSectionProp},
            {"Actions", VisSectionIndices.visSectionAction}, {"SmartTags", VisSectionIndices.visSectionSmartTag},
            {"Controls", VisSectionIndices.visSectionControls}}
        ''' <summary>The cells of a named row, by column; the first is reached by the row's name.</summary>
        Private Shared ReadOnly _rowColumns As New Dictionary(Of Short, String()) From {
            {VisSectionIndices.visSectionUser, {"", "Prompt"}},
            {VisSectionIndices.visSectionProp, {"", "Prompt", "Label", "Format", "SortKey", "Type", "Invisible", "Ask"}},
            {VisSectionIndices.visSectionAction, {"", "Prompt", "Help", "Action", "Checked", "Disabled", "ReadOnly", "Invisible", "BeginGroup", "TagName", "ButtonFace"}},
            {VisSectionIndices.visSectionSmartTag, {"X", "Y", "TagName", "XJustify", "YJustify", "DisplayMode", "ButtonFace", "Description", "Disabled"}},
            {VisSectionIndices.visSectionControls, {"", "Y", "XDyn", "YDyn", "XCon", "YCon", "CanGlue", "Tip"}}}
        ''' <summary>Built-in cells whose place the add-in relies on: section, row, cell.</summary>
        Private Shared ReadOnly _builtIn As New Dictionary(Of String, Short())(StringComparer.OrdinalIgnoreCase) From {
            {"PinX", {1, 1, 0}}, {"PinY", {1, 1, 1}}, {"Width", {1, 1, 2}}, {"Height", {1, 1, 3}},
            {"LocPinX", {1, 1, 4}}, {"LocPinY", {1, 1, 5}},
            {"BeginX", {1, 4, 0}}, {"BeginY", {1, 4, 1}}, {"EndX", {1, 4, 2}}, {"EndY", {1, 4, 3}},
            {"BegTrigger", {1, 17, 11}}, {"EndTrigger", {1, 17, 12}}, {"ObjType", {1, 17, 13}}}
        Private Shared ReadOnly _glue As New Regex("^\s*_XFTRIGGER\(\s*Sheet\.(\d+)!EventXFMod\s*\)\s*$", RegexOptions.IgnoreCase)

        Private ReadOnly _doc As Document
        Private ReadOnly _page As Page
        Private ReadOnly _cells As New Dictionary(Of String, Cell)(StringComparer.OrdinalIgnoreCase)
        Private ReadOnly _rows As New Dictionary(Of Short, List(Of String))
        Private _nextSlot As Short = 0
        Friend ReadOnly ConnectList As New List(Of Connect)
        Friend ReadOnly FromConnectList As New List(Of Connect)
        Friend MasterRef As Master
        Friend OneDFlag As Boolean
        Friend Deleted As Boolean

        Public Property ID As Integer
        Public Property Text As String = ""
        Public Property Data1 As String = ""
        Public Property TextStyle As String = ""

        Friend Sub New(ByVal doc As Document, ByVal page As Page)
            _doc = doc
            _page = page
        End Sub

        Public ReadOnly Property Document As Document
            Get
                Return _doc
            End Get
        End Property

        Public ReadOnly Property Application As Application
            Get
                Return _doc.Application
            End Get
        End Property

        Public ReadOnly Property ContainingPage As Page
            Get
                Return _page
            End Get
        End Property

        Public ReadOnly Property Master As Master
            Get
                Return MasterRef
            End Get
        End Property

        Public ReadOnly Property NameID As String
            Get
                Return "Sheet." & ID.ToString
            End Get
        End Property

        Public ReadOnly Property Name As String
            Get
                ' The ID is always appended here. Visio names the first instance of a master by
                ' the master's name alone.
                If MasterRef IsNot Nothing Then Return MasterRef.Name & "." & ID.ToString
                Return NameID
            End Get
        End Property

        Public ReadOnly Property OneD As Integer
            Get
                Return If(OneDFlag, -1, 0)
            End Get
        End Property

        ''' <summary>0 while the shape is on its page; visStatDeleted once deleted.</summary>
        Public ReadOnly Property Stat As Integer
            Get
                Return If(Deleted, 8, 0)
            End Get
        End Property

        Public ReadOnly Property Connects As Connects
            Get
                Return New Connects(ConnectList)
            End Get
        End Property

        Public ReadOnly Property FromConnects As Connects
            Get
                Return New Connects(FromConnectList)
            End Get
        End Property

#Region " Cells "
        Public ReadOnly Property Cells(ByVal localeSpecificCellName As String) As Cell
            Get
                Dim c As Cell = _findCell(localeSpecificCellName)
                ' This throws an ArgumentException carrying Visio's message, whereas through
                ' interop Visio's error arrives as a COMException.
                If c Is Nothing Then Throw New ArgumentException("Unexpected end of file.")
                Return c
            End Get
        End Property

        Public ReadOnly Property CellsU(ByVal localeIndependentCellName As String) As Cell
            Get
                Return Cells(localeIndependentCellName)
            End Get
        End Property

        Public ReadOnly Property CellExists(ByVal localeSpecificCellName As String, ByVal fExistsLocally As Short) As Short
            Get
                ' _findCell makes a cell for any name outside the named-row sections, so this
                ' answers -1 for any such name, even one Visio does not know. fExistsLocally is
                ' ignored, because the stub has no master inheritance.
                Return If(_findCell(localeSpecificCellName) Is Nothing, 0S, -1S)
            End Get
        End Property

        Public ReadOnly Property CellExistsU(ByVal localeIndependentCellName As String, ByVal fExistsLocally As Short) As Short
            Get
                Return CellExists(localeIndependentCellName, fExistsLocally)
            End Get
        End Property

        Public ReadOnly Property RowCount(ByVal Section As Short) As Short
            Get
                ' Only rows added by AddNamedRow are counted, so sections such as the Object
                ' section report 0 here, while Visio counts their fixed rows.
                If Not _rows.ContainsKey(Section) Then Return 0
                Return CShort(_rows(Section).Count)
            End Get
        End Property

        Friend Function CellsSRC(ByVal section As Short, ByVal row As Short, ByVal column As Short) As Cell
            For Each c As Cell In _cells.Values
                If c.Section = section AndAlso c.Row = row AndAlso c.Column = column Then Return c
            Next
            For Each kv As KeyValuePair(Of String, Short()) In _builtIn
                If kv.Value(0) = section AndAlso kv.Value(1) = row AndAlso kv.Value(2) = column Then Return _findCell(kv.Key)
            Next
            Throw New ArgumentException("No cell at " & section & ", " & row & ", " & column)
        End Function

        Public Function AddNamedRow(ByVal Section As Short, ByVal RowName As String, ByVal RowTag As Short) As Short
            Dim prefix As String = Nothing
            For Each kv As KeyValuePair(Of String, Short) In _rowSections
                If kv.Value = Section Then prefix = kv.Key
            Next
            If Not _rows.ContainsKey(Section) Then _rows(Section) = New List(Of String)
            Dim rowIndex As Short = CShort(_rows(Section).Count)
            ' RowTag is ignored, and a name already in the section is added again, replacing the
            ' earlier row's cells, whereas Visio rejects a duplicate row name with an error.
            _rows(Section).Add(RowName)
            Dim columns As String() = _rowColumns(Section)
            For col As Short = 0 To CShort(columns.Length - 1)
                Dim cellName As String = prefix & "." & RowName & If(columns(col) = "", "", "." & columns(col))
                _cells(cellName) = New Cell(Me, cellName, Section, rowIndex, col)
            Next
            ' A row's first cell is reached by the row's name as well.
            If columns(0) <> "" Then _cells(prefix & "." & RowName) = _cells(prefix & "." & RowName & "." & columns(0))
            Return rowIndex
        End Function

        Public Sub DeleteSection(ByVal Section As Short)
            Dim gone As New List(Of String)
            For Each kv As KeyValuePair(Of String, Cell) In _cells
                If kv.Value.Section = Section Then gone.Add(kv.Key)
            Next
            For Each k As String In gone
                _cells.Remove(k)
            Next
            _rows.Remove(Section)
        End Sub

        ''' <summary>The names of a section's rows, in row order.</summary>
        Friend Function RowNames(ByVal section As Short) As List(Of String)
            If _rows.ContainsKey(section) Then Return _rows(section)
            Return New List(Of String)
        End Function

        ''' <summary>
        ''' Named-row cells exist once their row is added; every other name is a built-in cell, made
        ''' on first use.
        ''' </summary>
        Private Function _findCell(ByVal name As String) As Cell
            If _cells.ContainsKey(name) Then Return _cells(name)
            Dim dot As Integer = name.IndexOf("."c)
            If dot > 0 AndAlso _rowSections.ContainsKey(name.Substring(0, dot)) Then Return Nothing
            Dim src As Short()
            If _builtIn.ContainsKey(name) Then
                src = _builtIn(name)
            Else
                src = New Short() {1, CShort(100 + _nextSlot \ 64), CShort(_nextSlot Mod 64)}
                _nextSlot += 1S
            End If
            Dim c As New Cell(Me, name, src(0), src(1), src(2))
            _cells(name) = c
            Return c
        End Function

        ''' <summary>Takes over the other shape's cells, rows, text and kind (dropping a master).</summary>
        Friend Sub CopyFrom(ByVal other As Shape)
            For Each kv As KeyValuePair(Of Short, List(Of String)) In other._rows
                _rows(kv.Key) = New List(Of String)(kv.Value)
            Next
            _nextSlot = other._nextSlot
            Dim copies As New Dictionary(Of Cell, Cell)
            For Each kv As KeyValuePair(Of String, Cell) In other._cells
                If Not copies.ContainsKey(kv.Value) Then
                    Dim c As New Cell(Me, kv.Value.Name, kv.Value.Section, kv.Value.Row, kv.Value.Column)
                    c.RawFormula = kv.Value.RawFormula
                    copies(kv.Value) = c
                End If
                _cells(kv.Key) = copies(kv.Value)
            Next
            Text = other.Text
            TextStyle = other.TextStyle
            OneDFlag = other.OneDFlag
        End Sub

        Friend Sub SetSize(ByVal w As Double, ByVal h As Double)
            CellsU("Width").ResultIU = w
            CellsU("Height").ResultIU = h
        End Sub

        ''' <summary>
        ''' A connector's trigger cell that names _XFTRIGGER(Sheet.N!EventXFMod) glues that end to
        ''' shape N; any other formula there frees it.
        ''' </summary>
        Friend Sub OnFormulaChanged(ByVal c As Cell)
            If _page Is Nothing OrElse c.Section <> 1 OrElse c.Row <> 17 OrElse (c.Column <> 11 AndAlso c.Column <> 12) Then Exit Sub
            Dim part As Short = If(c.Column = 11, VisFromParts.visBegin, VisFromParts.visEnd)
            For Each old As Connect In ConnectList.ToArray()
                If old.FromPart = part Then old.Remove()
            Next
            Dim m As Match = _glue.Match(c.RawFormula)
            If Not m.Success Then Exit Sub
            Dim target As Shape = _page.Shapes.ItemFromID(CInt(m.Groups(1).Value))
            Dim conn As New Connect(Me, part, target)
            ConnectList.Add(conn)
            ConnectList.Sort(Function(a, b) a.FromPart.CompareTo(b.FromPart))
            target.FromConnectList.Add(conn)
            Application.OnConnections(New Connects(New List(Of Connect) From {conn}), True)
        End Sub
#End Region

#Region " Geometry and relations "
        Public Sub BoundingBox(ByVal Flags As Short, ByRef lpr8Left As Double, ByRef lpr8Bottom As Double, ByRef lpr8Right As Double, ByRef lpr8Top As Double)
            Dim w As Double = CellsU("Width").ResultIU
            Dim h As Double = CellsU("Height").ResultIU
            ' The box is centred on the pin, ignoring LocPinX/LocPinY, rotation and Flags; Visio
            ' places it by the local pin and honours Flags.
            lpr8Left = CellsU("PinX").ResultIU - w / 2
            lpr8Bottom = CellsU("PinY").ResultIU - h / 2
            lpr8Right = lpr8Left + w
            lpr8Top = lpr8Bottom + h
        End Sub

        ''' <summary>The shapes on the page whose bounding boxes meet this one's.</summary>
        Public Function SpatialNeighbors(ByVal Relation As Short, ByVal Tolerance As Double, ByVal Flags As Short, Optional ByVal ResultRoot As Object = Nothing) As Selection
            ' Relation and Flags are ignored: every shape whose box overlaps or touches within
            ' Tolerance is returned, whereas Visio filters by the requested spatial relation.
            Dim sel As New Selection(_page)
            Dim l, b, r, t, l2, b2, r2, t2 As Double
            BoundingBox(0, l, b, r, t)
            For Each other As Shape In _page.ShapeList
                If other Is Me Then Continue For
                other.BoundingBox(0, l2, b2, r2, t2)
                If l2 <= r + Tolerance AndAlso r2 >= l - Tolerance AndAlso b2 <= t + Tolerance AndAlso t2 >= b - Tolerance Then
                    sel.Select(other, VisSelectArgs.visSelect)
                End If
            Next
            Return sel
        End Function

        ''' <summary>The shape glued to the begin of a connector whose end is glued here.</summary>
        Friend ReadOnly Property TreeParent As Shape
            Get
                For Each c As Connect In FromConnectList
                    If c.FromPart = VisFromParts.visEnd Then
                        For Each other As Connect In c.FromSheet.ConnectList
                            If other.FromPart = VisFromParts.visBegin Then Return other.ToSheet
                        Next
                    End If
                Next
                Return Nothing
            End Get
        End Property

        Public Function CreateSelection(ByVal SelType As VisSelectionTypes, Optional ByVal IterationMode As VisSelectMode = 0, Optional ByVal Data As Object = Nothing) As Selection
            Return _page.CreateSelection(SelType, IterationMode, Data)
        End Function

        Public Sub SendToBack()
            _page.ShapeList.Remove(Me)
            _page.ShapeList.Insert(0, Me)
        End Sub

        ''' <summary>Removes the shape and its glue; ConnectionsDeleted is raised for each glue.</summary>
        Public Sub Delete()
            If Deleted Then Exit Sub
            For Each conn As Connect In ConnectList.Concat(FromConnectList).ToArray()
                conn.Remove()
            Next
            Deleted = True
            _page.ShapeList.Remove(Me)
        End Sub
#End Region
    End Class

    Public Class Cell
        Private ReadOnly _shape As Shape
        Private ReadOnly _section, _row, _column As Short
        Friend ReadOnly Name As String
        Friend RawFormula As String = ""

        Friend Sub New(ByVal shape As Shape, ByVal name As String, ByVal section As Short, ByVal row As Short, ByVal column As Short)
            _shape = shape
            Me.Name = name
            _section = section
            _row = row
            _column = column
        End Sub

        Public Property FormulaU As String
            Get
                Return RawFormula
            End Get
            Set(ByVal value As String)
                ' All four formula setters store the formula the same way, so GUARD never blocks
                ' Formula or FormulaU here; Visio needs FormulaForce or FormulaForceU to replace a
                ' guarded formula.
                RawFormula = If(value, "")
                _shape.OnFormulaChanged(Me)
            End Set
        End Property

        Public Property FormulaForceU As String
            Get
                Return FormulaU
            End Get
            Set(ByVal value As String)
                FormulaU = value
            End Set
        End Property

        Public Property Formula As String
            Get
                Return FormulaU
            End Get
            Set(ByVal value As String)
                FormulaU = value
            End Set
        End Property

        Public Property FormulaForce As String
            Get
                Return FormulaU
            End Get
            Set(ByVal value As String)
                FormulaU = value
            End Set
        End Property

        Public Property ResultIU As Double
            Get
                Return FormulaEngine.ToNumber(FormulaEngine.Evaluate(_shape, RawFormula, False))
            End Get
            Set(ByVal value As Double)
                FormulaU = value.ToString("R", Globalization.CultureInfo.InvariantCulture)
            End Set
        End Property

        Public ReadOnly Property ResultStr(ByVal UnitsNameOrCode As Object) As String
            Get
                ' The units argument is ignored: numbers come out as plain inches with up to four
                ' decimals, where Visio formats the result in the units asked for.
                Return FormulaEngine.ToText(FormulaEngine.Evaluate(_shape, RawFormula, False))
            End Get
        End Property

        ''' <summary>Evaluates the formula with its actions, as a click or double-click runs it.</summary>
        Public Sub Trigger()
            FormulaEngine.Evaluate(_shape, RawFormula, True)
        End Sub

        Public ReadOnly Property Section As Short
            Get
                Return _section
            End Get
        End Property

        Public ReadOnly Property Row As Short
            Get
                Return _row
            End Get
        End Property

        Public ReadOnly Property Column As Short
            Get
                Return _column
            End Get
        End Property

        Public ReadOnly Property ContainingRow As Row
            Get
                Return New Row(_shape, _section, _row)
            End Get
        End Property
    End Class

    Public Class Row
        Private ReadOnly _shape As Shape
        Private ReadOnly _section, _row As Short

        Friend Sub New(ByVal shape As Shape, ByVal section As Short, ByVal row As Short)
            _shape = shape
            _section = section
            _row = row
        End Sub

        Public ReadOnly Property Cell(ByVal index As Short) As Cell
            Get
                Return _shape.CellsSRC(_section, _row, index)
            End Get
        End Property
    End Class

    Public Class Shapes
        Inherits VisioCollection(Of Shape)

        Friend Sub New(ByVal list As List(Of Shape))
            MyBase.New(list)
        End Sub

        Public Function ItemFromID(ByVal nID As Integer) As Shape
            For Each shp As Shape In List
                If shp.ID = nID Then Return shp
            Next
            Throw New ArgumentException("Invalid sheet identifier.")
        End Function
    End Class

    Public Class Selection
        Implements IEnumerable

        Private ReadOnly _page As Page
        Private ReadOnly _list As New List(Of Shape)

        Friend Sub New(ByVal page As Page)
            _page = page
        End Sub

        Public ReadOnly Property ContainingPage As Page
            Get
                Return _page
            End Get
        End Property

        Public ReadOnly Property Application As Application
            Get
                Return _page.Application
            End Get
        End Property

        Public ReadOnly Property Count As Integer
            Get
                Return _list.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal index As Integer) As Shape
            Get
                Return _list(index - 1)
            End Get
        End Property

        Public Sub [Select](ByVal SheetObject As Shape, ByVal SelectAction As Short)
            ' Only visDeselect removes a shape. Any other action, visDeselectAll included, adds
            ' the shape without clearing the rest, whereas Visio's visDeselectAll empties the
            ' selection first.
            If SelectAction = VisSelectArgs.visDeselect Then
                _list.Remove(SheetObject)
            ElseIf Not _list.Contains(SheetObject) Then
                _list.Add(SheetObject)
            End If
        End Sub

        Public Sub DeselectAll()
            _list.Clear()
        End Sub

        ''' <summary>Asks the document's QueryCancelSelectionDelete handlers first; any True cancels.</summary>
        Public Sub Delete()
            Application.Run(Sub()
                                If _page.Document.QueryCancelDelete(Me) Then Exit Sub
                                For Each shp As Shape In _list.ToArray()
                                    shp.Delete()
                                Next
                            End Sub)
        End Sub

        Public Sub Layout()
            _page.LayoutShapes(_list)
        End Sub

        Public Sub BoundingBox(ByVal Flags As Short, ByRef lpr8Left As Double, ByRef lpr8Bottom As Double, ByRef lpr8Right As Double, ByRef lpr8Top As Double)
            Dim first As Boolean = True
            Dim l, b, r, t As Double
            lpr8Left = 0 : lpr8Bottom = 0 : lpr8Right = 0 : lpr8Top = 0
            For Each shp As Shape In _list
                shp.BoundingBox(Flags, l, b, r, t)
                If first OrElse l < lpr8Left Then lpr8Left = l
                If first OrElse b < lpr8Bottom Then lpr8Bottom = b
                If first OrElse r > lpr8Right Then lpr8Right = r
                If first OrElse t > lpr8Top Then lpr8Top = t
                first = False
            Next
        End Sub

        Public Sub SendToBack()
            For i As Integer = _list.Count - 1 To 0 Step -1
                _list(i).SendToBack()
            Next
        End Sub

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return New List(Of Shape)(_list).GetEnumerator()
        End Function
    End Class

    ''' <summary>One glue: an end of a connector (FromSheet) on a shape (ToSheet).</summary>
    Public Class Connect
        Private ReadOnly _from, _to As Shape
        Private ReadOnly _fromPart As Short

        Friend Sub New(ByVal fromSheet As Shape, ByVal fromPart As Short, ByVal toSheet As Shape)
            _from = fromSheet
            _fromPart = fromPart
            _to = toSheet
        End Sub

        Public ReadOnly Property FromSheet As Shape
            Get
                Return _from
            End Get
        End Property

        Public ReadOnly Property FromPart As Short
            Get
                Return _fromPart
            End Get
        End Property

        Public ReadOnly Property ToSheet As Shape
            Get
                Return _to
            End Get
        End Property

        Public ReadOnly Property ToPart As Short
            Get
                ' Every glue here reports the whole shape; for glue to a connection point, Visio
                ' reports visConnectionPoint plus the point's row.
                Return VisToParts.visWholeShape
            End Get
        End Property

        Public ReadOnly Property Document As Document
            Get
                Return _from.Document
            End Get
        End Property

        Friend Sub Remove()
            _from.ConnectList.Remove(Me)
            _to.FromConnectList.Remove(Me)
            _from.Application.OnConnections(New Connects(New List(Of Connect) From {Me}), False)
        End Sub
    End Class

    Public Class Connects
        Inherits VisioCollection(Of Connect)

        Friend Sub New(ByVal list As List(Of Connect))
            MyBase.New(New List(Of Connect)(list))
        End Sub
    End Class
End Namespace
