' Draws a translucent red circle behind a Visio shape to flag it, and skips drawing when a flagged
' circle is already nearby. CreateErrorHighlightShape first checks the shape's spatial neighbors
' for one whose Data1 holds the marker string. If none is found, it builds the circle and ties its
' pin to the target's pin by formula, so the circle follows the target when it moves. Exceptions
' are logged and not rethrown.
Imports System.Reflection
Imports Microsoft.Office.Interop
Imports Microsoft.Office.Interop.Visio

Public Class HighlightShape

    Private Const ErrorIdentifier As String = "ZendeVex.Products.Shapes.ErrorHighlight"
    Private m_visShp As Visio.Shape

    Public Sub New(ByRef visShape As Visio.Shape)
        m_visShp = visShape
    End Sub

    Public Sub CreateErrorHighlightShape()
        Try
            'When Error shape already exists we don't need a new one
            If m_hasErrorAlready() Then Return

            m_createErrorShape()

        Catch ex As Exception
            Dim currentMethod As String = System.Reflection.MethodBase.GetCurrentMethod.Name
            LogFile.AddError(ex.Message, currentMethod, Nothing)
        End Try
    End Sub
    Private Function m_hasErrorAlready() As Boolean
        Dim selection As Visio.Selection
        Dim visShape As Visio.Shape

        ' Only the shapes that SpatialNeighbors returns are checked, so a marker circle elsewhere
        ' on the page does not prevent a new one.
        selection = m_visShp.SpatialNeighbors(5, 0, 0)

        For Each visShape In selection
            If visShape.Data1 = ErrorIdentifier Then
                Return True
            End If
        Next

        Return False
    End Function

    Private Sub m_createErrorShape()
        Dim width As Double = m_visShp.Cells("Width").ResultIU
        Dim height As Double = m_visShp.Cells("Height").ResultIU
        ' The diameter is the bounding-box diagonal plus 0.1, so the circle reaches past the
        ' corners. For example, width 1 and height 1 give about 1.414 + 0.1 = 1.514.
        Dim cornerDist As Double = Math.Sqrt(Math.Pow(width, 2) + Math.Pow(height, 2))

        'Expension of the shape needed to cover up the icon box
        Dim circleExtra As Double = 0.1
        Dim visShape As Visio.Shape
        Dim diameter As Double = cornerDist + circleExtra

        visShape = m_visShp.ContainingPage.DrawOval(0, 0, diameter, diameter)

        With visShape
            .CellsU("Geometry1.NoFill").ResultIU = 0
            .CellsU("LineColor").ResultIU = 2 ' Red
            .CellsU("FillForegnd").ResultIU = 2 ' Red
            .CellsU("FillForegndTrans").ResultIU = 0.75
            ' Pin formulas reference the target by NameID so the circle tracks it; FormulaForce
            ' writes them even if the cells are guarded.
            .CellsU("PinX").FormulaForceU = m_visShp.NameID & "!PinX"
            .CellsU("PinY").FormulaForceU = m_visShp.NameID & "!PinY"
            ' LocPin formulas are copied from the target so both shapes share the same relative
            ' anchor.
            .CellsU("LocPinX").FormulaForce = m_visShp.Cells("LocPinX").Formula
            .CellsU("LocPinY").FormulaForce = m_visShp.Cells("LocPinY").Formula
            .CellsU("Char.Size").Formula = "6pt"
            .CellsU("Char.Color").ResultIU = 2 ' Red
            .CellsU("TxtWidth").Formula = "TextWidth(TheText)"
            .CellsU("TxtHeight").FormulaForceU = "TextHeight(TheText,TxtWidth)"
        End With

        ' Data1 carries the marker that m_hasErrorAlready searches for, and SendToBack keeps the
        ' circle beneath the target.
        visShape.Data1 = ErrorIdentifier
        visShape.SendToBack()
    End Sub

End Class
