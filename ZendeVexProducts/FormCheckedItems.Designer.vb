<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FormCheckedItems
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub
    Friend WithEvents uxCmdAll As System.Windows.Forms.Button
    Friend WithEvents uxCmdNone As System.Windows.Forms.Button
    Friend WithEvents uxCmdOk As System.Windows.Forms.Button
    Friend WithEvents uxCmdCancel As System.Windows.Forms.Button
    Friend WithEvents uxLstView As System.Windows.Forms.ListView
    Friend WithEvents colCheck As System.Windows.Forms.ColumnHeader
    Friend WithEvents colItemName As System.Windows.Forms.ColumnHeader
    Friend WithEvents colItemValue As System.Windows.Forms.ColumnHeader

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.uxCmdAll = New System.Windows.Forms.Button
        Me.uxCmdNone = New System.Windows.Forms.Button
        Me.uxCmdOk = New System.Windows.Forms.Button
        Me.uxCmdCancel = New System.Windows.Forms.Button
        Me.uxLstView = New System.Windows.Forms.ListView
        Me.colCheck = New System.Windows.Forms.ColumnHeader
        Me.colItemName = New System.Windows.Forms.ColumnHeader
        Me.colItemValue = New System.Windows.Forms.ColumnHeader
        Me.SuspendLayout()
        '
        'uxCmdAll
        '
        Me.uxCmdAll.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.uxCmdAll.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.uxCmdAll.Location = New System.Drawing.Point(8, 368)
        Me.uxCmdAll.Name = "uxCmdAll"
        Me.uxCmdAll.Size = New System.Drawing.Size(120, 23)
        Me.uxCmdAll.TabIndex = 1
        Me.uxCmdAll.Text = "All"
        '
        'uxCmdNone
        '
        Me.uxCmdNone.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.uxCmdNone.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.uxCmdNone.Location = New System.Drawing.Point(8, 392)
        Me.uxCmdNone.Name = "uxCmdNone"
        Me.uxCmdNone.Size = New System.Drawing.Size(120, 23)
        Me.uxCmdNone.TabIndex = 1
        Me.uxCmdNone.Text = "None"
        '
        'uxCmdOk
        '
        Me.uxCmdOk.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.uxCmdOk.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.uxCmdOk.Location = New System.Drawing.Point(296, 368)
        Me.uxCmdOk.Name = "uxCmdOk"
        Me.uxCmdOk.Size = New System.Drawing.Size(104, 23)
        Me.uxCmdOk.TabIndex = 2
        Me.uxCmdOk.Text = "OK"
        '
        'uxCmdCancel
        '
        Me.uxCmdCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.uxCmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.uxCmdCancel.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.uxCmdCancel.Location = New System.Drawing.Point(296, 392)
        Me.uxCmdCancel.Name = "uxCmdCancel"
        Me.uxCmdCancel.Size = New System.Drawing.Size(104, 23)
        Me.uxCmdCancel.TabIndex = 3
        Me.uxCmdCancel.Text = "Cancel"
        '
        'uxLstView
        '
        Me.uxLstView.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.uxLstView.CheckBoxes = True
        Me.uxLstView.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.colCheck, Me.colItemName, Me.colItemValue})
        Me.uxLstView.FullRowSelect = True
        Me.uxLstView.Location = New System.Drawing.Point(0, 0)
        Me.uxLstView.Name = "uxLstView"
        Me.uxLstView.Size = New System.Drawing.Size(408, 352)
        Me.uxLstView.TabIndex = 4
        Me.uxLstView.View = System.Windows.Forms.View.Details
        '
        'colCheck
        '
        Me.colCheck.Text = ""
        Me.colCheck.Width = 50
        '
        'colItemName
        '
        Me.colItemName.Text = ""
        Me.colItemName.Width = 120
        '
        'colItemValue
        '
        Me.colItemValue.Text = ""
        '
        'FormCheckedItems
        '
        Me.AcceptButton = Me.uxCmdOk
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.CancelButton = Me.uxCmdCancel
        Me.ClientSize = New System.Drawing.Size(408, 430)
        Me.Controls.Add(Me.uxLstView)
        Me.Controls.Add(Me.uxCmdCancel)
        Me.Controls.Add(Me.uxCmdOk)
        Me.Controls.Add(Me.uxCmdAll)
        Me.Controls.Add(Me.uxCmdNone)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.SizableToolWindow
        Me.Name = "FormCheckedItems"
        Me.Text = "Form Caption"
        Me.ResumeLayout(False)

    End Sub

End Class
