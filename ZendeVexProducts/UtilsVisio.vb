Imports System.Collections   'for arraylist
Imports System.Windows.Forms
Imports System.IO            'for file system access
Imports System.Runtime.InteropServices
Imports Microsoft.Office.Interop
Imports Microsoft.Office.Interop.Visio

''' <summary>
''' Shared helpers for the active Visio drawing window, its selection and shape cells; no instance
''' state is kept.
''' </summary>
Public Class UtilsVisio

#Region " Visio Document Methods "

    ''' *************************************************************
    ''' <summary>
    ''' Return the Visio window displaying the Visio document.
    ''' </summary>
    '''
    ''' <param name="visDoc">Visio document.</param>
    '''
    ''' <returns></returns>
    ''' *************************************************************
    Public Shared Function ActiveWindow(ByVal visDoc As Visio.Document) As Visio.Window

        ' Returns Nothing unless the application's active window is a drawing window showing this
        ' document, so a document open only in a background window yields Nothing.
        Dim visWin As Visio.Window = visDoc.Application.ActiveWindow

        ' Ignore document stencils and such.
        If visWin.Type = Visio.VisWinTypes.visDrawing Then
            ' Verify our window is active.
            If visWin.Document Is visDoc Then
                Return visWin
            End If
        End If

        Return Nothing
        
    End Function

    ''' *************************************************************
    ''' <summary>
    ''' Return the Visio window displaying the Visio page.
    ''' </summary>
    '''
    ''' <param name="visPg">Visio page.</param>
    '''
    ''' <returns></returns>
    ''' *************************************************************
    Public Shared Function ActiveWindow(ByVal visPg As Visio.Page) As Visio.Window

        ' Matches on the page, so the active window showing another page of the same document
        ' still yields Nothing.
        Dim visWin As Visio.Window = visPg.Application.ActiveWindow

        ' Ignore document stencils and such.
        If visWin.Type = Visio.VisWinTypes.visDrawing Then
            ' Verify our window is active.
            If visWin.Page Is visPg Then
                Return visWin
            End If
        End If

        Return Nothing

    End Function

    ''' *************************************************************
    ''' <summary>
    ''' Return the Visio window displaying the Visio shape.
    ''' </summary>
    '''
    ''' <param name="visShp">Visio shape.</param>
    '''
    ''' <returns></returns>
    ''' *************************************************************
    Public Shared Function ActiveWindow(ByVal visShp As Visio.Shape) As Visio.Window

        ' Goes by the shape's containing page, so the window must be showing that exact page.
        Return UtilsVisio.ActiveWindow(visShp.ContainingPage)

    End Function


    ''' *************************************************************
    ''' <summary>
    ''' Return True if this document is a valid Solution document.
    ''' </summary>
    ''' *************************************************************
    Public Shared Function IsSolutionDoc(ByVal visDoc As Visio.Document) As Boolean
        Dim shapeDocSheet As Visio.Shape

        shapeDocSheet = visDoc.DocumentSheet
        ' CellExists returns 0 for a missing cell; reading Cells on a missing name raises, so
        ' existence is checked first.
        If Not shapeDocSheet.CellExists("User.ClassDocument", VisExistsFlags.visExistsAnywhere) = 0 Then
            ' The marker must match exactly; any other value, or no cell at all, returns False.
            If shapeDocSheet.Cells("User.ClassDocument").ResultStr(VisUnitCodes.visNoCast) = "ZendeVex.Products.NetDocAD" Then
                Return True
            End If
        End If
        Return False

    End Function

#End Region
#Region " Visio Selection Methods "

    ''' *************************************************************
    ''' <summary>
    ''' Select the selection's shapes in the active drawing window.
    ''' </summary>
    ''' *************************************************************
    Public Shared Sub SelectSelection(ByVal visSel As Visio.Selection, ByVal deselectOthers As Boolean)

        ' When the active window is not a drawing showing the selection's page, nothing is
        ' selected and no error is raised.
        Dim visWin As Visio.Window = visSel.Application.ActiveWindow
        Dim needSelect As Boolean = False

        ' Ignore document stencils and such.
        If visWin.Type = Visio.VisWinTypes.visDrawing Then
            ' Verify our window is active.
            If visWin.Page Is visSel.ContainingPage Then
                needSelect = True
            End If
        End If

        If needSelect Then
            ' Empty the selection.
            If deselectOthers Then
                visWin.DeselectAll()
            End If

            ' Add selected shapes to the selection.
            visWin.Selection = visSel
        End If

    End Sub

    ''' *************************************************************
    ''' <summary>
    ''' Select the shape in the active drawing window.
    ''' </summary>
    ''' *************************************************************
    Public Shared Sub SelectShape(ByVal visShp As Visio.Shape, ByVal deselectOthers As Boolean)

        ' As with SelectSelection, this silently does nothing unless the active drawing window
        ' shows the shape's page.
        Dim visWin As Visio.Window = visShp.Application.ActiveWindow
        Dim needSelect As Boolean = False

        ' Ignore document stencils and such.
        If visWin.Type = Visio.VisWinTypes.visDrawing Then
            ' Verify our window is active.
            If visWin.Page Is visShp.ContainingPage Then
                needSelect = True
            End If
        End If

        If needSelect Then
            ' Empty the selection.
            If deselectOthers Then
                visWin.DeselectAll()
            End If

            ' Add selected shapes to the selection.
            visWin.Select(visShp, Visio.VisSelectArgs.visSelect)
        End If

        Return

    End Sub

    ''' <summary>Add the shape to the selection.</summary>
    ' *************************************************************
    Public Shared Sub AddShapeToSelection(ByVal visShp As Visio.Shape, ByRef visSel As Visio.Selection)

        ' A missing shape or selection is a silent no-op rather than an error.
        If visShp Is Nothing Then
            Return  '****EXIT FUNCTION 

        ElseIf visSel Is Nothing Then
            Return  '****EXIT FUNCTIOn 

        End If

        visSel.Select(visShp, Visio.VisSelectArgs.visSelect)

    End Sub

    '  ************************************************************
    '<summary>
    'Combine the values into one selection list.
    '</summary>
    ' *************************************************************
    Public Shared Function MergeSelections(ByVal arrSels As ArrayList) As Visio.Selection
        ' The first Selection in the list is returned as is and gains the shapes of the later
        ' ones, so the caller's first selection object is changed in place. Items that are not
        ' Selections are skipped; with none, Nothing is returned.
        Dim sel2AddTo As Visio.Selection = Nothing
        Dim visSel As Visio.Selection
        Dim visShp As Visio.Shape

        For Each anObject As Object In arrSels
            If TypeOf anObject Is Visio.Selection Then
                visSel = CType(anObject, Visio.Selection)
                If (sel2AddTo Is Nothing) Then
                    ' The first selection list becomes our returned value.
                    sel2AddTo = visSel
                Else
                    ' Add the current shapes to our existing list.
                    For Each visShp In visSel
                        sel2AddTo.Select(visShp, Visio.VisSelectArgs.visSelect)
                    Next
                End If

            End If
        Next

        Return sel2AddTo
    End Function

    ''' *************************************************************
    ''' <summary>
    ''' Create an empty selection.
    ''' </summary>
    ''' *************************************************************
    Public Shared Function MakeEmptySelection(ByVal visShp As Visio.Shape) As Visio.Selection

        If visShp Is Nothing Then
            Return Nothing

        End If
        ' The empty selection is tied to this shape's context, so shapes added later must belong
        ' to it.
        Return visShp.CreateSelection(Visio.VisSelectionTypes.visSelTypeEmpty, Visio.VisSelectMode.visSelModeSkipSuper, Reflection.Missing.Value)

    End Function  '-----EmptySelection 

    ''' *************************************************************
    ''' <summary>
    ''' Returns the current selection for the Visio document.
    ''' </summary>
    '''
    ''' <param name="visDoc">Visio document.</param>
    ''' 
    ''' <returns></returns>
    ''' *************************************************************
    Public Overloads Shared Function GetSelectedShapes(ByVal visDoc As Visio.Document) As Visio.Selection

        ' Nothing covers both "document not in the active drawing window" and "nothing selected";
        ' an empty selection is never returned.
        Dim visWin As Visio.Window = UtilsVisio.ActiveWindow(visDoc)
        If visWin Is Nothing Then
            Return Nothing
        End If

        Dim visSel As Visio.Selection = visWin.Selection

        ' Return Nothing if the selection is empty.
        If visSel.Count = 0 Then
            Return Nothing
        End If
        Return visSel

    End Function

#End Region
#Region " Visio Shape Methods "

    ''' *************************************************************
    ''' <summary>
    ''' Return true if the named row exists in the spreadsheet.
    ''' </summary>
    '''
    ''' <returns>name of row to test.</returns>
    ''' *************************************************************
    Private Shared Function _cellExists(ByVal visShp As Visio.Shape, _
                                        ByVal sCellname As String) _
                                       As Boolean

        ' Ensure shape object was passed.
        If visShp Is Nothing Then
            ' Both the public helpers and the existence test rely on this: a missing shape always
            ' reads as "cell absent".
            Return False   '*****EXIT FUNCTION 
        End If

        ' No need to test for existence on an invalid object.
        If visShp.Stat <> 0 Then
            ' Stat is 0 only for an object in the normal state; a deleted or closed shape is
            ' treated as having no cells.
            Return False   '*****EXIT FUNCTION 
        End If

        ' Don't use shpReference.Cells because it raises an error
        '   when cell doesn't exist (Visio 2000, Technical Beta 2).
        If visShp.CellExists(sCellname, VisExistsFlags.visExistsAnywhere) = 0 Then
            Return False   '*****EXIT FUNCTION...Cell does NOT exist. 
        End If

        Return True   ' Cell exists

    End Function  '-----_cellExists 

    ''' *************************************************************
    ''' <summary>
    ''' Return True if the shape is a shape of this solution, version 2.0.
    ''' </summary>
    ''' *************************************************************
    Public Shared Function IsSolutionShape(ByVal visShp As Visio.Shape) As Boolean

        Dim isSolution As Boolean = False
        Dim isVersion As Boolean = False

        ' A missing cell gives Nothing here, which never equals the marker text, so such shapes
        ' are not solution shapes.
        isSolution = (CellResultStr(visShp, "User.ClassSolution") = "ZendeVex.Products.NetDocAD")
        isVersion = (CellResultStr(visShp, "User.NDAD_Version") = "2.0")

        ' Both cells are always read, since And does not short-circuit; the shape needs the
        ' solution marker and exactly version "2.0".
        Return isSolution And isVersion

    End Function

    ''' *************************************************************
    ''' <summary>
    ''' Return a cell, adding it if it doesn't exist.
    ''' </summary>
    '''
    ''' <returns>Visio.Cell object, or Nothing.</returns>
    ''' *************************************************************
    Public Shared Function GetOrAddUserCell(ByVal visShp As Visio.Shape, ByVal nameWithoutUser As String) As Visio.Cell

        Dim fullyQualifiedCellName As String = "User." & nameWithoutUser

        ' Ensure shape object was passed.
        If visShp Is Nothing Then
            Return Nothing
        End If

        ' No need to test for existence on an invalid object.
        If visShp.Stat <> 0 Then
            Return Nothing
        End If

        ' Any failure while adding or reading the row is swallowed and the caller gets Nothing.
        Try
            ' Test whether the cell exists.
            If _cellExists(visShp, fullyQualifiedCellName) Then
                ' Return the row.
                Return visShp.Cells(fullyQualifiedCellName)
            End If

            ' Add the missing cell
            visShp.AddNamedRow(VisSectionIndices.visSectionUser, _
                               nameWithoutUser, VisRowTags.visTagDefault)
            ' AddNamedRow takes the name without the "User." prefix, so the cell is looked up
            ' again by its full name.
            Return visShp.Cells(fullyQualifiedCellName)
        Catch ex As Exception
        End Try

        Return Nothing

    End Function

    ''' *************************************************************
    ''' <summary>
    ''' Return the cell's computed value as a string.
    ''' </summary>
    '''
    ''' <returns>Cell's computed value, formatted, as a string.</returns>
    ''' *************************************************************
    Public Shared Function CellResultStr(ByVal visShp As Visio.Shape, _
                                         ByVal sCellName As String) _
                                         As String

        ' Ensure shape object was passed.
        If visShp Is Nothing Then
            ' Nothing is returned for a missing shape, an invalid shape or a missing cell;
            ' compared with = in VB, Nothing equals an empty string.
            Return Nothing
        End If

        ' Test whether the cell exists.
        If _cellExists(visShp, sCellName) Then
            ' Set return value.
            Return visShp.Cells(sCellName).ResultStr(VisUnitCodes.visNoCast)

        Else
            Return Nothing
        End If

    End Function  '-----CellResultStr 

    ''' *************************************************************
    ''' <summary>
    ''' Return the cell's computed value.
    ''' </summary>
    '''
    ''' <returns>Boolean value equivalent of the cell. Non-zero weill equate
    ''' to True and vice versa.</returns>
    ''' *************************************************************
    Public Shared Function CellResultBool(ByVal visShp As Visio.Shape, _
                                         ByVal sCellName As String) _
                                         As Boolean

        ' Ensure shape object was passed.
        If visShp Is Nothing Then
            Return False
        End If

        ' Test whether the cell exists.
        If _cellExists(visShp, sCellName) Then
            ' Set return value.
            If visShp.Cells(sCellName).ResultIU = 0 Then
                Return False
            Else
                Return True
            End If

        Else
            Return False
        End If

    End Function  '-----CellResultBool

    ''' *************************************************************
    ''' <summary>
    ''' Return the properties row.
    ''' </summary>
    '''
    ''' <param name="visShp">The Visio shape which should have the property row.</param>
    ''' <param name="nameWithoutProp">Name without the "Prop." prefix.</param>
    ''' <returns>row if successful, else Nothing.</returns>
    ''' *************************************************************
    Public Shared Function GetOrAddPropRow(ByVal visShp As Visio.Shape, _
                                           ByVal nameWithoutProp As String) _
                                           As Visio.Row

        ' The existence test uses the "Prop." name, while AddNamedRow takes it without the prefix.
        Dim fullyQualifiedCellName As String = "Prop." & nameWithoutProp

        ' Ensure shape object was passed.
        If visShp Is Nothing Then
            Return Nothing
        End If

        ' No need to test for existence on an invalid object.
        If visShp.Stat <> 0 Then
            Return Nothing
        End If

        Try
            ' Test whether the cell exists.
            If _cellExists(visShp, fullyQualifiedCellName) Then
                ' Return the row.
                Return visShp.Cells(fullyQualifiedCellName).ContainingRow

            Else
                ' Add the property row--it's missing.
                visShp.AddNamedRow(VisSectionIndices.visSectionProp, _
                                           nameWithoutProp, _
                                           VisRowTags.visTagDefault)

                ' Return the row.
                Return visShp.Cells(fullyQualifiedCellName).ContainingRow
            End If

        Catch ex As Exception
            ' Any failure in the lookup or the add returns Nothing instead of raising.
            Return Nothing
        End Try

    End Function

#End Region

#Region " Miscellaneous and Test Functions "

    ''' *************************************************************
    ''' <summary>
    ''' True, if the document is set to Metric units.
    ''' </summary>
    ''' *************************************************************
    Public Shared Function IsMetric(ByVal visDoc As Visio.Document) As Boolean

        ' Unlike the other helpers, a missing document raises instead of returning a default.
        If visDoc Is Nothing Then
            Throw New Exception("Invalid Visio document object!")
        End If

        ' Visio collections are 1-based; only the first page's units are checked.
        Dim visPg As Visio.Page = visDoc.Pages.Item(1)
        ' The value is irrelevant; formatting in page units makes the unit abbreviation the text's
        ' suffix.
        Dim sVal As String = visPg.PageSheet.Cells("ShdwOffsetX").ResultStr(VisUnitCodes.visPageUnits)

        ' These are the common ones defined in Visio.  There may be more.
        Dim list As String() = {"mm.", "cm.", "m.", "km.", "mm", "cm", "m", "km"}
        For Each element As String In list
            ' Suffix test, case-insensitive: "0.5 mm" ends with "mm" and returns True, while "0.5
            ' in." matches nothing and returns False.
            If StrComp(Microsoft.VisualBasic.Right(sVal, Len(element)), element, CompareMethod.Text) = 0 Then
                Return True
            End If
        Next

        Return False

    End Function  '-----IsMetric 

    ''' *************************************************************
    ''' <summary>
    ''' Return the text enclosed in double quotes.
    ''' </summary>
    ''' *************************************************************
    Public Shared Function QuoteString(ByVal formula As String) As String

        ' The text is wrapped as given, with no change to its contents, to form a formula string
        ' constant.
        Return """" & formula & """"

    End Function

    '  ************************************************************
    '<summary>
    'Affects the startup position of a Windows message or dialog form,
    'so that after Show() is called on the form it's centered on top
    'of the Visio window.
    '</summary>
    '
    '<param name="frm">The System.Windows.Forms.Form object whose start position
    'should be centered in the Visio window. Use the syntax
    '"CenterDialogWithVisio(Me)" if the code is in the Windows form being centered,
    'or put the form object prefix if the code is in a different module.</param>
    ' *************************************************************
    Public Shared Sub CenterDialogWithVisio(ByRef frm As Form)

        ' Objects and variables used only for this procedure.
        Dim lVisLeft, lVisTop, lVisWidth, lVisHeight As Integer
        Dim visAppWindow As Visio.Window = App.VisAppWindow
        '*****************************************************************
        ' Adjust the code above if dialogs are being centered in a page
        ' instead of the Visual window, or to not center below and right
        ' of the Visio window origin if there are multiple monitors.
        '*****************************************************************

        ' Ensure that the window's position is not defined by the operating system.
        frm.StartPosition = FormStartPosition.Manual

        ' Fills left, top, width and height of the Visio window in screen pixels.
        Call visAppWindow.GetWindowRect( _
            lVisLeft, lVisTop, lVisWidth, lVisHeight)

        ' Worked example: window left 100 and width 1200 with a form 400 wide gives 100 + 600 -
        ' 200 = 500. Halving in Double keeps odd widths exact until the final CInt.
        frm.Left = (CInt(lVisLeft + (CDbl(lVisWidth) / 2) - (CDbl(frm.Width) / 2)))
        frm.Top = (CInt(lVisTop + (CDbl(lVisHeight) / 2) - (CDbl(frm.Height) / 2)))

    End Sub

#End Region
End Class
