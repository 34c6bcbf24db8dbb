' Stand-in for Visio 2003: documents with their pages, masters and styles.
Namespace Microsoft.Office.Interop.Visio

    Public Class Document
        Public Event BeforeDocumentClose(ByVal doc As Document)
        Public Event PageAdded(ByVal Page As Page)
        Public Event ShapeAdded(ByVal Shape As Shape)
        ''' <summary>
        ''' Visio's handlers return True to cancel the delete. Visual Basic cannot declare an event
        ''' whose delegate returns a value, so this one is a Sub, and QueryCancelDelete reads the
        ''' handlers' answers.
        ''' </summary>
        Public Event QueryCancelSelectionDelete(ByVal Selection As Selection)

        Private ReadOnly _app As Application
        Private ReadOnly _sheet As Shape
        Private ReadOnly _pages As Pages
        Private ReadOnly _masters As Masters
        Private ReadOnly _styles As Styles
        Private _customMenus As UIObject
        Friend ReadOnly Windows As New List(Of Window)

        Public Property Name As String

        Friend Sub New(ByVal app As Application, ByVal name As String)
            _app = app
            Me.Name = name
            _sheet = New Shape(Me, Nothing)
            _pages = New Pages(Me)
            _masters = New Masters(Me)
            _styles = New Styles(Me)
        End Sub

        Public ReadOnly Property Application As Application
            Get
                Return _app
            End Get
        End Property

        Public ReadOnly Property DocumentSheet As Shape
            Get
                Return _sheet
            End Get
        End Property

        Public ReadOnly Property Pages As Pages
            Get
                Return _pages
            End Get
        End Property

        Public ReadOnly Property Masters As Masters
            Get
                Return _masters
            End Get
        End Property

        Public ReadOnly Property Styles As Styles
            Get
                Return _styles
            End Get
        End Property

        Public ReadOnly Property CustomMenus As UIObject
            Get
                Return _customMenus
            End Get
        End Property

        Public Sub SetCustomMenus(ByVal MenusObject As UIObject)
            _customMenus = MenusObject
            _app.OnChanged()
        End Sub

        ''' <summary>Copies a master into this document's masters, unless one of its name is there.</summary>
        Public Function Drop(ByVal ObjectToDrop As Object, ByVal xPos As Double, ByVal yPos As Double) As Master
            Dim src As Master = CType(ObjectToDrop, Master)
            For Each m As Master In _masters
                If String.Compare(m.NameU, src.NameU, True) = 0 Then Return m
            Next
            Dim copy As Master = _masters.Add()
            copy.Name = src.Name
            copy.NameU = src.NameU
            copy.Shape.CopyFrom(src.Shape)
            Return copy
        End Function

        Public Sub Close()
            _app.Fire(Sub()
                          RaiseEvent BeforeDocumentClose(Me)
                          _app.Documents.OnClosing(Me)
                      End Sub)
            For Each win As Window In New List(Of Window)(Windows)
                For Each child As Window In win.Windows
                    If child.Visible Then child.Close()
                Next
                win.Close()
            Next
            _app.Documents.List.Remove(Me)
            If _app.ActiveWindow IsNot Nothing AndAlso _app.ActiveWindow.Document Is Me Then
                Dim nextWin As Window = Nothing
                For Each d As Document In _app.Documents
                    If d.Windows.Count > 0 Then nextWin = d.Windows(0)
                Next
                _app.Activate(nextWin)
            End If
        End Sub

        Friend Sub OnShapeAdded(ByVal shp As Shape)
            _app.Fire(Sub() RaiseEvent ShapeAdded(shp))
        End Sub

        Friend Sub OnPageAdded(ByVal pg As Page)
            _app.Fire(Sub() RaiseEvent PageAdded(pg))
        End Sub

        ''' <summary>True when a handler cancels the delete.</summary>
        Friend Function QueryCancelDelete(ByVal sel As Selection) As Boolean
            Dim cancel As Boolean = False
            Dim handlers As [Delegate] = QueryCancelSelectionDeleteEvent
            If handlers Is Nothing Then Return False
            _app.Fire(Sub()
                          For Each h As [Delegate] In handlers.GetInvocationList()
                              If _answer(h, sel) Then cancel = True
                          Next
                      End Sub)
            Return cancel
        End Function

        ''' <summary>
        ''' The compiler wraps a Function that handles the event in a Sub that calls it; the
        ''' Function is found in that Sub's code and called for its answer.
        ''' </summary>
        Private Shared Function _answer(ByVal h As [Delegate], ByVal sel As Selection) As Boolean
            Dim il As Byte() = h.Method.GetMethodBody().GetILAsByteArray()
            For i As Integer = 0 To il.Length - 5
                If il(i) <> &H28 AndAlso il(i) <> &H6F Then Continue For
                Try
                    Dim m As System.Reflection.MethodInfo = TryCast(h.Method.Module.ResolveMethod(BitConverter.ToInt32(il, i + 1)), System.Reflection.MethodInfo)
                    If m IsNot Nothing AndAlso m.ReturnType Is GetType(Boolean) AndAlso m.GetParameters().Length = 1 AndAlso
                       m.DeclaringType.IsInstanceOfType(h.Target) Then Return CBool(m.Invoke(h.Target, New Object() {sel}))
                Catch ex As ArgumentException
                End Try
            Next
            h.DynamicInvoke(sel)
            Return False
        End Function
    End Class

    Public Class Pages
        Inherits VisioCollection(Of Page)

        Private ReadOnly _doc As Document

        Friend Sub New(ByVal doc As Document)
            MyBase.New(New List(Of Page))
            _doc = doc
        End Sub

        Public Function Add() As Page
            Dim pg As New Page(_doc, "Page-" & (List.Count + 1).ToString)
            List.Add(pg)
            _doc.OnPageAdded(pg)
            Return pg
        End Function
    End Class

    Public Class Page
        Private ReadOnly _doc As Document
        Private ReadOnly _sheet As Shape
        Friend ReadOnly ShapeList As New List(Of Shape)
        Private _nextId As Integer = 1

        Public Property Name As String

        Friend Sub New(ByVal doc As Document, ByVal name As String)
            _doc = doc
            Me.Name = name
            _sheet = New Shape(doc, Nothing)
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

        Public ReadOnly Property PageSheet As Shape
            Get
                Return _sheet
            End Get
        End Property

        Public ReadOnly Property Shapes As Shapes
            Get
                Return New Shapes(ShapeList)
            End Get
        End Property

        ''' <summary>Adds an instance of the master at the point and raises ShapeAdded.</summary>
        Public Function Drop(ByVal ObjectToDrop As Object, ByVal xPos As Double, ByVal yPos As Double) As Shape
            Dim shp As Shape = _newShape(_doc.Drop(ObjectToDrop, 0, 0), xPos, yPos)
            _doc.OnShapeAdded(shp)
            Return shp
        End Function

        ''' <summary>
        ''' Drops a master (a Master, its index or its name) at each pair of xyArray, gives their
        ''' IDs back in IDArray and returns how many it dropped.
        ''' </summary>
        Public Function DropMany(ByVal ObjectsToInstance As Array, ByVal xyArray As Array, ByRef IDArray As Array) As Short
            Dim ids(ObjectsToInstance.Length - 1) As Short
            Dim dropped As New List(Of Shape)
            For i As Integer = 0 To ObjectsToInstance.Length - 1
                Dim obj As Object = ObjectsToInstance.GetValue(i)
                Dim mst As Master
                If TypeOf obj Is Master Then
                    mst = _doc.Drop(obj, 0, 0)
                ElseIf TypeOf obj Is String Then
                    mst = _doc.Masters.ItemU(CStr(obj))
                Else
                    mst = _doc.Masters(CInt(obj))
                End If
                Dim shp As Shape = _newShape(mst, CDbl(xyArray.GetValue(2 * i)), CDbl(xyArray.GetValue(2 * i + 1)))
                ids(i) = CShort(shp.ID)
                dropped.Add(shp)
            Next
            IDArray = ids
            For Each shp As Shape In dropped
                _doc.OnShapeAdded(shp)
            Next
            Return CShort(dropped.Count)
        End Function

        ''' <summary>
        ''' Sets many formulas at once. The stream holds four shorts a cell: sheet ID, section, row
        ''' and cell; formulaArray holds one formula a cell (an empty entry is skipped).
        ''' </summary>
        Public Function SetFormulas(ByVal SID_SRCStream As Array, ByVal formulaArray As Array, ByVal Flags As Short) As Short
            Dim count As Short = 0
            ' Flags is ignored and each formula goes in through FormulaForceU, so every entry is
            ' taken in universal syntax and set past guards whatever is asked, unlike Visio, which
            ' acts on the visSet flags.
            For i As Integer = 0 To formulaArray.Length - 1
                Dim f As Object = formulaArray.GetValue(i)
                If f Is Nothing Then Continue For
                Dim shp As Shape = Shapes.ItemFromID(CInt(SID_SRCStream.GetValue(4 * i)))
                shp.CellsSRC(CShort(SID_SRCStream.GetValue(4 * i + 1)), CShort(SID_SRCStream.GetValue(4 * i + 2)),
                             CShort(SID_SRCStream.GetValue(4 * i + 3))).FormulaForceU = CStr(f)
                count += 1S
            Next
            Return count
        End Function

        Public Function CreateSelection(ByVal SelType As VisSelectionTypes, Optional ByVal IterationMode As VisSelectMode = 0, Optional ByVal Data As Object = Nothing) As Selection
            Dim sel As New Selection(Me)
            ' Any type but visSelTypeAll gives an empty selection, and IterationMode and Data are
            ' ignored, whereas Visio selects shapes by the layer, type or master named in Data.
            If SelType = VisSelectionTypes.visSelTypeAll Then
                For Each shp As Shape In ShapeList
                    sel.Select(shp, VisSelectArgs.visSelect)
                Next
            End If
            Return sel
        End Function

        ''' <summary>Lays out every tree on the page.</summary>
        Public Sub Layout()
            LayoutShapes(ShapeList)
        End Sub

        Public Function DrawOval(ByVal x1 As Double, ByVal y1 As Double, ByVal x2 As Double, ByVal y2 As Double) As Shape
            Dim shp As Shape = _newShape(Nothing, (x1 + x2) / 2, (y1 + y2) / 2)
            shp.SetSize(Math.Abs(x2 - x1), Math.Abs(y2 - y1))
            _doc.OnShapeAdded(shp)
            Return shp
        End Function

        Private Function _newShape(ByVal mst As Master, ByVal x As Double, ByVal y As Double) As Shape
            Dim shp As New Shape(_doc, Me)
            If mst IsNot Nothing Then
                shp.CopyFrom(mst.Shape)
                shp.MasterRef = mst
            End If
            shp.ID = _nextId
            _nextId += 1
            shp.CellsU("PinX").ResultIU = x
            shp.CellsU("PinY").ResultIU = y
            ShapeList.Add(shp)
            Return shp
        End Function

        ''' <summary>
        ''' A plain placement, not Visio's algorithm: the children of each parent among the shapes
        ''' are put in a row below it, one level after the other.
        ''' </summary>
        Friend Sub LayoutShapes(ByVal shapes As IEnumerable)
            Dim kids As New Dictionary(Of Shape, List(Of Shape))
            Dim inSet As New List(Of Shape)
            For Each shp As Shape In shapes
                If shp.Deleted OrElse shp.OneD <> 0 Then Continue For
                inSet.Add(shp)
                Dim parent As Shape = shp.TreeParent
                If parent Is Nothing Then Continue For
                If Not kids.ContainsKey(parent) Then kids(parent) = New List(Of Shape)
                kids(parent).Add(shp)
            Next
            For Each parent As Shape In kids.Keys
                If inSet.Contains(parent) AndAlso parent.TreeParent IsNot Nothing AndAlso kids.ContainsKey(parent.TreeParent) Then Continue For
                _placeChildren(parent, kids)
            Next
            Application.OnChanged()
        End Sub

        Private Sub _placeChildren(ByVal parent As Shape, ByVal kids As Dictionary(Of Shape, List(Of Shape)))
            If Not kids.ContainsKey(parent) Then Exit Sub
            Dim row As List(Of Shape) = kids(parent)
            Dim px As Double = parent.CellsU("PinX").ResultIU
            Dim py As Double = parent.CellsU("PinY").ResultIU
            For i As Integer = 0 To row.Count - 1
                row(i).CellsU("PinX").ResultIU = px + (i - (row.Count - 1) / 2) * 1.5
                row(i).CellsU("PinY").ResultIU = py - 1.25
                _placeChildren(row(i), kids)
            Next
        End Sub
    End Class

    Public Class Masters
        Inherits VisioCollection(Of Master)

        Private ReadOnly _doc As Document

        Friend Sub New(ByVal doc As Document)
            MyBase.New(New List(Of Master))
            _doc = doc
        End Sub

        Public Function ItemU(ByVal NameUIDOrIndex As String) As Master
            ' Only NameU is matched, so an index or unique ID passed as the string finds nothing
            ' and throws, unlike Visio's ItemU, which also takes those.
            For Each m As Master In List
                If String.Compare(m.NameU, NameUIDOrIndex, True) = 0 Then Return m
            Next
            Throw New ArgumentException("Object name not found.")
        End Function

        Public Function Add() As Master
            Dim m As New Master(_doc, "Master." & (List.Count + 1).ToString)
            List.Add(m)
            m.Index = List.Count
            Return m
        End Function
    End Class

    Public Class Master
        Private ReadOnly _doc As Document
        Private ReadOnly _shapes As New List(Of Shape)

        Public Property NameU As String
        Public Property Name As String
        Public Property Index As Integer

        Friend Sub New(ByVal doc As Document, ByVal name As String)
            _doc = doc
            Me.Name = name
            NameU = name
            _shapes.Add(New Shape(doc, Nothing))
        End Sub

        ''' <summary>The master's one shape.</summary>
        Friend ReadOnly Property Shape As Shape
            Get
                Return _shapes(0)
            End Get
        End Property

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

        Public ReadOnly Property Shapes As Shapes
            Get
                Return New Shapes(_shapes)
            End Get
        End Property

        ''' <summary>The copy to edit: here the master itself, so its edits are kept on Close.</summary>
        Public Function Open() As Master
            Return Me
        End Function

        ''' <summary>
        ''' Close does nothing: because Open hands back the master itself, edits land on it as they
        ''' are made. In Visio they reach the master and its instances only when the opened copy is
        ''' closed.
        ''' </summary>
        Public Sub Close()
        End Sub

        ''' <summary>Draws the outline of the master's shape through the x, y pairs.</summary>
        Public Function DrawPolyline(ByVal xyArray As Array, ByVal Flags As Short) As Shape
            Dim xs As New List(Of Double), ys As New List(Of Double)
            For i As Integer = 0 To xyArray.Length - 2 Step 2
                xs.Add(CDbl(xyArray.GetValue(i)))
                ys.Add(CDbl(xyArray.GetValue(i + 1)))
            Next
            ' No new shape is made and Flags is ignored: the master's one shape is resized and
            ' given the points again on each call, whereas Visio's DrawPolyline adds a new shape
            ' to the master every time.
            Dim shp As Shape = _shapes(0)
            shp.SetSize(Linq.Enumerable.Max(xs) - Linq.Enumerable.Min(xs), Linq.Enumerable.Max(ys) - Linq.Enumerable.Min(ys))
            shp.CellsU("Geometry1.Points").FormulaU = """" & String.Join(" ", xyArray.Cast(Of Double).Select(Function(v) v.ToString(Globalization.CultureInfo.InvariantCulture))) & """"
            Return shp
        End Function
    End Class

    Public Class Styles
        Implements IEnumerable

        Private ReadOnly _doc As Document
        Private ReadOnly _list As New List(Of Style)

        Friend Sub New(ByVal doc As Document)
            _doc = doc
            _list.Add(New Style(doc, "No Style"))
        End Sub

        Public Function ItemU(ByVal NameUIDOrIndex As String) As Style
            ' As with masters, only the name is matched here; Visio's ItemU also accepts an index
            ' or a unique ID.
            For Each s As Style In _list
                If String.Compare(s.NameU, NameUIDOrIndex, True) = 0 Then Return s
            Next
            Throw New ArgumentException("Object name not found.")
        End Function

        ''' <summary>A new style based on another one: it starts with that style's cells.</summary>
        Public Function Add(ByVal StyleName As String, ByVal BasedOn As String, ByVal fIncludesText As Short, ByVal fIncludesLine As Short, ByVal fIncludesFill As Short) As Style
            ' The three fIncludes flags are ignored, so every new style carries text, line and
            ' fill cells alike, while in Visio they decide which of those the style includes.
            Dim s As New Style(_doc, StyleName)
            If Not String.IsNullOrEmpty(BasedOn) Then s.Sheet.CopyFrom(ItemU(BasedOn).Sheet)
            _list.Add(s)
            Return s
        End Function

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return _list.GetEnumerator()
        End Function
    End Class

    Public Class Style
        Friend ReadOnly Sheet As Shape

        Public Property Name As String

        Friend Sub New(ByVal doc As Document, ByVal name As String)
            Me.Name = name
            Sheet = New Shape(doc, Nothing)
        End Sub

        Public ReadOnly Property NameU As String
            Get
                Return Name
            End Get
        End Property

        Public ReadOnly Property CellsU(ByVal localeIndependentCellName As String) As Cell
            Get
                Return Sheet.CellsU(localeIndependentCellName)
            End Get
        End Property
    End Class
End Namespace
