' Stand-in for Visio 2003: what Visio's collections share.
Namespace Microsoft.Office.Interop.Visio

    ''' <summary>A collection of Visio's: Count, Item from 1, and For Each over a copy.</summary>
    Public MustInherit Class VisioCollection(Of T)
        Implements IEnumerable

        Friend ReadOnly List As List(Of T)

        Friend Sub New(ByVal list As List(Of T))
            Me.List = list
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return List.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal index As Integer) As T
            Get
                Return List(index - 1)
            End Get
        End Property

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return New List(Of T)(List).GetEnumerator()
        End Function
    End Class
End Namespace
