' Starts the solution App for a Visio document whose document sheet carries the expected
' ClassDocument and version user cells. The constructor scans documents already open, and the
' DocumentCreated and DocumentOpened handlers check new ones. The first match clears _visApp,
' which detaches those handlers until App raises SolutionAppNotNeeded. _stopSolution then disposes
' the App and restores _visApp, so watching resumes.
Imports VI = Microsoft.Office.Interop.Visio

Public Class SolutionInitializer

    Const ClassDocUserCell As String = "User.ClassDocument"
    Const ClassDocVersionUserCell As String = "User.NDAD_Version"
    Const ClassDocFormula As String = "ZendeVex.Products.NetDocAD"
    Const ClassDocVersionFormula As String = "2.0"
    Const SolutionPrefix As String = "ZendeVex.Products."

    ''' <summary>
    ''' Assigning Nothing to this WithEvents field unhooks its handlers, and assigning an
    ''' application hooks them again.
    ''' </summary>
    Private WithEvents _visApp As VI.Application
    Private WithEvents _solution As App

    Public Sub New(ByVal visApp As VI.Application)

        _visApp = visApp
        ' Only the first qualifying document starts the solution, because Exit For ends the scan
        ' there.
        For Each aDoc As VI.Document In visApp.Documents
            If _isSolutionDoc(aDoc) Then
                _startSolution(aDoc.Application)
                Exit For
            End If
        Next

    End Sub

    Private Function _isSolutionDoc(ByVal visDoc As VI.Document) As Boolean
        Dim DocSheet As VI.Shape
        DocSheet = visDoc.DocumentSheet
        ' Each CellExists test precedes its Cells read, and AndAlso short-circuits, so a missing
        ' cell returns False instead of throwing.
        If DocSheet.CellExists(ClassDocUserCell, VI.VisExistsFlags.visExistsAnywhere) <> 0 AndAlso _
           DocSheet.Cells(ClassDocUserCell).ResultStr(VI.VisUnitCodes.visNoCast) = ClassDocFormula AndAlso _
           DocSheet.CellExists(ClassDocVersionUserCell, VI.VisExistsFlags.visExistsAnywhere) <> 0 AndAlso _
           DocSheet.Cells(ClassDocVersionUserCell).ResultStr(VI.VisUnitCodes.visNoCast) = ClassDocVersionFormula Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Case-insensitive prefix test: "zendevex.products.x" gives True, and an empty string gives
    ''' False.
    ''' </summary>
    Private Function _isSolutionMarker(ByVal contextString As String) As Boolean
        ' A Nothing argument throws here, before the prefix test runs.
        contextString = contextString.ToLower
        Dim prefix As String = SolutionPrefix.ToLower
        If contextString.IndexOf(prefix) = 0 Then
            Return True
        Else
            Return False
        End If
    End Function

    Private Sub _startSolution(ByVal visApp As VI.Application)
        Try
            Dim solApp As App = App.GetNDADApplication(visApp)
            ' When no App comes back, _visApp stays set, so later documents are still checked.
            If solApp IsNot Nothing Then
                _solution = solApp
                _visApp = Nothing
            End If
        Catch ex As Exception
            LogFile.AddError(ex.Message, System.Reflection.MethodBase.GetCurrentMethod.Name, Nothing)
        End Try
    End Sub

    Private Sub _stopSolution()
        Try
            ' VisApp is read before Dispose so watching resumes on the same application; if any
            ' step throws, the error is logged and _solution may stay set.
            _visApp = _solution.VisApp
            _solution.Dispose()
            _solution = Nothing
        Catch ex As Exception
            LogFile.AddError(ex.Message, System.Reflection.MethodBase.GetCurrentMethod.Name, Nothing)
        End Try
    End Sub

    Private Sub _visApp_BeforeQuit(ByVal app As VI.Application) Handles _visApp.BeforeQuit
        ' Clearing both fields on quit unhooks every handler here without disposing the App.
        _solution = Nothing
        _visApp = Nothing
    End Sub

    Private Sub _visApp_DocumentCreated(ByVal doc As VI.Document) Handles _visApp.DocumentCreated
        If Right(doc.Name.ToLower(), 4) <> ".vss" Then
        End If
        If _isSolutionDoc(doc) Then
            _startSolution(doc.Application)
        End If
    End Sub

    Private Sub _visApp_DocumentOpened(ByVal doc As VI.Document) Handles _visApp.DocumentOpened
        If Right(doc.Name.ToLower(), 4) <> ".vss" Then
        End If
        If _isSolutionDoc(doc) Then
            _startSolution(doc.Application)
        End If
    End Sub

    Private Sub _visApp_MarkerEvent(ByVal app As VI.Application, ByVal SequenceNum As Integer, ByVal ContextString As String) Handles _visApp.MarkerEvent
    End Sub

    Private Sub _solution_SolutionAppNotNeeded(ByVal visApp As VI.Application) Handles _solution.SolutionAppNotNeeded
        _stopSolution()
    End Sub
End Class
