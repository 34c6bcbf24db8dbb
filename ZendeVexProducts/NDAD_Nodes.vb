''' <summary>
''' The children of an NdadNode, in the order they were read.
''' </summary>
Public Class NDAD_Nodes
    Inherits CollectionBase

    Default Public ReadOnly Property Item(ByVal index As Integer) As NdadNode
        Get
            Return CType(InnerList(index), NdadNode)
        End Get
    End Property

    Public Sub Add(ByVal node As NdadNode)
        InnerList.Add(node)
    End Sub

    Public Sub Remove(ByVal node As NdadNode)
        InnerList.Remove(node)
    End Sub
End Class
