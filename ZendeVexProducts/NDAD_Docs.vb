' Keeps a list of NDAD_Doc wrappers for the open Visio documents whose document sheet marks them
' as version 2.0 documents of this solution. The constructor scans every document already open in
' the application. The DocumentCreated and DocumentOpened handlers add later ones through the same
' check. BeforeDocumentClose finds the closing document by object identity, then removes and
' disposes its wrapper, and AllSolutionDocsUnloaded fires once the list becomes empty.
Option Explicit On
Imports Visio = Microsoft.Office.Interop.Visio

Public Class NDAD_Docs
    Inherits CollectionBase
    Public Event AllSolutionDocsUnloaded As AllSolutionDocsUnloadedHandler
    Public WithEvents _visDocs As Visio.Documents
    Public Default Overloads ReadOnly Property Item(ByVal index As Integer) As NDAD_Doc
        Get
            Return CType(InnerList(index), NDAD_Doc)
        End Get
    End Property
    Public Default Overloads ReadOnly Property Item(ByVal visDoc As Visio.Document) As NDAD_Doc
        Get
            ' Matches by object reference, not by name, so a document with no wrapper gives
            ' Nothing.
            Dim docSol As NDAD_Doc
            For Each docSol In InnerList
                If docSol.VisDoc Is visDoc Then
                    Return docSol
                End If
            Next
            Return Nothing
        End Get
    End Property
    Public Sub New(ByVal visDocs As Visio.Documents)
        _visDocs = visDocs

        Dim visDoc As Visio.Document
        ' Walks the application's whole Documents collection, so documents opened before this list
        ' existed are picked up too.
        For Each visDoc In _visDocs.Application.Documents
            _checkDoc(visDoc)
        Next
    End Sub
    Private Sub _checkDoc(ByVal visDoc As Visio.Document)
        If _isSolutionDoc(visDoc) Then
            Add(New NDAD_Doc(visDoc, Me))
        End If
    End Sub
    Public Sub Add(ByVal solDoc As NDAD_Doc)
        InnerList.Add(solDoc)
    End Sub
    Public Sub Dispose()
        Dim solDoc As NDAD_Doc
        For Each solDoc In InnerList
            solDoc.Dispose()
            solDoc = Nothing
        Next
        _visDocs = Nothing
    End Sub
    Public Sub Remove(ByVal solDoc As NDAD_Doc)
        ' The wrapper is removed before disposal, so the count checked below already excludes it,
        ' and the event fires only through this method, not from Dispose.
        InnerList.Remove(solDoc)
        solDoc.Dispose()
        If Me.Count = 0 Then
            RaiseEvent AllSolutionDocsUnloaded()
        End If
    End Sub
    Private Function _isSolutionDoc(ByVal visDoc As Visio.Document) As Boolean
        Dim visShp As Visio.Shape = visDoc.DocumentSheet
        ' A document qualifies only if both user cells exist and hold exactly these strings, so a
        ' missing cell or any other class or version returns False.
        If visShp.CellExists("User.ClassDocument", Visio.VisExistsFlags.visExistsAnywhere) Then
            If visShp.Cells("User.ClassDocument").ResultStr(Visio.VisUnitCodes.visNoCast) = "ZendeVex.Products.NetDocAD" Then
                If visShp.CellExists("User.NDAD_Version", Visio.VisExistsFlags.visExistsAnywhere) Then
                    If visShp.Cells("User.NDAD_Version").ResultStr(Visio.VisUnitCodes.visNoCast) = "2.0" Then
                        Return True
                    End If
                End If
            End If
        End If
        Return False
    End Function
    Private Sub _visDocs_BeforeDocumentClose(ByVal doc As Microsoft.Office.Interop.Visio.Document) Handles _visDocs.BeforeDocumentClose
        Dim solDoc As NDAD_Doc = Me(doc)
        ' Closing documents that were never tracked are ignored.
        If solDoc Is Nothing Then Exit Sub

        If solDoc.VisDoc Is doc Then 'See if this NetDocAdSol matches this document
            Remove(solDoc)
        End If
    End Sub
    Private Sub _visDocs_DocumentCreated(ByVal doc As Microsoft.Office.Interop.Visio.Document) Handles _visDocs.DocumentCreated
        If Right(doc.Name.ToLower(), 4) <> ".vss" Then
        End If
        _checkDoc(doc)
    End Sub
    Private Sub _visDocs_DocumentOpened(ByVal doc As Microsoft.Office.Interop.Visio.Document) Handles _visDocs.DocumentOpened
        If Right(doc.Name.ToLower(), 4) <> ".vss" Then
            'This allows the file to work with stencils that are hand edit copies,
            'and do not reference a Master (AddOnWindow.Caption = True).
        End If
        _checkDoc(doc)
    End Sub
End Class
