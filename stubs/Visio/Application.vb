' Stand-in for Visio 2003: the Application object, its documents and its windows. It keeps the
' object model's state and raises its events; the only screen it has is AppWindowForm.
Imports Microsoft.Win32

Namespace Microsoft.Office.Interop.Visio

    Public Class Application
        Public Event BeforeQuit(ByVal app As Application)
        Public Event DocumentCreated(ByVal doc As Document)
        Public Event DocumentOpened(ByVal doc As Document)
        Public Event MarkerEvent(ByVal app As Application, ByVal SequenceNum As Integer, ByVal ContextString As String)
        Public Event ConnectionsAdded(ByVal Connects As Connects)
        Public Event ConnectionsDeleted(ByVal Connects As Connects)
        Public Event NoEventsPending(ByVal app As Application)
        ''' <summary>Raised when shapes, selection or menus changed, so the window can redraw.</summary>
        Friend Event Changed()

        Private ReadOnly _documents As Documents
        Private ReadOnly _windows As Windows
        Private ReadOnly _appWindow As Window
        Private _activeWindow As Window
        Private _connector As Master
        Private _depth As Integer
        Private _eventsRaised As Boolean
        Private _markerSeq As Integer

        ''' <summary>
        ''' In this stub DeferRecalc only stores its value and defers nothing. Visio holds back
        ''' recalculation of cell formulas while it is nonzero.
        ''' </summary>
        Public Property DeferRecalc As Short
        Public Property CurrentScope As Integer
        Public ReadOnly Property CustomMenus As UIObject = Nothing

        Public Sub New()
            _documents = New Documents(Me)
            _windows = New Windows(Me, Nothing)
            _appWindow = New Window(Me, Nothing, Nothing, VisWinTypes.visApplication, "Microsoft Visio")
            ' Visio 2003 Professional's setup leaves its edition under HKLM.
            Try
                Registry.LocalMachine.CreateSubKey("Software\Microsoft\Office\11.0\Visio\1033").SetValue("EditionOrdinal", "30")
            Catch ex As Exception
            End Try
        End Sub

        Public ReadOnly Property Version As String
            Get
                Return "11.0"
            End Get
        End Property

        Public ReadOnly Property Documents As Documents
            Get
                Return _documents
            End Get
        End Property

        Public ReadOnly Property Windows As Windows
            Get
                Return _windows
            End Get
        End Property

        Public ReadOnly Property Window As Window
            Get
                Return _appWindow
            End Get
        End Property

        Public ReadOnly Property ActiveWindow As Window
            Get
                Return _activeWindow
            End Get
        End Property

        Public ReadOnly Property ActivePage As Page
            Get
                If _activeWindow Is Nothing Then Return Nothing
                Return _activeWindow.Page
            End Get
        End Property

        Public ReadOnly Property BuiltInMenus As UIObject
            Get
                Return UIObject.BuiltIn(Me)
            End Get
        End Property

        ''' <summary>The Dynamic connector master that Visio's connector tool drops.</summary>
        Public ReadOnly Property ConnectorToolDataObject As Object
            Get
                If _connector Is Nothing Then
                    _connector = New Master(Nothing, "Dynamic connector")
                    _connector.Shape.OneDFlag = True
                End If
                Return _connector
            End Get
        End Property

        Public Sub QueueMarkerEvent(ByVal ContextString As String)
            _markerSeq += 1
            Fire(Sub() RaiseEvent MarkerEvent(Me, _markerSeq, ContextString))
        End Sub

        ''' <summary>
        ''' Runs a Visio command: 1023 (Delete) deletes the active window's selection within that
        ''' command's scope, 1312 opens the Custom Properties window.
        ''' </summary>
        Public Sub DoCmd(ByVal CommandID As Short)
            ' In this stub only command IDs 1023 and 1312 do anything, and any other ID is ignored
            ' without an error. Visio runs whichever built-in command the ID names.
            Select Case CommandID
                Case 1023
                    Run(Sub()
                            CurrentScope = CommandID
                            Try
                                _activeWindow.Selection.Delete()
                            Finally
                                CurrentScope = 0
                            End Try
                        End Sub)
                Case 1312
                    If Not _activeWindow.Windows.List.Contains(_activeWindow.CustomProperties) Then _activeWindow.Windows.List.Add(_activeWindow.CustomProperties)
                    _activeWindow.CustomProperties.Visible = True
            End Select
        End Sub

        ''' <summary>Shows the application window until it is closed, then quits.</summary>
        Public Sub Run()
            System.Windows.Forms.Application.Run(New AppWindowForm(Me))
        End Sub

        Public Sub Quit()
            ' In this stub Quit only raises BeforeQuit, and it closes no document and ends
            ' nothing. Visio closes its documents and exits.
            RaiseEvent BeforeQuit(Me)
        End Sub

#Region " Stand-in internals "
        ''' <summary>
        ''' Runs one operation. When the outermost operation that raised events ends, Visio is idle
        ''' and NoEventsPending is raised, again while its handlers raise more events.
        ''' </summary>
        Friend Sub Run(ByVal operation As Action)
            _depth += 1
            Try
                operation()
            Finally
                _depth -= 1
            End Try
            If _depth = 0 Then
                Dim rounds As Integer = 0
                While _eventsRaised AndAlso rounds < 5
                    _eventsRaised = False
                    rounds += 1
                    _depth += 1
                    Try
                        RaiseEvent NoEventsPending(Me)
                    Finally
                        _depth -= 1
                    End Try
                End While
                _eventsRaised = False
                RaiseEvent Changed()
            End If
        End Sub

        Friend Sub Fire(ByVal raise As Action)
            Run(Sub()
                    _eventsRaised = True
                    raise()
                End Sub)
        End Sub

        Friend Sub OnDocumentCreated(ByVal doc As Document, ByVal opened As Boolean)
            Fire(Sub()
                     If opened Then
                         _documents.OnOpened(doc)
                         RaiseEvent DocumentOpened(doc)
                     Else
                         _documents.OnCreated(doc)
                         RaiseEvent DocumentCreated(doc)
                     End If
                 End Sub)
        End Sub

        Friend Sub OnConnections(ByVal conns As Connects, ByVal added As Boolean)
            If added Then
                Fire(Sub() RaiseEvent ConnectionsAdded(conns))
            Else
                Fire(Sub() RaiseEvent ConnectionsDeleted(conns))
            End If
        End Sub

        Friend Sub Activate(ByVal win As Window)
            _activeWindow = win
            ' With no window left there is no event, but the application window still shows the change.
            If win Is Nothing Then OnChanged() Else Fire(Sub() _windows.OnActivated(win))
        End Sub

        Friend Sub OnChanged()
            If _depth = 0 Then RaiseEvent Changed()
        End Sub
#End Region
    End Class

    Public Class Documents
        Inherits VisioCollection(Of Document)

        Public Event BeforeDocumentClose(ByVal doc As Document)
        Public Event DocumentCreated(ByVal doc As Document)
        Public Event DocumentOpened(ByVal doc As Document)

        Private ReadOnly _app As Application

        Friend Sub New(ByVal app As Application)
            MyBase.New(New List(Of Document))
            _app = app
        End Sub

        Public ReadOnly Property Application As Application
            Get
                Return _app
            End Get
        End Property

        ''' <summary>Opens a drawing in Visio's XML format; its page window opens and is activated first.</summary>
        Public Function Open(ByVal FileName As String) As Document
            Dim doc As Document = VdxReader.Read(_app, FileName)
            _show(doc)
            _app.OnDocumentCreated(doc, True)
            Return doc
        End Function

        ''' <summary>A new drawing, empty or made from a template file.</summary>
        Public Function Add(ByVal FileName As String) As Document
            Dim doc As Document
            If String.IsNullOrEmpty(FileName) Then
                doc = New Document(_app, "Drawing" & (List.Count + 1).ToString)
                doc.Pages.Add()
            Else
                doc = VdxReader.Read(_app, FileName)
                doc.Name = "Drawing" & (List.Count + 1).ToString
            End If
            _show(doc)
            _app.OnDocumentCreated(doc, False)
            Return doc
        End Function

        Private Sub _show(ByVal doc As Document)
            List.Add(doc)
            Dim win As New Window(_app, doc, doc.Pages.Item(1), VisWinTypes.visDrawing, doc.Name)
            doc.Windows.Add(win)
            _app.Windows.Open(win)
            _app.Activate(win)
        End Sub

        Friend Sub OnOpened(ByVal doc As Document)
            RaiseEvent DocumentOpened(doc)
        End Sub

        Friend Sub OnCreated(ByVal doc As Document)
            RaiseEvent DocumentCreated(doc)
        End Sub

        Friend Sub OnClosing(ByVal doc As Document)
            RaiseEvent BeforeDocumentClose(doc)
        End Sub
    End Class

    ''' <summary>The application's windows, or the child windows (anchor bars) of one window.</summary>
    Public Class Windows
        Inherits VisioCollection(Of Window)

        Public Event BeforeWindowClosed(ByVal Window As Window)
        Public Event WindowActivated(ByVal Window As Window)
        Public Event WindowOpened(ByVal Window As Window)

        Private ReadOnly _app As Application
        Private ReadOnly _parent As Window

        Friend Sub New(ByVal app As Application, ByVal parent As Window)
            MyBase.New(New List(Of Window))
            _app = app
            _parent = parent
        End Sub

        Public Function ItemFromID(ByVal nID As Integer) As Window
            For Each w As Window In List
                If w.ID = nID Then Return w
            Next
            Throw New ArgumentException("No window with ID " & nID)
        End Function

        ''' <summary>Adds an add-on window (an anchor bar) to the parent window.</summary>
        Public Function Add(ByVal bstrCaption As String, Optional ByVal nFlags As Object = Nothing, Optional ByVal nType As Object = Nothing,
                            Optional ByVal nLeft As Object = Nothing, Optional ByVal nTop As Object = Nothing, Optional ByVal nWidth As Object = Nothing,
                            Optional ByVal nHeight As Object = Nothing, Optional ByVal bstrMergeID As Object = Nothing,
                            Optional ByVal bstrMergeClass As Object = Nothing, Optional ByVal nMergePosition As Object = Nothing) As Window
            ' nFlags, bstrMergeID, bstrMergeClass and nMergePosition are ignored in this stub, and
            ' omitted position or size arguments reach SetWindowRect as 0 through CInt. Visio uses
            ' the flags and merge arguments to place and dock the new window.
            Dim win As New Window(_app, _parent.Document, Nothing, CType(CInt(nType), VisWinTypes), bstrCaption)
            win.ParentWindow = _parent
            win.SetWindowRect(CInt(nLeft), CInt(nTop), CInt(nWidth), CInt(nHeight))
            List.Add(win)
            _app.Windows.Open(win)
            Return win
        End Function

        Friend Sub Open(ByVal win As Window)
            If _parent Is Nothing AndAlso win.ParentWindow Is Nothing Then List.Add(win)
            _app.Fire(Sub() RaiseEvent WindowOpened(win))
        End Sub

        Friend Sub OnActivated(ByVal win As Window)
            RaiseEvent WindowActivated(win)
        End Sub

        Friend Sub OnClosing(ByVal win As Window)
            RaiseEvent BeforeWindowClosed(win)
            If _parent Is Nothing AndAlso win.ParentWindow Is Nothing Then List.Remove(win)
        End Sub
    End Class

    Public Class Window
        Public Event BeforeWindowClosed(ByVal Window As Window)

        Private ReadOnly _app As Application
        Private ReadOnly _doc As Document
        Private ReadOnly _page As Page
        Private ReadOnly _type As VisWinTypes
        Private ReadOnly _windows As Windows
        Private ReadOnly _selected As New List(Of Shape)
        Private _visible As Boolean = True
        ''' <summary>
        ''' The rectangle is only what SetWindowRect stored, starting at 800 by 600 at the origin.
        ''' Visio reports the window's actual position and size.
        ''' </summary>
        Private _rect As Integer() = {0, 0, 800, 600}

        Public Property Caption As String
        Public Property ParentWindow As Window
        Public Property ID As Integer = -1
        ''' <summary>A drawing window's built-in Custom Properties window, open or closed.</summary>
        Friend ReadOnly CustomProperties As Window

        Friend Sub New(ByVal app As Application, ByVal doc As Document, ByVal page As Page, ByVal type As VisWinTypes, ByVal caption As String)
            _app = app
            _doc = doc
            _page = page
            _type = type
            Me.Caption = caption
            _windows = New Windows(app, Me)
            If type = VisWinTypes.visDrawing Then
                ' Every drawing window has the built-in Custom Properties window.
                CustomProperties = New Window(app, doc, Nothing, VisWinTypes.visAnchorBarBuiltIn, "Custom Properties")
                CustomProperties.ID = 1658
                CustomProperties.ParentWindow = Me
                _windows.List.Add(CustomProperties)
            End If
        End Sub

        Public ReadOnly Property Application As Application
            Get
                Return _app
            End Get
        End Property

        Public ReadOnly Property Type As VisWinTypes
            Get
                Return _type
            End Get
        End Property

        Public ReadOnly Property SubType As VisWinTypes
            Get
                If _type = VisWinTypes.visDrawing Then Return VisWinTypes.visPageWin
                Return _type
            End Get
        End Property

        Public ReadOnly Property Document As Document
            Get
                Return _doc
            End Get
        End Property

        Public ReadOnly Property Page As Page
            Get
                Return _page
            End Get
        End Property

        Public ReadOnly Property Windows As Windows
            Get
                Return _windows
            End Get
        End Property

        ''' <summary>Showing a closed window opens it again.</summary>
        Public Property Visible As Boolean
            Get
                Return _visible
            End Get
            Set(ByVal value As Boolean)
                Dim opening As Boolean = value AndAlso Not _visible
                _visible = value
                _showContent()
                If opening Then _app.Windows.Open(Me)
                _app.OnChanged()
            End Set
        End Property

        ''' <summary>
        ''' Always 0 in this stub, where Visio gives the window's Win32 handle.
        ''' </summary>
        Public ReadOnly Property WindowHandle32 As Integer
            Get
                Return 0
            End Get
        End Property

        ''' <summary>A copy of the shapes selected in this window.</summary>
        Public Property Selection As Selection
            Get
                Dim sel As New Selection(_page)
                For Each shp As Shape In _selected
                    If Not shp.Deleted Then sel.Select(shp, VisSelectArgs.visSelect)
                Next
                Return sel
            End Get
            Set(ByVal value As Selection)
                For Each shp As Shape In value
                    Me.Select(shp, VisSelectArgs.visSelect)
                Next
            End Set
        End Property

        Public Sub [Select](ByVal SheetObject As Shape, ByVal SelectAction As Short)
            If SelectAction = VisSelectArgs.visDeselect Then
                _selected.Remove(SheetObject)
            ElseIf Not _selected.Contains(SheetObject) Then
                _selected.Add(SheetObject)
            End If
            _app.OnChanged()
        End Sub

        Public Sub DeselectAll()
            _selected.Clear()
            _app.OnChanged()
        End Sub

        ''' <summary>A closed window leaves its parent's windows; a built-in one comes back with its command.</summary>
        Public Sub Close()
            RaiseEvent BeforeWindowClosed(Me)
            _app.Fire(Sub() _app.Windows.OnClosing(Me))
            _visible = False
            _showContent()
            If ParentWindow IsNot Nothing Then ParentWindow.Windows.List.Remove(Me)
            _app.OnChanged()
        End Sub

        ''' <summary>An add-on's anchor bar shows the form put in it, the one of the bar's caption.</summary>
        Private Sub _showContent()
            If _type <> VisWinTypes.visAnchorBarAddon Then Exit Sub
            For Each f As System.Windows.Forms.Form In New ArrayList(System.Windows.Forms.Application.OpenForms)
                If f.Text = Caption Then f.Visible = _visible
            Next
        End Sub

        Public Sub GetWindowRect(ByRef pnLeft As Integer, ByRef pnTop As Integer, ByRef pnWidth As Integer, ByRef pnHeight As Integer)
            pnLeft = _rect(0) : pnTop = _rect(1) : pnWidth = _rect(2) : pnHeight = _rect(3)
        End Sub

        Public Sub SetWindowRect(ByVal nLeft As Integer, ByVal nTop As Integer, ByVal nWidth As Integer, ByVal nHeight As Integer)
            ' Only stores the rectangle for GetWindowRect, and no window moves or resizes, unlike
            ' Visio.
            _rect = New Integer() {nLeft, nTop, nWidth, nHeight}
        End Sub
    End Class
End Namespace
