Partial Class LoginPopup
    Inherits System.Windows.Forms.Form

	'Form overrides dispose to clean up the component list.
	Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
		If disposing Then
			If Not components Is Nothing Then
				components.Dispose()
			End If
		End If
		MyBase.Dispose(disposing)
	End Sub

	'Required by the Windows Form Designer
	Private components As System.ComponentModel.IContainer

	Friend WithEvents uxPnlMiddle As System.Windows.Forms.Panel
	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.  
	'Do not modify it using the code editor.
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.uxPnlMiddle = New System.Windows.Forms.Panel
        Me.SuspendLayout()
        '
        'uxPnlMiddle
        '
        Me.uxPnlMiddle.Location = New System.Drawing.Point(8, 8)
        Me.uxPnlMiddle.Name = "uxPnlMiddle"
        Me.uxPnlMiddle.Size = New System.Drawing.Size(216, 192)
        Me.uxPnlMiddle.TabIndex = 0
        '
        'LoginPopup
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(234, 211)
        Me.ControlBox = False
        Me.Controls.Add(Me.uxPnlMiddle)
        Me.Name = "LoginPopup"
        Me.Text = "LoginPopup"
        Me.ResumeLayout(False)

    End Sub

End Class
