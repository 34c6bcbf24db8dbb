' Builds the template shape of a Visio master for directory objects. It opens the master for
' editing, applies a style, then adds user cells, right-click actions, a smart tag, four fixed
' custom property rows and a block of numbered directory property rows, and sets double-click to
' queue expand or collapse marker events. The numbered rows take their labels and values from two
' hidden rows that hold "/;/"-separated lists, so filling those two rows fills them all.
' AddCustomPropRows can grow the numbered block on an existing shape later. Recalculation is
' deferred while the shape is built and switched back on in a Finally block.
Imports Visio = Microsoft.Office.Interop.Visio

Public Class UtilsBuildShape

    ''' <summary>
    ''' Number of numbered directory property rows that a new master gets.
    ''' </summary>
    Public Const DefaultAdPropRowCt As Integer = 50
    ''' <summary>
    ''' _addBaseCustomPropRows adds exactly these four rows, and _addCustomPropRows subtracts this
    ''' count from the property row total to find how many numbered rows exist.
    ''' </summary>
    Public Const NonAdPropCt As Short = 4 ' we always have 4 pre-defined non-AD propeties for AD shapes.

    ''' <summary>
    ''' Column indexes inside a Prop row for Row.Cell: 0 is the value, 2 the label and 6 the
    ''' invisible flag.
    ''' </summary>
    Private Const CellPropVal As Short = 0
    Private Const CellPropLabel As Short = 2
    Private Const CellPropInvis As Short = 6

    Public Shared Sub NewMasterSetup(ByVal mst As Visio.Master)
        Dim shp As Visio.Shape
        Dim aMaster As Visio.Master

        Try
            mst.Application.DeferRecalc = 1
            ' Master.Open returns an editable copy; the edits reach the master when the copy is
            ' closed below.
            aMaster = mst.Open

            ' The first shape of the opened master becomes the template; if the master has no
            ' shapes, the exception goes to the Catch block.
            shp = aMaster.Shapes.Item(1) ' create a template shape for our new master

            ' Clearing the User and Actions sections first matters because the helpers below skip
            ' rows that already exist, so stale rows would otherwise keep their old formulas.
            shp.DeleteSection(Visio.VisSectionIndices.visSectionUser)
            shp.DeleteSection(Visio.VisSectionIndices.visSectionAction)

            Call VisioStyle.ApplyNDADStyle(shp, mst.Document)
            _addUserCells(shp)

            ' For horizontal text (TextDirection=0) the text block width is the text's own width,
            ' capped at five times the shape width, and its height is measured at that width;
            ' vertical text swaps the two. GUARD keeps Visio from overwriting these formulas.
            shp.Cells("TxtWidth").FormulaForceU = "GUARD(IF(TextDirection=0,MIN(Width*5,TEXTWIDTH(TheText)),TEXTHEIGHT(TheText,TxtHeight)))"
            shp.Cells("TxtHeight").FormulaForceU = "GUARD(IF(TextDirection=0,TEXTHEIGHT(TheText,TxtWidth),MIN(Width*5,TEXTWIDTH(TheText))))"
            ' The shape's comment follows User.NDAD_ADPath, so it shows the directory path.
            shp.Cells("Comment").FormulaU = "User.NDAD_ADPath"

            ' Note: the order here is significant to the ActionRowN numbers --
            _addActions(shp)

            ' Order matters: the four base rows must exist before _addCustomPropRows runs. With
            ' them present, 4 - NonAdPropCt = 0 numbered rows exist, so numbering starts at
            ' NDAD_ADProp_0 and 50 rows are added.
            _addSmartTagCell(shp)
            _addBaseCustomPropRows(shp)
            _addCustomPropRows(shp, DefaultAdPropRowCt)

            ' Double-click reads the expansion state: 0 queues Expand, 1 queues Collapse, and any
            ' other value, such as the initial 2, evaluates to 0 and queues nothing.
            Dim eventChoose As String = "IF(User.NDAD_ExpansionState=0,QUEUEMARKEREVENT('ZendeVex.Products.NetDocAD.Expand'),IF(User.NDAD_ExpansionState=1,QUEUEMARKEREVENT('ZendeVex.Products.NetDocAD.Collapse'),0))"
            ' Single quotes make the formula easier to read and are turned into double quotes
            ' here.
            shp.Cells("EventDblClick").FormulaU = eventChoose.Replace("'", Chr(34))

            aMaster.Close()

        Catch ex As Exception
            ' Errors are logged and not rethrown, so the caller gets no signal that setup failed.
            LogFile.AddError(ex.Message, System.Reflection.MethodBase.GetCurrentMethod.Name, Nothing)
        Finally
            mst.Application.DeferRecalc = 0
        End Try
    End Sub

    ''' <summary>
    ''' iNumAdPropRowsTotal is the total number of numbered rows wanted, not the number to add; the
    ''' helper only adds the difference.
    ''' </summary>
    Public Shared Sub AddCustomPropRows(ByRef visShp As Visio.Shape, ByVal iNumAdPropRowsTotal As Integer)
        _addCustomPropRows(visShp, iNumAdPropRowsTotal)
    End Sub

#Region "Master Setup"
    ''' <summary>
    ''' Adds the "NDAD" smart tag only if it is missing; an existing tag keeps its formulas. Action
    ''' rows with the same TagName appear in this tag's menu.
    ''' </summary>
    Private Shared Sub _addSmartTagCell(ByVal shp As Visio.Shape)
        Dim smartTagName As String = "NDAD"
        Dim cellPath As String = "SmartTags." & smartTagName

        Try

            If shp Is Nothing Then Exit Sub

            If shp.CellExists(cellPath, Visio.VisExistsFlags.visExistsAnywhere) = False Then
                shp.AddNamedRow(Visio.VisSectionIndices.visSectionSmartTag, smartTagName, Visio.VisRowTags.visTagDefault)
                ' Y = Height places the tag at the top edge of the shape.
                shp.Cells(cellPath & ".Y").FormulaU = "Height"
                shp.Cells(cellPath & ".TagName").FormulaU = Chr(34) & "NDAD" & Chr(34)

                ' State 2 (nothing) gives display mode 0; states 0 and 1 give display mode 2.
                Dim formula = "If(User.XXX=2,0,2)" ' expand, collapse
                formula = formula.Replace("User.XXX", "User.NDAD_ExpansionState")
                shp.Cells(cellPath & ".DisplayMode").FormulaU = formula

                ' INDEX picks the button face by the zero-based state from the ";"-separated list:
                ' state 0 gives 137, state 1 gives 138, and state 2 gives 0.
                formula = "INDEX(User.XXX,'137;138;0;984')" ' Expand, Collapse,Nothing if last command was Expand
                formula = formula.Replace("User.XXX", "User.NDAD_ExpansionState")
                formula = formula.Replace("'", Chr(34))
                shp.Cells(cellPath & ".ButtonFace").FormulaU = formula
            End If

        Catch ex As Exception
            LogFile.AddError(ex.Message, System.Reflection.MethodBase.GetCurrentMethod.Name, Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Creates the four non-numbered rows that NonAdPropCt counts, or reuses them if present.
    ''' </summary>
    Private Shared Sub _addBaseCustomPropRows(ByRef shp As Visio.Shape)
        Dim propRowName As String
        Dim theRow As Visio.Row

        propRowName = "NDAD_ADPath"
        theRow = UtilsVisio.GetOrAddPropRow(shp, propRowName)
        theRow.Cell(CellPropLabel).FormulaForceU = UtilsVisio.QuoteString("AD Path")
        ' The path row's value mirrors User.NDAD_ADPath, and GUARD keeps Visio from replacing the
        ' formula.
        theRow.Cell(CellPropVal).FormulaForceU = "GUARD(User.NDAD_ADPath)" ' Always fill in the GUARD result

        propRowName = "NDAD_ADPropUpdate"
        theRow = UtilsVisio.GetOrAddPropRow(shp, propRowName)
        theRow.Cell(CellPropLabel).FormulaForceU = UtilsVisio.QuoteString("AD Properties Last Updated")
        ' The timestamp is stored as fixed text from build time, not as a formula that updates.
        theRow.Cell(CellPropVal).FormulaForceU = UtilsVisio.QuoteString("  " & Microsoft.VisualBasic.Now.ToShortDateString & "  " & Now.ToShortTimeString)

        ' update my list of property names
        propRowName = "NDAD_ADPropNames"
        theRow = UtilsVisio.GetOrAddPropRow(shp, propRowName)

        ' Concern: slow -- this formula cannot be evaluated, at all (or at least not quickly), until
        '          the time when we populate it with real data.
        theRow.Cell(CellPropVal).FormulaForceU = UtilsVisio.QuoteString(Nothing)
        ' This row and NDAD_ADPropValues are hidden; they hold "/;/"-separated lists that the
        ' numbered AD rows unpack.
        theRow.Cell(CellPropInvis).ResultIU = 1

        ' update my current property values
        propRowName = "NDAD_ADPropValues"
        theRow = UtilsVisio.GetOrAddPropRow(shp, propRowName)
        ' An empty quoted string stays in place until real values are written.
        theRow.Cell(CellPropVal).FormulaForceU = UtilsVisio.QuoteString(Nothing)
        theRow.Cell(CellPropInvis).ResultIU = 1
    End Sub

    ''' <summary>
    ''' Adds numbered rows until the shape has iNumAdPropRowsTotal of them, and never removes any.
    ''' Example: 4 base rows plus 50 numbered rows give a count of 54, so cur = 50; a total of 60
    ''' adds 10 rows named NDAD_ADProp_50 through NDAD_ADProp_59. This assumes that the existing
    ''' numbered rows run without gaps from 0.
    ''' </summary>
    Private Shared Sub _addCustomPropRows(ByVal shp As Visio.Shape, ByVal iNumAdPropRowsTotal As Integer)
        Dim iRow As Integer
        Dim iCurRowCt As Integer
        Dim iRowsToAdd As Integer

        iCurRowCt = shp.RowCount(Visio.VisSectionIndices.visSectionProp)
        iCurRowCt = iCurRowCt - UtilsBuildShape.NonAdPropCt
        iRowsToAdd = iNumAdPropRowsTotal - iCurRowCt

        If iRowsToAdd < 1 Then
            Exit Sub
        End If

        For iRow = 0 To iRowsToAdd - 1
            ' Each name carries the absolute row number, not the loop counter, so rows added later
            ' continue the existing sequence.
            Dim propRowName As String = "NDAD_ADProp_" & (iRow + iCurRowCt).ToString
            Dim theRow As Visio.Row = UtilsVisio.GetOrAddPropRow(shp, propRowName)

            ' Label and value are the item of the row's own number in the "/;/"-separated lists.
            ' GUARD stops Visio from replacing the formula.
            theRow.Cell(CellPropLabel).FormulaForceU = ("GUARD(INDEX([INDEX], Prop.NDAD_ADPropNames, " & Chr(34) & "/;/" & Chr(34) & "))").Replace("[INDEX]", (iRow + iCurRowCt).ToString)

            ' INDEX is zero-based, so NDAD_ADProp_0 takes the first item of each list.
            theRow.Cell(CellPropVal).FormulaForceU = ("GUARD(INDEX([INDEX], Prop.NDAD_ADPropValues, " & Chr(34) & "/;/" & Chr(34) & "))").Replace("[INDEX]", (iRow + iCurRowCt).ToString)

            ' A row hides itself when its own value is empty, so rows beyond the length of the
            ' value list disappear.
            theRow.Cell(CellPropInvis).FormulaForceU = "STRSAME(Prop." & propRowName & ",'')".Replace("'", Chr(34))

        Next
    End Sub

    ''' <summary>
    ''' Sets fixed User cells, creating each one if needed; the double-click, smart tag and path
    ''' formulas elsewhere read these cells.
    ''' </summary>
    Private Shared Sub _addUserCells(ByVal shp As Visio.Shape)
        Try
            Dim cellName As String
            Dim sFormula As String

            '  NDAD_Version
            cellName = "NDAD_Version"
            sFormula = UtilsVisio.QuoteString("2.0")
            UtilsVisio.GetOrAddUserCell(shp, cellName).FormulaForceU = sFormula

            ' ClassSolution
            cellName = "ClassSolution"
            sFormula = UtilsVisio.QuoteString("ZendeVex.Products.NetDocAD")
            UtilsVisio.GetOrAddUserCell(shp, cellName).FormulaForceU = sFormula

            cellName = "NDAD_ExpansionState"
            ' The initial 2 makes double-click do nothing and the smart tag button face formula
            ' give 0.
            sFormula = "2" ' 0-Expand, 1-Collapse, 2-Nothing
            UtilsVisio.GetOrAddUserCell(shp, cellName).FormulaForceU = sFormula

            ' NDAD_ADPath
            cellName = "NDAD_ADPath"
            ' The path starts as 0 until a real path is stored.
            sFormula = "0"
            UtilsVisio.GetOrAddUserCell(shp, cellName).FormulaForceU = sFormula

            ' create text (as an override to shape's text, if required)
            cellName = "text"
            sFormula = ""
            UtilsVisio.GetOrAddUserCell(shp, cellName).FormulaForceU = sFormula

            ' create text (required in order to be able to auto-size the shape to fit the text)
            cellName = "textWidth"
            sFormula = ""
            UtilsVisio.GetOrAddUserCell(shp, cellName).FormulaForceU = sFormula
        Catch ex As Exception
            LogFile.AddError(ex.Message, System.Reflection.MethodBase.GetCurrentMethod.Name, Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Adds a named Actions row only if none exists. The row name alone addresses its Menu cell,
    ''' and TagName "NDAD" places the action in the smart tag's menu.
    ''' </summary>
    Private Shared Sub _addActionRow(ByVal shp As Visio.Shape, _
                                    ByVal nameWithoutAction As String, _
                                    ByVal menuFormula As String, _
                                    ByVal actionFormula As String)
        Try
            Dim rowName As String = "Actions." & nameWithoutAction
            Dim cellAction As String = rowName & ".Action" ' visShapeActionCellAction cell
            Dim cellTagName As String = rowName & ".TagName"
            Dim cellReadonly As String = rowName & ".ReadOnly"
            Dim cellInvisible As String = rowName & ".Invisible"

            If shp Is Nothing Then Exit Sub

            If shp.CellExists(rowName, Visio.VisExistsFlags.visExistsAnywhere) = False Then
                shp.AddNamedRow(Visio.VisSectionIndices.visSectionAction, nameWithoutAction, Visio.VisRowTags.visTagDefault)
                shp.Cells(rowName).FormulaU = menuFormula
                shp.Cells(cellTagName).FormulaU = Chr(34) & "NDAD" & Chr(34)
                shp.Cells(cellAction).FormulaU = actionFormula
            End If

        Catch ex As Exception
            LogFile.AddError(ex.Message, System.Reflection.MethodBase.GetCurrentMethod.Name, Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Adds the context menu rows in display order; each action queues a marker event that names a
    ''' command and the shape.
    ''' </summary>
    Private Shared Sub _addActions(ByVal shp As Visio.Shape)
        Dim temRowFormula As String
        Dim actionExpand As String
        Dim actionCollapse As String
        Dim menuFormula As String
        Dim actionSelSubchildren As String
        Dim actionLayoutChildren As String
        Dim actionADProps As String
        Dim actionADCallout As String
        Dim actionRefresh As String

        ' ID() appends the shape's ID, e.g. "ZendeVex.Products.NetDocAD.Expand|12", so the handler
        ' knows which shape raised the event.
        temRowFormula = "QUEUEMARKEREVENT('CMD|'&ID())"
        ' Single quotes are swapped for double quotes before CMD is replaced with each command
        ' name.
        temRowFormula = temRowFormula.Replace("'", Chr(34))

        menuFormula = ""
        actionExpand = temRowFormula.Replace("CMD", "ZendeVex.Products.NetDocAD.Expand")
        actionCollapse = temRowFormula.Replace("CMD", "ZendeVex.Products.NetDocAD.Collapse")
        actionRefresh = temRowFormula.Replace("CMD", "ZendeVex.Products.NetDocAD.Refresh")
        actionSelSubchildren = temRowFormula.Replace("CMD", "ZendeVex.Products.NetDocAD.SelAllChildren")
        actionLayoutChildren = temRowFormula.Replace("CMD", "ZendeVex.Products.NetDocAD.LayoutChildren")
        actionADCallout = temRowFormula.Replace("CMD", "ZendeVex.Products.NetDocAD.ADCallout")
        ' ADProps also runs DOCMD(1312) in the same formula, after it queues its event.
        actionADProps = temRowFormula.Replace("CMD", "ZendeVex.Products.NetDocAD.ADProps") & "+DOCMD(1312)"

        ' Path acts as a label: its menu shows "Name: " followed by User.text, it has an empty
        ' action, and it is set read-only below.
        _addActionRow(shp, "Path", "TRIM(" & Chr(34) & "Name: " & Chr(34) & "& User.text" & ")", menuFormula)
        shp.Cells("Actions.Path.Readonly").FormulaU = "True"

        _addActionRow(shp, "Expand", Chr(34) & "Expand" & Chr(34), actionExpand)
        ' BeginGroup draws a separator above the row.
        shp.Cells("Actions.Expand.BeginGroup").FormulaU = "True"

        _addActionRow(shp, "Collapse", Chr(34) & "Collapse" & Chr(34), actionCollapse)
        _addActionRow(shp, "Refresh", Chr(34) & "Refresh AD Properties..." & Chr(34), actionRefresh)
        _addActionRow(shp, "SelSubs", Chr(34) & "Select All Children" & Chr(34), actionSelSubchildren)
        shp.Cells("Actions.SelSubs.BeginGroup").FormulaU = "True"

        _addActionRow(shp, "LayoutChildren", Chr(34) & "Layout Children" & Chr(34), actionLayoutChildren)

        _addActionRow(shp, "ADProps", Chr(34) & "AD Properties..." & Chr(34), actionADProps)
        shp.Cells("Actions.ADProps.BeginGroup").FormulaU = "True"

        _addActionRow(shp, "ADCallout", Chr(34) & "Add AD Property Callout" & Chr(34), actionADCallout)
        shp.Cells("Actions.ADCallout.BeginGroup").FormulaU = "True"

    End Sub
#End Region

End Class
