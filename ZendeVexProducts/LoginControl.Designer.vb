Partial Class LoginControl
    Inherits System.Windows.Forms.UserControl

    'ControlLogin overrides dispose to clean up the component list.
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

    Friend WithEvents uxLblUser As System.Windows.Forms.Label
    Friend WithEvents uxTxtUser As System.Windows.Forms.TextBox
    Friend WithEvents uxLblDomain As System.Windows.Forms.Label
    Friend WithEvents uxLblPass As System.Windows.Forms.Label
    Friend WithEvents uxTxtPass As System.Windows.Forms.TextBox
    Friend WithEvents uxOK As System.Windows.Forms.Button
    Friend WithEvents uxCancel As System.Windows.Forms.Button
    Friend WithEvents uxCmbDomain As System.Windows.Forms.ComboBox
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.uxOK = New System.Windows.Forms.Button
        Me.uxCancel = New System.Windows.Forms.Button
        Me.uxLblUser = New System.Windows.Forms.Label
        Me.uxTxtUser = New System.Windows.Forms.TextBox
        Me.uxLblDomain = New System.Windows.Forms.Label
        Me.uxLblPass = New System.Windows.Forms.Label
        Me.uxTxtPass = New System.Windows.Forms.TextBox
        Me.uxCmbDomain = New System.Windows.Forms.ComboBox
        Me.SuspendLayout()
        '
        'uxOK
        '
        Me.uxOK.Anchor = System.Windows.Forms.AnchorStyles.Bottom
        Me.uxOK.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.uxOK.Location = New System.Drawing.Point(4, 152)
        Me.uxOK.Name = "uxOK"
        Me.uxOK.Size = New System.Drawing.Size(72, 24)
        Me.uxOK.TabIndex = 3
        Me.uxOK.Text = "OK"
        '
        'uxCancel
        '
        Me.uxCancel.Anchor = System.Windows.Forms.AnchorStyles.Bottom
        Me.uxCancel.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.uxCancel.Location = New System.Drawing.Point(88, 152)
        Me.uxCancel.Name = "uxCancel"
        Me.uxCancel.Size = New System.Drawing.Size(72, 24)
        Me.uxCancel.TabIndex = 4
        Me.uxCancel.Text = "Cancel"
        '
        'uxLblUser
        '
        Me.uxLblUser.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.uxLblUser.Location = New System.Drawing.Point(4, 52)
        Me.uxLblUser.Name = "uxLblUser"
        Me.uxLblUser.Size = New System.Drawing.Size(160, 16)
        Me.uxLblUser.TabIndex = 1
        Me.uxLblUser.Text = "User"
        '
        'uxTxtUser
        '
        Me.uxTxtUser.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.uxTxtUser.Location = New System.Drawing.Point(4, 68)
        Me.uxTxtUser.Name = "uxTxtUser"
        Me.uxTxtUser.Size = New System.Drawing.Size(160, 20)
        Me.uxTxtUser.TabIndex = 1
        Me.uxTxtUser.Text = ""
        '
        'uxLblDomain
        '
        Me.uxLblDomain.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.uxLblDomain.Location = New System.Drawing.Point(4, 4)
        Me.uxLblDomain.Name = "uxLblDomain"
        Me.uxLblDomain.Size = New System.Drawing.Size(160, 16)
        Me.uxLblDomain.TabIndex = 1
        Me.uxLblDomain.Text = "Domain"
        '
        'uxLblPass
        '
        Me.uxLblPass.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.uxLblPass.Location = New System.Drawing.Point(4, 100)
        Me.uxLblPass.Name = "uxLblPass"
        Me.uxLblPass.Size = New System.Drawing.Size(160, 16)
        Me.uxLblPass.TabIndex = 1
        Me.uxLblPass.Text = "&Password"
        '
        'uxTxtPass
        '
        Me.uxTxtPass.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.uxTxtPass.Location = New System.Drawing.Point(4, 116)
        Me.uxTxtPass.Name = "uxTxtPass"
        Me.uxTxtPass.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.uxTxtPass.Size = New System.Drawing.Size(160, 20)
        Me.uxTxtPass.TabIndex = 2
        Me.uxTxtPass.Text = ""
        '
        'uxCmbDomain
        '
        Me.uxCmbDomain.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.uxCmbDomain.Location = New System.Drawing.Point(4, 20)
        Me.uxCmbDomain.Name = "uxCmbDomain"
        Me.uxCmbDomain.Size = New System.Drawing.Size(160, 21)
        Me.uxCmbDomain.TabIndex = 0
        '
        'LoginControl
        '
        Me.Controls.Add(Me.uxCmbDomain)
        Me.Controls.Add(Me.uxTxtUser)
        Me.Controls.Add(Me.uxLblUser)
        Me.Controls.Add(Me.uxOK)
        Me.Controls.Add(Me.uxCancel)
        Me.Controls.Add(Me.uxLblDomain)
        Me.Controls.Add(Me.uxLblPass)
        Me.Controls.Add(Me.uxTxtPass)
        Me.Name = "LoginControl"
        Me.Size = New System.Drawing.Size(168, 184)
        Me.ResumeLayout(False)

    End Sub

End Class
