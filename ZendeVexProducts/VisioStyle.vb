Imports Microsoft.Office.Interop

''' <summary>
''' Manages the single shared text style named NDAD. Shapes using it all change when its size
''' changes.
''' </summary>
Public Class VisioStyle
    Private Shared _sNdadStyleName As String = "NDAD"

    Public Sub New()
        ' do nothing
    End Sub

    Public Shared Sub SetNDADFontSize(ByVal visDoc As Visio.Document, ByVal sizeInPoints As Integer)
        Dim ndadStyle As Visio.Style

        ndadStyle = _getOrMakeNdadStyle(visDoc)

        ' If the style can't be found or made, nothing changes.
        If ndadStyle Is Nothing Then Return

        ' The size is clamped to 2 through 120 points, then converted to inches. For example,
        ' 12 points becomes 12/72, about 0.1667.
        If sizeInPoints < 2 Then sizeInPoints = 2
        If sizeInPoints > 120 Then sizeInPoints = 120
        ndadStyle.CellsU("Char.Size").ResultIU = sizeInPoints / 72
    End Sub

    Public Shared Sub ApplyNDADStyle(ByVal visShp As Visio.Shape, ByVal visDoc As Visio.Document)
        Dim ndadStyle As Visio.Style

        ndadStyle = _getOrMakeNdadStyle(visDoc)
        If Not ndadStyle Is Nothing Then
            visShp.TextStyle = ndadStyle.NameU
        End If
    End Sub

    ' Find or make a Visio "style" (a.k.a., "named formatting")
    ' of this addon.
    Private Shared Function _getOrMakeNdadStyle( _
        ByVal visDoc As Visio.Document) As Visio.Style
        Try
            ' Matches on the local Name, not NameU.
            For Each visStyle As Visio.Style In visDoc.Styles
                If visStyle.Name = _sNdadStyleName Then
                    Return visStyle
                End If
            Next

            ' No style found, make a new one
            Return _makeNDADTextStyle(visDoc)

        Catch ex As Exception
            ' Any failure yields Nothing, and callers then skip styling.
            Return Nothing
        End Try
    End Function

    ' Create a text style used for this addon
    Private Shared Function _makeNDADTextStyle(ByVal visDoc As Visio.Document) As Visio.Style
        Dim baseStyle As Visio.Style
        Dim s As Visio.Style

        ' parent style for the NDAD style is Visio's "No Style"
        baseStyle = visDoc.Styles.ItemU("No Style")

        ' Add an addon style based on the "No Style"
        s = visDoc.Styles.Add(_sNdadStyleName, baseStyle.NameU, 1, 0, 0)

        ' Set text attributes to my liking
        s.CellsU("Char.Size").ResultIU = 0.08333333333333333
        s.CellsU("TextBkgnd").FormulaU = "2"
        s.CellsU("TextBkgndTrans").FormulaU = "0.5"

        ' 0.0278 inches is 2 points per side.
        s.CellsU("LeftMargin").ResultIU = 0.027777777777777776
        s.CellsU("RightMargin").ResultIU = 0.027777777777777776
        s.CellsU("TopMargin").ResultIU = 0.027777777777777776
        s.CellsU("BottomMargin").ResultIU = 0.027777777777777776

        Return s
    End Function

End Class
