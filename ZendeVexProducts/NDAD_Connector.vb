' Decides, for a connector shape, which of the two shapes it joins is the parent of the other, by
' asking each end shape for its parent through NDAD_Shape.GetParentShape. GetConnectedParent wraps
' the work and logs any exception.
Imports Microsoft.Office.Interop

Public Class NDAD_Connector
    Dim m_connector As Visio.Shape

    Public Sub New(ByVal visShpConnector As Visio.Shape)
        m_connector = visShpConnector
    End Sub

    Public Function GetConnectedParent() As Visio.Shape
        Try
            Return m_getConnectedParent()
        Catch ex As Exception
            ' After logging, the function runs off its end and returns Nothing.
            LogFile.AddError(ex.Message, System.Reflection.MethodInfo.GetCurrentMethod.Name, Nothing)
        End Try
    End Function

    Private Function m_getConnectedParent() As Visio.Shape
        If m_connector.OneD = 0 Then Return Nothing  'not dynamic connector
        If m_connector.Connects.Count <> 2 Then Return Nothing 'A parent child should have exactly 2

        Dim visFromSheet As Visio.Shape = m_connector.Connects.Item(1).ToSheet
        Dim visToSheet As Visio.Shape = m_connector.Connects.Item(2).ToSheet

        Dim ndVisFromSheet As New NDAD_Shape(visFromSheet)
        Dim ndVisToSheet As New NDAD_Shape(visToSheet)

        ' The from-end is checked first, so if each end names the other as its parent, the to-end
        ' is returned.
        If ndVisFromSheet.GetParentShape Is visToSheet Then Return visToSheet

        If ndVisToSheet.GetParentShape Is visFromSheet Then Return visFromSheet

        Return Nothing
    End Function
End Class
