''' <summary>
''' Lets the user obtain a license or choose demo mode, filling the parent panel it adds itself to
''' in its constructor. The license button opens a modal LicenseForm for the license passed in,
''' while the demo button sets the flag on App.NdadLicense instead.
''' </summary>
Public Class LicenseControl

#Region "Constants"
    Private Const _res_License As String = "Obtain License..."
    Private Const _res_DemoMode As String = "Run in Demo Mode"
#End Region

#Region "Module data"
    Private m_lic As License

#End Region

#Region "Classes/Prop/Methods"

    ''' <summary>
    ''' The control attaches itself to parentPanel and fill-docks, so callers only need to construct
    ''' it.
    ''' </summary>
    Public Sub New(ByVal parentPanel As Panel, ByRef lic As License)
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        m_lic = lic


        parentPanel.Controls.Add(Me)
        Me.Dock = DockStyle.Fill

    End Sub

#End Region

    ''' <summary>
    ''' Makes the panel visible again and gives it focus.
    ''' </summary>
    Public Sub DoLicense()
        Me.Visible = True
        Me.Focus()
    End Sub

    Private Sub _setUiStrings()
        Me.uxGetLicense.Text = _res_License
        Me.uxDemoMode.Text = _res_DemoMode
    End Sub

    Private Sub LicenseControl_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        _setUiStrings()
    End Sub

    Private Sub uxGetLicense_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles uxGetLicense.Click
        Try

            'Add licensing form
            Dim f As New LicenseForm(m_lic)
            ' The modal form is disposed after it closes, and any exception is logged.
            f.ShowDialog()

            f.Dispose()
        Catch ex As Exception
            LogFile.AddError(ex.Message, System.Reflection.MethodBase.GetCurrentMethod.Name(), Nothing)
        End Try
    End Sub

    Private Sub uxDemoMode_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles uxDemoMode.Click
        ' Sets the flag on the application-wide license, not on the m_lic passed in.
        App.NdadLicense.IsDemoMode = True
    End Sub

End Class
