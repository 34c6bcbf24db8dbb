' Connects a running Visio application to the solution's document handling. GetNDADApplication
' checks the Visio edition, records environment names and the license file path, loads the
' license, and wraps the application's documents in an NDAD_Docs collection. The instance then
' receives Visio connection and marker events, filters them, and passes each one to the NDAD_Doc
' that owns the affected document. When the collection reports that no solution documents remain,
' the instance raises SolutionAppNotNeeded with the Visio application. Dispose releases the
' collection and must run before the instance is dropped.
Imports System.IO
Imports System.IO.Path
Imports System.Reflection
Imports Microsoft.Office.Interop

Imports Vis = Microsoft.Office.Interop.Visio
Imports Shape = Microsoft.Office.Interop.Visio.Shape
Imports System.Windows.Forms

Public Class App
    ' :: Public Events
    Public Event SolutionAppNotNeeded As SolutionAppNotNeededHandler

    ' :: Private Variables
    Private m_appDirectoryPath As String
    ''' <summary>
    ''' Points to the license file beside the executing assembly. It is filled by m_setPaths and
    ''' read once while GetNDADApplication loads the license.
    ''' </summary>
    Private m_defLicFilePath As String

    ' :: Shared Variables
    Private Shared m_defaultUserName As String
    ''' <summary>
    ''' These fields are shared, so every call to GetNDADApplication overwrites them for all
    ''' instances.
    ''' </summary>
    Private Shared m_domainName As String
    Private Shared m_lic As License = Nothing
    Private Shared m_machineName As String

    ' :: Instance Variables
    Private WithEvents _solDocs As NDAD_Docs
    Private WithEvents _visApp As Vis.Application

    ' :: Shared Properties
    Public Shared ReadOnly Property DefaultUserName() As String
        Get
            Return m_defaultUserName
        End Get
    End Property
    Public Shared ReadOnly Property DomainName() As String
        Get
            Return m_domainName
        End Get
    End Property
    Public Shared ReadOnly Property MachineName() As String
        Get
            Return m_machineName
        End Get
    End Property

    Public Shared ReadOnly Property NdadLicense() As License
        Get
            Return m_lic
        End Get
    End Property

    Public ReadOnly Property VisApp() As Vis.Application
        Get
            Return _visApp
        End Get
    End Property
    Private Shared _visAppWin As Vis.Window
    Public Shared ReadOnly Property VisAppWindow() As Vis.Window
        Get
            Return _visAppWin
        End Get
    End Property

#Region " Constructors "
    ''' <summary>
    ''' New is private, so this is the only way to get an App. It returns Nothing when the edition
    ''' check fails or when any step throws, and the exception is logged. m_setNames and m_setPaths
    ''' must run before License.GetLicense because that call reads the domain, the machine and the
    ''' path they set.
    ''' </summary>
    Public Shared Function GetNDADApplication(ByVal visApp As Vis.Application) As App
        Try
            If Not VisVersion.IsVisioPro2003(visApp) Then
                MessageBox.Show("NetDoc AD requires Visio 2003 Professional Edition.", _
                                "NetDoc AD")
                Return Nothing
            Else
                Dim curApp As App = New App
                curApp.m_setNames()
                curApp.m_setPaths()
                m_lic = License.GetLicense(m_domainName, m_machineName, curApp.m_defLicFilePath)
                _visAppWin = visApp.Window
                ' Assigning the WithEvents field connects the BeforeQuit, ConnectionsAdded,
                ' ConnectionsDeleted and MarkerEvent handlers to this Visio instance.
                curApp._visApp = visApp
                curApp._solDocs = New NDAD_Docs(visApp.Documents)
                Return curApp
            End If
        Catch ex As Exception
            LogFile.AddError(ex.Message, MethodBase.GetCurrentMethod().Name, Nothing)
            Return Nothing
        End Try
    End Function
#End Region

    '   constructors
    Private Sub New()
        AddHandler License.ValidLicenseFound, AddressOf Me.m_licenseFound
    End Sub

    ' public Subs
    Public Sub Dispose()
        ' The collection is disposed before the references are cleared, and afterwards this
        ' instance stops receiving Visio events.
        _solDocs.Dispose()
        _solDocs = Nothing
        _visApp = Nothing
    End Sub

    ' private Subs
    Private Sub m_licenseFound(ByVal lic As License)
    End Sub

#Region " Visio Event Handlers "
    ''' <summary>
    ''' Only connections whose source is a one-dimensional shape in a solution document get through
    ''' the first two tests. The part test returns False only when all four inequalities hold at
    ''' once. For example, a begin point glued anywhere passes because FromPart equals visBegin.
    ''' </summary>
    Private Function _connectionOfInterest(ByVal cnnct As Vis.Connect) As Boolean
        Dim shpFrom As Shape = cnnct.FromSheet
        If shpFrom.OneD = 0 Then
            Return False
        Else
            Dim docFrom As Vis.Document = shpFrom.Document
            If Not UtilsVisio.IsSolutionDoc(docFrom) Then
                Return False
            Else
                Dim begPart, endPart As Short
                begPart = cnnct.FromPart
                endPart = cnnct.ToPart
                If begPart <> Vis.VisFromParts.visBegin And _
                   begPart <> Vis.VisFromParts.visEnd And _
                   endPart <> Vis.VisToParts.visWholeShape And _
                   endPart <> Vis.VisToParts.visConnectionPoint Then
                    'We don't care about this connection.
                    Return False
                Else
                    'Connection of interest!
                    Return True
                End If
            End If
        End If
    End Function
    Private Sub _docs_AllSolutionDocsUnloaded() Handles _solDocs.AllSolutionDocsUnloaded
        ' The count is checked again before the event is raised, so it fires only when the
        ' collection really is empty.
        If _solDocs.Count = 0 Then
            RaiseEvent SolutionAppNotNeeded(_visApp)
        End If
    End Sub

#End Region

#Region " Setup Values "
    Private Sub m_setNames()
        ' If USERDOMAIN is not set, the domain name is Nothing, and that Nothing is passed to the
        ' license lookup.
        m_domainName = Environment.GetEnvironmentVariable("USERDOMAIN")
        m_machineName = Environment.MachineName
        m_defaultUserName = Environment.UserName
    End Sub
    Private Sub m_setPaths()
        ' The executing assembly's location ties the license path to the folder that holds this
        ' component, not to the working directory.
        Dim curAsm As System.Reflection.Assembly = System.Reflection.Assembly.GetExecutingAssembly
        Dim slnfile As FileInfo = New FileInfo(curAsm.Location)
        m_appDirectoryPath = slnfile.DirectoryName
        m_defLicFilePath = Combine(m_appDirectoryPath, _
                                   "NetDocAD.lic")
    End Sub
#End Region

#Region " Visio Event Handlers "
    Private Sub _visApp_BeforeQuit(ByVal app As Vis.Application) Handles _visApp.BeforeQuit

    End Sub

    Private Sub _visApp_ConnectionsAdded(ByVal Connects As Vis.Connects) Handles _visApp.ConnectionsAdded
        Try
            Dim conn As Vis.Connect
            ' Every connection of the event is examined: one paste or glue can add several.
            For Each conn In Connects
                If _connectionOfInterest(conn) Then
                    ' The wrapper is looked up by the document that owns the connection, so each
                    ' NDAD_Doc handles only its own drawings.
                    _solDocs(conn.Document).ConnectionAdded(conn)
                End If
            Next
        Catch ex As Exception
            LogFile.AddError(ex.Message, MethodBase.GetCurrentMethod().Name, Nothing)
        End Try
    End Sub

    Private Sub _visApp_ConnectionsDeleted(ByVal Connects As Vis.Connects) Handles _visApp.ConnectionsDeleted
        Try
            Dim conn As Vis.Connect
            For Each conn In Connects
                If _connectionOfInterest(conn) Then
                    _solDocs(conn.Document).ConnectionDeleted(conn)
                End If
            Next
        Catch ex As Exception
            LogFile.AddError(ex.Message, MethodBase.GetCurrentMethod().Name, Nothing)
        End Try
    End Sub

    Private Sub _visApp_MarkerEvent(ByVal app As Microsoft.Office.Interop.Visio.Application, _
                                    ByVal SequenceNum As Integer, _
                                    ByVal ContextString As String) Handles _visApp.MarkerEvent
        ' IndexOf returning 0 means the context string starts with the solution prefix. All other
        ' markers are ignored.
        If ContextString.IndexOf("ZendeVex.Products.NetDocAD.") = 0 Then
            Try
                Dim win As Vis.Window = _visApp.ActiveWindow
                ' Markers are dispatched only when a drawing window is active. Any exception
                ' during dispatch is swallowed, so a failure here never reaches Visio.
                If win.Type = Vis.VisWinTypes.visDrawing Then
                    Dim doc As NDAD_Doc = _solDocs(win.Document)
                    doc.MarkerEventDispatch(ContextString)
                End If
            Catch ex As Exception
            End Try
        End If
    End Sub

#End Region

End Class
