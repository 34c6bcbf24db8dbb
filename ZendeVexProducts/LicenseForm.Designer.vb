Partial Class LicenseForm
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents lblDomain As System.Windows.Forms.Label
    Friend WithEvents cmdOK As System.Windows.Forms.Button
    Friend WithEvents lblDomainLabel As System.Windows.Forms.Label
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents lblRequestLable As System.Windows.Forms.Label
    Friend WithEvents lnkRequest As System.Windows.Forms.LinkLabel
    Friend WithEvents lblMachineLabel As System.Windows.Forms.Label
    Friend WithEvents lblMachine As System.Windows.Forms.Label
    Friend WithEvents cmdBrowse As System.Windows.Forms.Button
    Friend WithEvents lblLocateLicFile As System.Windows.Forms.Label
    Friend WithEvents lblLicMessage As System.Windows.Forms.Label

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.lblDomainLabel = New System.Windows.Forms.Label
        Me.lblDomain = New System.Windows.Forms.Label
        Me.cmdOK = New System.Windows.Forms.Button
        Me.cmdCancel = New System.Windows.Forms.Button
        Me.lblMachineLabel = New System.Windows.Forms.Label
        Me.lblMachine = New System.Windows.Forms.Label
        Me.lblRequestLable = New System.Windows.Forms.Label
        Me.lnkRequest = New System.Windows.Forms.LinkLabel
        Me.lblLocateLicFile = New System.Windows.Forms.Label
        Me.cmdBrowse = New System.Windows.Forms.Button
        Me.lblLicMessage = New System.Windows.Forms.Label
        Me.SuspendLayout()
        '
        'lblDomainLabel
        '
        Me.lblDomainLabel.Location = New System.Drawing.Point(19, 18)
        Me.lblDomainLabel.Name = "lblDomainLabel"
        Me.lblDomainLabel.Size = New System.Drawing.Size(106, 19)
        Me.lblDomainLabel.TabIndex = 0
        Me.lblDomainLabel.Text = "Domain:"
        Me.lblDomainLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblDomain
        '
        Me.lblDomain.Location = New System.Drawing.Point(134, 18)
        Me.lblDomain.Name = "lblDomain"
        Me.lblDomain.Size = New System.Drawing.Size(240, 19)
        Me.lblDomain.TabIndex = 1
        Me.lblDomain.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'cmdOK
        '
        Me.cmdOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdOK.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdOK.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.cmdOK.Location = New System.Drawing.Point(205, 234)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.Size = New System.Drawing.Size(105, 28)
        Me.cmdOK.TabIndex = 4
        Me.cmdOK.Text = "OK"
        '
        'cmdCancel
        '
        Me.cmdCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.cmdCancel.Location = New System.Drawing.Point(90, 234)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(105, 28)
        Me.cmdCancel.TabIndex = 4
        Me.cmdCancel.Text = "Cancel"
        '
        'lblMachineLabel
        '
        Me.lblMachineLabel.Location = New System.Drawing.Point(19, 46)
        Me.lblMachineLabel.Name = "lblMachineLabel"
        Me.lblMachineLabel.Size = New System.Drawing.Size(106, 19)
        Me.lblMachineLabel.TabIndex = 0
        Me.lblMachineLabel.Text = "Machine:"
        Me.lblMachineLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblMachine
        '
        Me.lblMachine.Location = New System.Drawing.Point(134, 46)
        Me.lblMachine.Name = "lblMachine"
        Me.lblMachine.Size = New System.Drawing.Size(240, 19)
        Me.lblMachine.TabIndex = 1
        Me.lblMachine.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblRequestLable
        '
        Me.lblRequestLable.Location = New System.Drawing.Point(19, 166)
        Me.lblRequestLable.Name = "lblRequestLable"
        Me.lblRequestLable.Size = New System.Drawing.Size(173, 19)
        Me.lblRequestLable.TabIndex = 0
        Me.lblRequestLable.Text = "Request a license key file:"
        Me.lblRequestLable.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lnkRequest
        '
        Me.lnkRequest.Location = New System.Drawing.Point(192, 166)
        Me.lnkRequest.Name = "lnkRequest"
        Me.lnkRequest.Size = New System.Drawing.Size(182, 28)
        Me.lnkRequest.TabIndex = 5
        Me.lnkRequest.TabStop = True
        Me.lnkRequest.Text = "support@vendor.example"
        '
        'lblLocateLicFile
        '
        Me.lblLocateLicFile.Location = New System.Drawing.Point(19, 212)
        Me.lblLocateLicFile.Name = "lblLocateLicFile"
        Me.lblLocateLicFile.Size = New System.Drawing.Size(173, 19)
        Me.lblLocateLicFile.TabIndex = 0
        Me.lblLocateLicFile.Text = "Locate license key file:"
        Me.lblLocateLicFile.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'cmdBrowse
        '
        Me.cmdBrowse.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdBrowse.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.cmdBrowse.Location = New System.Drawing.Point(128, 203)
        Me.cmdBrowse.Name = "cmdBrowse"
        Me.cmdBrowse.Size = New System.Drawing.Size(182, 28)
        Me.cmdBrowse.TabIndex = 4
        Me.cmdBrowse.Text = "Browse..."
        '
        'lblLicMessage
        '
        Me.lblLicMessage.Location = New System.Drawing.Point(19, 83)
        Me.lblLicMessage.Name = "lblLicMessage"
        Me.lblLicMessage.Size = New System.Drawing.Size(355, 65)
        Me.lblLicMessage.TabIndex = 1
        Me.lblLicMessage.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'LicenseForm
        '
        Me.AcceptButton = Me.cmdOK
        Me.AutoScaleBaseSize = New System.Drawing.Size(6, 15)
        Me.CancelButton = Me.cmdCancel
        Me.ClientSize = New System.Drawing.Size(322, 279)
        Me.ControlBox = False
        Me.Controls.Add(Me.lnkRequest)
        Me.Controls.Add(Me.cmdOK)
        Me.Controls.Add(Me.lblDomain)
        Me.Controls.Add(Me.lblDomainLabel)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.lblMachineLabel)
        Me.Controls.Add(Me.lblMachine)
        Me.Controls.Add(Me.lblRequestLable)
        Me.Controls.Add(Me.lblLocateLicFile)
        Me.Controls.Add(Me.cmdBrowse)
        Me.Controls.Add(Me.lblLicMessage)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Name = "LicenseForm"
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "License"
        Me.ResumeLayout(False)

    End Sub

End Class
