' Stand-in for Visio 2003: reads a drawing in Visio's XML format (.vdx), only the elements that a
' drawing of the add-in holds: the document sheet, masters with one shape each, and pages.
Imports System.Xml

Namespace Microsoft.Office.Interop.Visio

    Friend Class VdxReader
        ''' <summary>Row elements, with their section and the cell element that is the row's first cell.</summary>
        Private Shared ReadOnly _rows As New Dictionary(Of String, Object())(StringComparer.Ordinal) From {
            {"User", {VisSectionIndices.visSectionUser, "User", "Value"}},
            {"Prop", {VisSectionIndices.visSectionProp, "Prop", "Value"}},
            {"Act", {VisSectionIndices.visSectionAction, "Actions", "Menu"}},
            {"Control", {VisSectionIndices.visSectionControls, "Controls", "X"}},
            {"SmartTag", {VisSectionIndices.visSectionSmartTag, "SmartTags", ""}}}
        ''' <summary>Sections whose cells are named with a prefix.</summary>
        Private Shared ReadOnly _prefixed As String() = {"Char", "Para"}

        Friend Shared Function Read(ByVal app As Application, ByVal path As String) As Document
            Dim xml As New XmlDocument
            xml.Load(path)
            Dim doc As New Document(app, IO.Path.GetFileName(path))
            For Each el As XmlElement In _elements(xml.DocumentElement)
                Select Case el.LocalName
                    Case "DocumentSheet"
                        _readSheet(doc.DocumentSheet, el)
                    Case "Masters"
                        For Each mEl As XmlElement In _elements(el)
                            Dim m As Master = doc.Masters.Add()
                            m.NameU = mEl.GetAttribute("NameU")
                            m.Name = If(mEl.HasAttribute("Name"), mEl.GetAttribute("Name"), m.NameU)
                            For Each shapesEl As XmlElement In _elements(mEl)
                                For Each shpEl As XmlElement In _elements(shapesEl)
                                    _readSheet(m.Shape, shpEl)
                                Next
                            Next
                        Next
                    Case "Pages"
                        For Each pEl As XmlElement In _elements(el)
                            Dim pg As Page = doc.Pages.Add()
                            For Each sheetEl As XmlElement In _elements(pEl)
                                If sheetEl.LocalName = "PageSheet" Then _readSheet(pg.PageSheet, sheetEl)
                            Next
                        Next
                End Select
            Next
            If doc.Pages.Count = 0 Then doc.Pages.Add()
            Return doc
        End Function

        Private Shared Sub _readSheet(ByVal shp As Shape, ByVal sheetEl As XmlElement)
            For Each el As XmlElement In _elements(sheetEl)
                If _rows.ContainsKey(el.LocalName) Then
                    Dim row As Object() = _rows(el.LocalName)
                    Dim rowName As String = el.GetAttribute("NameU")
                    shp.AddNamedRow(CShort(row(0)), rowName, 0)
                    For Each cellEl As XmlElement In _elements(el)
                        Dim col As String = If(cellEl.LocalName = CStr(row(2)), "", "." & cellEl.LocalName)
                        shp.Cells(CStr(row(1)) & "." & rowName & col).FormulaU = _formula(cellEl)
                    Next
                ElseIf el.LocalName = "Text" Then
                    ' Text is taken as the element's InnerText, so the character and paragraph run
                    ' markers inside it are dropped along with their formatting, whereas Visio
                    ' keeps them on the shape's text.
                    shp.Text = el.InnerText
                ElseIf el.LocalName = "OneD" Then
                    shp.OneDFlag = (el.InnerText = "1")
                Else
                    Dim prefix As String = If(Array.IndexOf(_prefixed, el.LocalName) >= 0, el.LocalName & ".", "")
                    For Each cellEl As XmlElement In _elements(el)
                        shp.Cells(prefix & cellEl.LocalName).FormulaU = _formula(cellEl)
                    Next
                End If
            Next
        End Sub

        Private Shared Function _formula(ByVal cellEl As XmlElement) As String
            Dim f As String = cellEl.GetAttribute("F")
            ' A cell marked F="Inh" gets its value set here as a local formula, whereas Visio
            ' keeps such a cell inherited from its master or style.
            If f <> "" AndAlso f <> "Inh" Then Return f
            If cellEl.GetAttribute("Unit") = "STR" Then Return """" & cellEl.InnerText.Replace("""", """""") & """"
            Return cellEl.InnerText
        End Function

        Private Shared Function _elements(ByVal parent As XmlNode) As List(Of XmlElement)
            Dim list As New List(Of XmlElement)
            For Each n As XmlNode In parent.ChildNodes
                If TypeOf n Is XmlElement Then list.Add(CType(n, XmlElement))
            Next
            Return list
        End Function
    End Class
End Namespace
