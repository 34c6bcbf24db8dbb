Partial Class AboutBox

    Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents uxLnkSupportWeb As System.Windows.Forms.LinkLabel
    Friend WithEvents uxLnkSupportEmail As System.Windows.Forms.LinkLabel
    Friend WithEvents uxLblCopyright As System.Windows.Forms.Label
    Friend WithEvents uxCmdOk As System.Windows.Forms.Button
    Friend WithEvents uxCmdViewLog As System.Windows.Forms.Button
    Friend WithEvents uxCmdClearLog As System.Windows.Forms.Button
    Friend WithEvents uxLnkComments As System.Windows.Forms.LinkLabel
    Friend WithEvents uxCmdUpdateLic As System.Windows.Forms.Button

    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(AboutBox))
        Me.PictureBox1 = New System.Windows.Forms.PictureBox
        Me.uxLnkSupportWeb = New System.Windows.Forms.LinkLabel
        Me.uxLnkSupportEmail = New System.Windows.Forms.LinkLabel
        Me.uxCmdOk = New System.Windows.Forms.Button
        Me.uxLblCopyright = New System.Windows.Forms.Label
        Me.uxCmdViewLog = New System.Windows.Forms.Button
        Me.uxCmdClearLog = New System.Windows.Forms.Button
        Me.uxLnkComments = New System.Windows.Forms.LinkLabel
        Me.uxCmdUpdateLic = New System.Windows.Forms.Button
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'PictureBox1
        '
        Me.PictureBox1.Image = CType(resources.GetObject("PictureBox1.Image"), System.Drawing.Image)
        Me.PictureBox1.Location = New System.Drawing.Point(10, 9)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(120, 360)
        Me.PictureBox1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.PictureBox1.TabIndex = 1
        Me.PictureBox1.TabStop = False
        '
        'uxLnkSupportWeb
        '
        Me.uxLnkSupportWeb.LinkArea = New System.Windows.Forms.LinkArea(27, 44)
        Me.uxLnkSupportWeb.Location = New System.Drawing.Point(163, 83)
        Me.uxLnkSupportWeb.Name = "uxLnkSupportWeb"
        Me.uxLnkSupportWeb.Size = New System.Drawing.Size(374, 19)
        Me.uxLnkSupportWeb.TabIndex = 2
        Me.uxLnkSupportWeb.TabStop = True
        Me.uxLnkSupportWeb.Text = "For support, please visit: www.vendor.example"
        Me.uxLnkSupportWeb.UseCompatibleTextRendering = True
        '
        'uxLnkSupportEmail
        '
        Me.uxLnkSupportEmail.LinkArea = New System.Windows.Forms.LinkArea(12, 33)
        Me.uxLnkSupportEmail.Location = New System.Drawing.Point(163, 102)
        Me.uxLnkSupportEmail.Name = "uxLnkSupportEmail"
        Me.uxLnkSupportEmail.Size = New System.Drawing.Size(374, 27)
        Me.uxLnkSupportEmail.TabIndex = 2
        Me.uxLnkSupportEmail.TabStop = True
        Me.uxLnkSupportEmail.Text = "or contact: support@vendor.example"
        Me.uxLnkSupportEmail.UseCompatibleTextRendering = True
        '
        'uxCmdOk
        '
        Me.uxCmdOk.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.uxCmdOk.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.uxCmdOk.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.uxCmdOk.Location = New System.Drawing.Point(304, 339)
        Me.uxCmdOk.Name = "uxCmdOk"
        Me.uxCmdOk.Size = New System.Drawing.Size(154, 28)
        Me.uxCmdOk.TabIndex = 3
        Me.uxCmdOk.Text = "OK"
        '
        'uxLblCopyright
        '
        Me.uxLblCopyright.Location = New System.Drawing.Point(163, 18)
        Me.uxLblCopyright.Name = "uxLblCopyright"
        Me.uxLblCopyright.Size = New System.Drawing.Size(295, 31)
        Me.uxLblCopyright.TabIndex = 0
        Me.uxLblCopyright.Text = "NetDoc AD 2.1.3, © 2006 by ZendeVex e.K.."
        '
        'uxCmdViewLog
        '
        Me.uxCmdViewLog.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.uxCmdViewLog.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.uxCmdViewLog.Location = New System.Drawing.Point(304, 256)
        Me.uxCmdViewLog.Name = "uxCmdViewLog"
        Me.uxCmdViewLog.Size = New System.Drawing.Size(154, 28)
        Me.uxCmdViewLog.TabIndex = 3
        Me.uxCmdViewLog.Text = "View Log File..."
        '
        'uxCmdClearLog
        '
        Me.uxCmdClearLog.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.uxCmdClearLog.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.uxCmdClearLog.Location = New System.Drawing.Point(304, 293)
        Me.uxCmdClearLog.Name = "uxCmdClearLog"
        Me.uxCmdClearLog.Size = New System.Drawing.Size(154, 27)
        Me.uxCmdClearLog.TabIndex = 3
        Me.uxCmdClearLog.Text = "Clear Log File"
        '
        'uxLnkComments
        '
        Me.uxLnkComments.LinkArea = New System.Windows.Forms.LinkArea(42, 64)
        Me.uxLnkComments.Location = New System.Drawing.Point(163, 157)
        Me.uxLnkComments.Name = "uxLnkComments"
        Me.uxLnkComments.Size = New System.Drawing.Size(374, 55)
        Me.uxLnkComments.TabIndex = 2
        Me.uxLnkComments.TabStop = True
        Me.uxLnkComments.Text = "For comments, ideas, and feature requests: support@vendor.example"
        Me.uxLnkComments.UseCompatibleTextRendering = True
        '
        'uxCmdUpdateLic
        '
        Me.uxCmdUpdateLic.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.uxCmdUpdateLic.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.uxCmdUpdateLic.Location = New System.Drawing.Point(304, 211)
        Me.uxCmdUpdateLic.Name = "uxCmdUpdateLic"
        Me.uxCmdUpdateLic.Size = New System.Drawing.Size(154, 27)
        Me.uxCmdUpdateLic.TabIndex = 3
        Me.uxCmdUpdateLic.Text = "Update license file..."
        '
        'AboutBox
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(6, 15)
        Me.ClientSize = New System.Drawing.Size(468, 376)
        Me.ControlBox = False
        Me.Controls.Add(Me.uxCmdOk)
        Me.Controls.Add(Me.uxLnkSupportWeb)
        Me.Controls.Add(Me.PictureBox1)
        Me.Controls.Add(Me.uxLnkSupportEmail)
        Me.Controls.Add(Me.uxLblCopyright)
        Me.Controls.Add(Me.uxCmdViewLog)
        Me.Controls.Add(Me.uxCmdClearLog)
        Me.Controls.Add(Me.uxLnkComments)
        Me.Controls.Add(Me.uxCmdUpdateLic)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Name = "AboutBox"
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "About ZendeVex NetDoc AD"
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

#End Region

End Class
