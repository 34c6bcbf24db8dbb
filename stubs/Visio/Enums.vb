' Stand-in for Visio 2003: the constants of Visio's type library that the add-in names.
Namespace Microsoft.Office.Interop.Visio
    ''' <summary>
    ''' Each enum here holds only the members the add-in names; Visio's own enums of these names
    ''' have further members, such as more unit codes, window types and section indices.
    ''' </summary>
    Public Enum VisUnitCodes As Short
        visPageUnits = 63
        visDrawingUnits = 64
        visNoCast = 252
    End Enum

    Public Enum VisWinTypes As Short
        visDrawing = 1
        visApplication = 5
        visAnchorBarBuiltIn = 6
        visAnchorBarAddon = 10
        visDockedStencilAddon = 11
        visPageWin = 128
    End Enum

    Public Enum VisFromParts As Short
        visBegin = 9
        visEnd = 12
    End Enum

    Public Enum VisToParts As Short
        visWholeShape = 3
        visConnectionPoint = 100
    End Enum

    ''' <summary>The connector ends, as Connect.FromPart reports them.</summary>
    Public Enum VisConnectIndices As Short
        visBegin = 9
        visEnd = 12
    End Enum

    Public Enum VisSelectArgs As Short
        visDeselect = 1
        visSelect = 2
        visSubSelect = 3
        visSelectAll = 4
        visDeselectAll = 256
    End Enum

    Public Enum VisSelectionTypes As Short
        visSelTypeEmpty = 0
        visSelTypeAll = 1
    End Enum

    Public Enum VisSelectMode As Short
        visSelModeSkipSuper = &H100
        visSelModeOnlySuper = &H200
        visSelModeSkipSub = &H400
        visSelModeOnlySub = &H800
    End Enum

    Public Enum VisSectionIndices As Short
        visSectionObject = 1
        visSectionCharacter = 3
        visSectionControls = 9
        visSectionFirstComponent = 10
        visSectionAction = 240
        visSectionUser = 242
        visSectionProp = 243
        visSectionSmartTag = 247
    End Enum

    Public Enum VisRowTags As Short
        visTagDefault = 0
    End Enum

    Public Enum VisExistsFlags As Short
        visExistsAnywhere = 0
    End Enum

    Public Enum VisWindowStates As Integer
        visWSDockedLeft = &H1
        visWSDockedBottom = &H8
        visWSVisible = &H8000000
        visWSRestored = &H10000000
    End Enum

    Public Enum VisUIObjSets As Short
        visUIObjSetNoDocument = 1
        visUIObjSetDrawing = 2
    End Enum
End Namespace
