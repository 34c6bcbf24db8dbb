Imports Microsoft.Office.Interop.Visio

''' <summary>
''' Drops the callout master, links its cells to a target shape by formulas and moves it beside the
''' page's existing content.
''' </summary>
Public Class CalloutShape
    ' This class places a preconstructed callout shape onto the document and
    ' sets the callout's formulas used to point to the target shape for data display.

    Private Const ResAdCalloutMasterNameU = "NDAD_Callout"


    ''' <summary>
    ''' Returns Nothing when the document has no master with the callout's universal name. The
    ''' content bounds are taken before the drop. Formulas are set before alignment so the moves are
    ''' stored relative to the target.
    ''' </summary>
    Public Function AddToPage(ByVal visTargetShape As Shape) As Shape

        Dim visPage As Page = visTargetShape.ContainingPage
        Dim visCalloutMaster As Master = m_getCalloutMaster(visPage.Document)
        Dim visCalloutShape As Shape
        Dim pageLeftIU, pageRightIU As Double

        If visCalloutMaster Is Nothing Then

        Else
            ' Get dimensions and position of current contents.
            Call m_getPageMetrics(pageLeftIU, pageRightIU, visPage)

            ' Place the callout shape on the page.
            visCalloutShape = visPage.Drop(visCalloutMaster, 0, 0)

            ' Set the callout's formulas to point to the target shape.
            Call m_setFormulas(visTargetShape, visCalloutShape)

            ' Move the callout to free space and enable it to point at the target shape on the page.
            Call m_alignShapes(visTargetShape, visCalloutShape, pageLeftIU, pageRightIU)

            Return visCalloutShape

        End If

        Return Nothing

    End Function

    Private Sub m_alignShapes(ByRef visShpTarget As Shape, ByRef visShpCallout As Shape, ByVal pageLeft As Double, ByVal pageRight As Double)
        ' Place the callout shape outside the page contents with the pointer
        ' coincident with the target shape.

        Dim calloutBottom, calloutLeft, calloutRight, calloutTop As Double
        Dim coord As Short = 4
        Dim targetBottom, targetLeft, targetRight, targetTop As Double

        Call visShpTarget.BoundingBox(coord, targetLeft, targetBottom, targetRight, targetTop)
        Call visShpCallout.BoundingBox(coord, calloutLeft, calloutBottom, calloutRight, calloutTop)

        Dim cell As Cell
        ' Comparing sums compares midpoints without halving: target 2..4 (sum 6) against content
        ' 0..10 (sum 10) puts the callout on the left.
        If targetLeft + targetRight > pageLeft + pageRight Then
            ' Shape's center is right of page, so move callout to far right of page.
            cell = visShpCallout.CellsU("PinX")
            ' Puts the callout's left edge 0.25 internal units past the content's right edge. With
            ' content right at 10 and callout left at 3, PinX grows by 7.25.
            cell.ResultIU = cell.ResultIU + (pageRight - calloutLeft + 0.25)
        Else
            ' Shape's center is left of page, so move callout to far left of page.
            cell = visShpCallout.CellsU("PinX")
            cell.ResultIU = cell.ResultIU + (pageLeft - calloutRight - 0.25)
        End If

        ' Set the top of the callout shape to the same level as the top of the target shape.
        cell = visShpCallout.CellsU("PinY")
        ' The PinX/PinY formulas use SETATREF, so these writes land in User.DeltaX/DeltaY as
        ' offsets from the target's pin.
        cell.ResultIU = cell.ResultIU + (targetTop - calloutTop)

    End Sub

    Private Function m_getCalloutMaster(ByVal visDoc As Document) As Master

        ' ItemU raises when the document has no such master; only the document's own masters are
        ' searched.
        Try
            ' Use this once the master has been created.
            Return visDoc.Masters.ItemU(ResAdCalloutMasterNameU)

        Catch ex As Exception
            ' Master stencil has not been loaded yet.
        End Try

        Return Nothing

    End Function

    Private Sub m_getPageMetrics(ByRef pageLeft As Double, ByRef pageRight As Double, ByRef visPage As Page)
        ' Return the bounds of the objects on this page, excluding callouts.

        Dim right, left, top, bottom As Double
        Dim coord As Short = 1
        Dim visSel As Selection = visPage.CreateSelection(VisSelectionTypes.visSelTypeAll)

        ' Remove our callouts from the selection of all shapes.
        Dim visShp As Shape
        ' Callouts are recognized by master universal name, case-insensitively, so they never
        ' widen the measured content.
        For Each visShp In visPage.Shapes
            If Not visShp.Master Is Nothing Then
                If String.Compare(visShp.Master.NameU, ResAdCalloutMasterNameU, True) = 0 Then
                    visSel.Select(visShp, VisSelectArgs.visDeselect)
                End If
            End If
        Next

        Call visSel.BoundingBox(coord, left, bottom, right, top)
        pageRight = right
        pageLeft = left

    End Sub

    Private Sub m_setFormulas(ByRef visTargetShape As Shape, ByRef visCalloutShape As Shape)
        ' Add the formulas to set the callout shape properties.

        Dim targetSheet As String = visTargetShape.NameID     ' Use the shape.
        Dim formula As String

        ' Set the PinXY at the point relative to the current PinXY formula.
        formula = "SETATREF(User.DeltaX,SETATREFEVAL(SETATREFEXPR(0)- [SHEETID]!PinX))+[SHEETID]!PinX"
        ' NameID names the target's sheet in cross-shape references.
        formula = formula.Replace("[SHEETID]", targetSheet)
        visCalloutShape.CellsU("PinX").FormulaForceU = formula

        formula = "SETATREF(User.DeltaY,SETATREFEVAL(SETATREFEXPR(0)- [SHEETID]!PinY))+[SHEETID]!PinY"
        formula = formula.Replace("[SHEETID]", targetSheet)
        visCalloutShape.CellsU("PinY").FormulaForceU = formula

        ' Set the pointer at the current shape's PinXY.
        formula = "LOC(PNT([SHEETID]!Width/2,[SHEETID]!Height/2))"
        formula = formula.Replace("[SHEETID]", targetSheet)

        visCalloutShape.CellsU("Controls.pointer").FormulaForceU = formula
        visCalloutShape.CellsU("Controls.pointer.y").FormulaForceU = formula

        ' Live references, so the callout follows later changes to the target's size.
        visCalloutShape.CellsU("User.wOtherShape").FormulaForceU = targetSheet & "!Width"
        visCalloutShape.CellsU("User.hOtherShape").FormulaForceU = targetSheet & "!Height"

        ' These references assume the target already has the Prop.NDAD_ADPropNames and
        ' Prop.NDAD_ADPropValues rows.
        visCalloutShape.CellsU("User.names").FormulaForceU = targetSheet & "!Prop.NDAD_ADPropNames"
        visCalloutShape.CellsU("User.values").FormulaForceU = targetSheet & "!Prop.NDAD_ADPropValues"

        ' Must run after User.names is set, because the index list is computed from its current
        ' result.
        formula = Me.m_getPropIndicesList(visCalloutShape)
        visCalloutShape.CellsU("User.indices").FormulaForceU = formula

    End Sub

    Private Function m_getPropIndicesList(ByRef visCalloutShape As Shape) As String

        Dim target As String = visCalloutShape.CellsU("User.names").ResultStr(VisUnitCodes.visNoCast)
        Dim separator As String = visCalloutShape.CellsU("User.sep").ResultStr(VisUnitCodes.visNoCast)
        ' Split treats every character of User.sep as a separator; an empty separator splits on
        ' white space. An empty names string still counts as one entry.
        Dim shownCount As Integer = target.Split(separator.ToCharArray()).Length

        Dim formula As String
        For i As Integer = 0 To shownCount - 1
            ' formula starts as Nothing, which equals String.Empty in VB, so the list gets no
            ' leading ";".
            If formula <> String.Empty Then
                formula = formula & ";"
            End If
            formula = formula & i.ToString()
        Next

        ' Create the properties list string constant.
        formula = """" & formula & """"

        Return formula

    End Function

End Class
