Partial Class LicenseControl
    Inherits System.Windows.Forms.UserControl

#Region " Windows Form Designer generated code "

    'UserControl overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    Friend WithEvents uxGetLicense As System.Windows.Forms.Button
    Friend WithEvents uxDemoMode As System.Windows.Forms.Button
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.uxGetLicense = New System.Windows.Forms.Button()
        Me.uxDemoMode = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'uxGetLicense
        '
        Me.uxGetLicense.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.uxGetLicense.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.uxGetLicense.Location = New System.Drawing.Point(8, 8)
        Me.uxGetLicense.Name = "uxGetLicense"
        Me.uxGetLicense.Size = New System.Drawing.Size(136, 23)
        Me.uxGetLicense.TabIndex = 0
        Me.uxGetLicense.Text = "Obtain License"
        '
        'uxDemoMode
        '
        Me.uxDemoMode.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.uxDemoMode.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.uxDemoMode.Location = New System.Drawing.Point(8, 40)
        Me.uxDemoMode.Name = "uxDemoMode"
        Me.uxDemoMode.Size = New System.Drawing.Size(136, 23)
        Me.uxDemoMode.TabIndex = 0
        Me.uxDemoMode.Text = _res_DemoMode
        '
        'LicenseControl
        '
        Me.Controls.Add(Me.uxGetLicense)
        Me.Controls.Add(Me.uxDemoMode)
        Me.Name = "LicenseControl"
        Me.ResumeLayout(False)

    End Sub

#End Region

End Class
