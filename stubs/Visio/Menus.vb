' Stand-in for Visio 2003: the menu objects (UIObject) that an add-in edits and hands back.
Namespace Microsoft.Office.Interop.Visio

    Public Class UIObject
        Private ReadOnly _app As Application
        Private ReadOnly _sets As MenuSets

        Private Sub New(ByVal app As Application, ByVal sets As MenuSets)
            _app = app
            _sets = sets
        End Sub

        ''' <summary>A fresh copy of Visio 2003's drawing menus.</summary>
        Friend Shared Function BuiltIn(ByVal app As Application) As UIObject
            ' Only the top-level captions are made, so each menu starts with no items, unlike
            ' Visio's built-in menus. Only the drawing set exists, so ItemAtID throws for any
            ' other set ID.
            Dim drawing As New MenuSet(VisUIObjSets.visUIObjSetDrawing)
            For Each caption As String In New String() {"&File", "&Edit", "&View", "&Insert", "F&ormat", "&Tools", "&Shape", "&Window", "&Help"}
                drawing.Menus.AddAt(drawing.Menus.Count).Caption = caption
            Next
            Return New UIObject(app, New MenuSets(New List(Of MenuSet) From {drawing}))
        End Function

        Public ReadOnly Property MenuSets As MenuSets
            Get
                Return _sets
            End Get
        End Property

        Public Function Clone() As UIObject
            Dim copy As New List(Of MenuSet)
            For Each ms As MenuSet In _sets.List
                copy.Add(ms.Clone())
            Next
            Return New UIObject(_app, New MenuSets(copy))
        End Function

        ''' <summary>Shows the edits in the menus on screen.</summary>
        Public Sub UpdateUI()
            _app.OnChanged()
        End Sub
    End Class

    Public Class MenuSets
        Friend ReadOnly List As List(Of MenuSet)

        Friend Sub New(ByVal list As List(Of MenuSet))
            Me.List = list
        End Sub

        Public Function ItemAtID(ByVal lID As Integer) As MenuSet
            For Each ms As MenuSet In List
                If ms.SetID = lID Then Return ms
            Next
            Throw New ArgumentException("No menu set " & lID)
        End Function
    End Class

    Public Class MenuSet
        Friend ReadOnly SetID As Integer
        Private ReadOnly _menus As New Menus

        Friend Sub New(ByVal id As Integer)
            SetID = id
        End Sub

        Public ReadOnly Property Menus As Menus
            Get
                Return _menus
            End Get
        End Property

        ''' <summary>
        ''' The copy carries only the caption and the five item properties kept here; Visio's menu
        ''' items also have submenus and further properties, and this stub has none of them.
        ''' </summary>
        Friend Function Clone() As MenuSet
            Dim copy As New MenuSet(SetID)
            For Each m As Menu In _menus.List
                Dim mc As Menu = copy.Menus.AddAt(copy.Menus.Count)
                mc.Caption = m.Caption
                For Each item As MenuItem In m.MenuItems.List
                    Dim ic As MenuItem = mc.MenuItems.Add()
                    ic.Caption = item.Caption
                    ic.AddOnName = item.AddOnName
                    ic.AddOnArgs = item.AddOnArgs
                    ic.State = item.State
                    ic.BeginGroup = item.BeginGroup
                Next
            Next
            Return copy
        End Function
    End Class

    ''' <summary>The menus of a menu set, indexed from 0.</summary>
    Public Class Menus
        Friend ReadOnly List As New List(Of Menu)

        Public ReadOnly Property Count As Integer
            Get
                Return List.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal lIndex As Integer) As Menu
            Get
                Return List(lIndex)
            End Get
        End Property

        Public Function AddAt(ByVal lIndex As Integer) As Menu
            Dim m As New Menu(Me)
            List.Insert(lIndex, m)
            Return m
        End Function
    End Class

    Public Class Menu
        Private ReadOnly _owner As Menus
        Private ReadOnly _items As New MenuItems

        Public Property Caption As String = ""

        Friend Sub New(ByVal owner As Menus)
            _owner = owner
        End Sub

        Public ReadOnly Property Index As Integer
            Get
                Return _owner.List.IndexOf(Me)
            End Get
        End Property

        Public ReadOnly Property MenuItems As MenuItems
            Get
                Return _items
            End Get
        End Property
    End Class

    ''' <summary>The items of a menu, indexed from 0.</summary>
    Public Class MenuItems
        Friend ReadOnly List As New List(Of MenuItem)

        Public ReadOnly Property Count As Integer
            Get
                Return List.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal lIndex As Integer) As MenuItem
            Get
                Return List(lIndex)
            End Get
        End Property

        Public Function Add() As MenuItem
            Dim item As New MenuItem
            List.Add(item)
            Return item
        End Function
    End Class

    Public Class MenuItem
        Public Property Caption As String = ""
        Public Property AddOnName As String = ""
        Public Property AddOnArgs As String = ""
        ''' <summary>-1 shows the item pressed (checked), 0 released.</summary>
        Public Property State As Integer
        Public Property BeginGroup As Boolean
    End Class
End Namespace
