' Serves as the Visio COM add-in entry point. When Visio loads the add-in, OnConnection keeps the
' host application and add-in object, then hands the application to a SolutionInitializer, which
' watches documents for the solution markers. Any exception while building that initializer is
' written to LogFile rather than passed to the host. The other IDTExtensibility2 callbacks do
' nothing, so no cleanup runs on disconnection.
Imports System.Runtime.InteropServices
Imports Extensibility
Imports Microsoft.Office.Interop
Imports VI = Microsoft.Office.Interop.Visio

<ProgId("NetDocAd.Connect"), _
 Guid("6FB01C1D-51BB-4c9c-973E-3EC2E9FCECD7")> _
Public Class Connect : Implements IDTExtensibility2

    Dim _visApp As VI.Application
    Dim addInInstance As Object ' The instance of this add-in.
    ''' <summary>
    ''' Holding the initializer in a field keeps it, and its WithEvents handlers, reachable for the
    ''' add-in's lifetime.
    ''' </summary>
    Dim _solInit As SolutionInitializer

    Public Sub OnAddInsUpdate(ByRef custom As System.Array) Implements Extensibility.IDTExtensibility2.OnAddInsUpdate

    End Sub

    Public Sub OnBeginShutdown(ByRef custom As System.Array) Implements Extensibility.IDTExtensibility2.OnBeginShutdown

    End Sub

    Public Sub OnConnection(ByVal application As Object, ByVal connectMode As Extensibility.ext_ConnectMode, ByVal addInInst As Object, ByRef custom As System.Array) Implements Extensibility.IDTExtensibility2.OnConnection
        ' The cast sits outside the Try, so a host that is not a Visio application makes this
        ' throw to the caller.
        _visApp = CType(application, VI.Application)
        addInInstance = addInInst
        Try
            _solInit = New SolutionInitializer(_visApp)
        Catch ex As Exception
            LogFile.AddError(ex.Message, System.Reflection.MethodBase.GetCurrentMethod.Name, Nothing)
        End Try
    End Sub

    Public Sub OnDisconnection(ByVal RemoveMode As Extensibility.ext_DisconnectMode, ByRef custom As System.Array) Implements Extensibility.IDTExtensibility2.OnDisconnection

    End Sub

    Public Sub OnStartupComplete(ByRef custom As System.Array) Implements Extensibility.IDTExtensibility2.OnStartupComplete

    End Sub
End Class

#Region "Public Class ComAddinStrings"

Public Class ComAddinStrings

End Class

#End Region
