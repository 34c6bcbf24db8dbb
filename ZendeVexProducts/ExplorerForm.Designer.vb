Partial Class ExplorerForm
    Inherits System.Windows.Forms.Form

#Region "Dispose pattern implementation"

    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If components IsNot Nothing Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

#End Region

#Region " Windows Form Designer generated code "

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents uxPanelTop As System.Windows.Forms.Panel
    Friend WithEvents uxPanelMiddle As System.Windows.Forms.Panel
    Friend WithEvents uxLblQuickLink As System.Windows.Forms.LinkLabel
    Friend WithEvents uxToolTip As System.Windows.Forms.ToolTip
    Friend WithEvents uxMnuRightClick As System.Windows.Forms.ContextMenu
    Friend WithEvents uxMniExpand1 As System.Windows.Forms.MenuItem
    Friend WithEvents uxMniExpand2 As System.Windows.Forms.MenuItem
    Friend WithEvents uxMniExpand3 As System.Windows.Forms.MenuItem
    Friend WithEvents uxMniCollapseAll As System.Windows.Forms.MenuItem

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Me.uxMnuRightClick = New System.Windows.Forms.ContextMenu
        Me.uxMniExpand1 = New System.Windows.Forms.MenuItem
        Me.uxMniExpand2 = New System.Windows.Forms.MenuItem
        Me.uxMniExpand3 = New System.Windows.Forms.MenuItem
        Me.uxMniCollapseAll = New System.Windows.Forms.MenuItem
        Me.uxPanelTop = New System.Windows.Forms.Panel
        Me.uxLblQuickLink = New System.Windows.Forms.LinkLabel
        Me.uxPanelMiddle = New System.Windows.Forms.Panel
        Me.uxToolTip = New System.Windows.Forms.ToolTip(Me.components)
        Me.uxPanelTop.SuspendLayout()
        Me.SuspendLayout()
        '
        'uxMnuRightClick
        '
        Me.uxMnuRightClick.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.uxMniExpand1, Me.uxMniExpand2, Me.uxMniExpand3, Me.uxMniCollapseAll})
        '
        'uxMniExpand1
        '
        Me.uxMniExpand1.Index = 0
        Me.uxMniExpand1.Text = "Ex1"
        '
        'uxMniExpand2
        '
        Me.uxMniExpand2.Index = 1
        Me.uxMniExpand2.Text = "Ex2"
        '
        'uxMniExpand3
        '
        Me.uxMniExpand3.Index = 2
        Me.uxMniExpand3.Text = "Ex3"
        '
        'uxMniCollapseAll
        '
        Me.uxMniCollapseAll.Index = 3
        Me.uxMniCollapseAll.Text = "CollapseAll"
        '
        'uxPanelTop
        '
        Me.uxPanelTop.Controls.Add(Me.uxLblQuickLink)
        Me.uxPanelTop.Dock = System.Windows.Forms.DockStyle.Top
        Me.uxPanelTop.Location = New System.Drawing.Point(0, 0)
        Me.uxPanelTop.Name = "uxPanelTop"
        Me.uxPanelTop.Size = New System.Drawing.Size(208, 37)
        Me.uxPanelTop.TabIndex = 1
        '
        'uxLblQuickLink
        '
        Me.uxLblQuickLink.Dock = System.Windows.Forms.DockStyle.Fill
        Me.uxLblQuickLink.LinkArea = New System.Windows.Forms.LinkArea(0, 13)
        Me.uxLblQuickLink.Location = New System.Drawing.Point(0, 0)
        Me.uxLblQuickLink.Name = "uxLblQuickLink"
        Me.uxLblQuickLink.Size = New System.Drawing.Size(208, 37)
        Me.uxLblQuickLink.TabIndex = 2
        Me.uxLblQuickLink.TabStop = True
        Me.uxLblQuickLink.Text = "uxLblQuickLink"
        Me.uxLblQuickLink.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.uxLblQuickLink.UseCompatibleTextRendering = True
        '
        'uxPanelMiddle
        '
        Me.uxPanelMiddle.Dock = System.Windows.Forms.DockStyle.Fill
        Me.uxPanelMiddle.Location = New System.Drawing.Point(0, 37)
        Me.uxPanelMiddle.Name = "uxPanelMiddle"
        Me.uxPanelMiddle.Size = New System.Drawing.Size(208, 222)
        Me.uxPanelMiddle.TabIndex = 1
        '
        'ExplorerForm
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(6, 15)
        Me.ClientSize = New System.Drawing.Size(208, 259)
        Me.Controls.Add(Me.uxPanelMiddle)
        Me.Controls.Add(Me.uxPanelTop)
        Me.Name = "ExplorerForm"
        Me.Text = "AD Explorer"
        Me.uxPanelTop.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

#End Region

End Class
