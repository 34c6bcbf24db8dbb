' The start, standing in for Visio 2003's part in loading the add-in: it starts the Visio stand-in,
' creates the add-in by its ProgId and connects it, opens the NetDoc AD drawing (or the drawing
' named by the argument) and shows the application window until it is closed.
Imports Extensibility
Imports Microsoft.Office.Interop

Module Program
    <STAThread>
    Sub Main(ByVal args As String())
        System.Windows.Forms.Application.EnableVisualStyles()
        Dim visApp As New Visio.Application
        Dim addIn As IDTExtensibility2 = CType(CreateObject("NetDocAD.Connect"), IDTExtensibility2)
        Dim custom As Array = New Object() {}
        addIn.OnConnection(visApp, ext_ConnectMode.ext_cm_Startup, addIn, custom)
        addIn.OnStartupComplete(custom)

        Dim drawing As String = IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "NetDocAD.vdx")
        If args.Length > 0 Then drawing = args(0)
        visApp.Documents.Open(drawing)
        visApp.Run()

        addIn.OnBeginShutdown(custom)
        addIn.OnDisconnection(ext_DisconnectMode.ext_dm_HostShutdown, custom)
    End Sub
End Module
