''' <summary>
''' Hosts a directory tree browser whose middle panel switches among a license panel, a login panel
''' and the tree, depending on license state and on whether a root directory entry is held.
''' m_setControls is the one dispatcher: it picks the licensed, demo or not-licensed configuration.
''' It runs at the end of Load, on the License events, after the demo-mode event clears the root
''' entry, and after the login control reports a new user. _ndadRootDirectoryEntry is the shared
''' state every configuration branches on: Nothing shows the login control, and otherwise the tree
''' is rebuilt from it. Context-menu items expand or collapse the tree, and a right-click first
''' selects the node under the pointer.
''' </summary>
Public Class ExplorerForm

#Region "Constants"

    ''' <summary>
    ''' Menu captions are assigned in code by m_setUiStrings during Load rather than by the
    ''' designer.
    ''' </summary>
    Private Const _menuExpand1 As String = "Expand 1 Level"

    Private Const _menuExpand2 As String = "Expand 2 Levels"

    Private Const _menuExpand3 As String = "Expand 3 Levels"

    Private Const _menuCollapseAll As String = "Collapse All"

    Private Const _tooltipLogin As String = "Click to change user and domain."
    ''' <summary>
    ''' The {0} is filled with the root entry's domain name by String.Replace in m_getLoginPath, not
    ''' by String.Format.
    ''' </summary>
    Private Const _labelDomain As String = "Domain: {0}."
    Private Const _labelNotLicensed As String = "Not licensed"
    Private Const _labelNotLoggedIn As String = "Not logged in"
    Private Const _labelDemoMode As String = "Demo mode"
    Private Const _linkToolTip_ChangeCreds As String = "Click to change login credentials..."
    Private Const _linkToolTip_ObtainLic As String = "Click to obtain license..."

#End Region

#Region "Module Data"

    ''' <summary>
    ''' WithEvents lets the Handles clauses below bind to the login events; the instance is created
    ''' in m_setLoginControl at load.
    ''' </summary>
    Private WithEvents uxLoginControl As LoginControl
    Private uxLicControl As LicenseControl
    ''' <summary>
    ''' Created in m_setTreeProps at load, so its Handles clauses attach only from that point.
    ''' </summary>
    Private WithEvents uxTreeViewAd As TreeViewAd
    ''' <summary>
    ''' Nothing means nobody has logged in yet; set by the login control's UserChanged event and
    ''' cleared by the demo-mode event.
    ''' </summary>
    Private _ndadRootDirectoryEntry As NdadDirectoryEntry
#End Region

#Region "Classes/Prop/Methods"
    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        'make it invisible
        Me.Visible = False

        ' The License class raises these events, and both route to m_setControls so the panel
        ' matches the new license state.
        AddHandler License.ValidLicenseFound, AddressOf m_licenseChanged
        AddHandler License.DemoMode, AddressOf m_demoModeHandler

    End Sub


#End Region

#Region "Public Properties"
    Public ReadOnly Property AdTreeView() As TreeViewAd
        Get
            Return uxTreeViewAd
        End Get
    End Property
#End Region

#Region "Private Methods"

    ''' <summary>
    ''' Licensed mode: the link shows the domain or "Not logged in" and hides the license panel,
    ''' then shows either the login control or the tree.
    ''' </summary>
    Private Sub m_configureForLicensed()
        m_setLogPathLabel(m_getLoginPath(), _linkToolTip_ChangeCreds)

        If Me.uxLicControl IsNot Nothing Then Me.uxLicControl.Visible = False

        If Me._ndadRootDirectoryEntry Is Nothing Then
            'No data ... show loginControl
            Me.uxTreeViewAd.Hide()
            m_setLoginControlDomain()
            ' The default user name is filled in again each time the login control is shown.
            Me.uxLoginControl.uxTxtUser.Text = App.DefaultUserName
            Me.uxLoginControl.Show()
        Else
            'Show data ... hide loginControl
            Me.uxLoginControl.Hide()
            ' The tree is rebuilt from the current root entry each time this branch runs, for
            ' example after every user change.
            m_initADTreeWindow()
            Me.uxTreeViewAd.Visible = True
        End If
    End Sub

    Private Sub m_configureForDemoMode()
        If Me.uxLicControl IsNot Nothing Then Me.uxLicControl.Hide()
        If Me._ndadRootDirectoryEntry Is Nothing Then

            'show login... change link text to "obtain license"...
            Me.uxTreeViewAd.Hide()
            ' With no data the demo link offers to obtain a license; once data is loaded it offers
            ' a credential change instead.
            Me.m_setTopLink(_labelDemoMode, _linkToolTip_ObtainLic)
            Me.m_setLoginControlDomain()
            Me.uxLoginControl.uxTxtUser.Text = App.DefaultUserName
            Me.uxLoginControl.Show()
        Else
            'show data, change "not logged in" link text...
            Me.m_setTopLink(_labelDemoMode, _linkToolTip_ChangeCreds)
            Me.uxLoginControl.Hide()
            m_initADTreeWindow()
            Me.uxTreeViewAd.Show()
        End If

    End Sub

    ''' <summary>
    ''' Not licensed: only the license panel stays visible, and the link offers a license.
    ''' </summary>
    Private Sub m_configureForNotLicensed()
        m_setLogPathLabel(_labelNotLicensed, _linkToolTip_ObtainLic)
        If Me.uxLicControl IsNot Nothing Then Me.uxLicControl.Visible = True

        Me.uxLoginControl.Visible = False
        Me.uxTreeViewAd.Visible = False

    End Sub

    Private Sub m_demoModeHandler()
        ' Clearing the root entry makes the demo configuration show the login control instead of
        ' any earlier tree.
        Me._ndadRootDirectoryEntry = Nothing
        m_setControls()
    End Sub

    Private Function m_getLoginPath() As String
        If Me._ndadRootDirectoryEntry IsNot Nothing Then
            ' With a domain name of "example", the result is "Domain: example.".
            Return _labelDomain.Replace("{0}", Me._ndadRootDirectoryEntry.DomainName)
        End If
        Return _labelNotLoggedIn

    End Function

    Private Sub m_initADTreeWindow()

        Try
            ' The tree is cleared first so that running this again replaces the root node instead
            ' of adding a second one.
            uxTreeViewAd.Nodes.Clear()

            'Populate the treeview...
            Dim ndadNode As NdadNode = NodeCreator.GetNdadNodeWithImmediateChildren(Me._ndadRootDirectoryEntry, False)
            ' If no node comes back, the tree is simply left empty.
            If ndadNode Is Nothing Then Exit Sub

            'populate the treeview control with the first node...
            uxTreeViewAd.AddRootNode(ndadNode.DisplayName, ndadNode.DomainName, ndadNode.SchemaClassName, ndadNode.HasChildren, ndadNode.AdPath)

        Catch ex As Exception
            ' Errors are logged and not rethrown, so a failed load leaves an empty tree.
            LogFile.AddError(ex.Message, System.Reflection.MethodBase.GetCurrentMethod.Name(), ex.Source)
        End Try

    End Sub

    Private Sub m_licenseChanged(ByVal lic As License)
        Me.m_setControls()
    End Sub

    Private Sub m_setControls()
        ' A full license wins over demo mode; demo is checked only when the app is not licensed,
        ' and anything else falls through to not-licensed.
        If App.NdadLicense.IsLicensed() Then m_configureForLicensed() : Exit Sub
        If App.NdadLicense.IsDemoMode() Then m_configureForDemoMode() : Exit Sub
        Me.m_configureForNotLicensed()
    End Sub

    Private Sub m_setLoginControlDomain()
        Dim cmbDomain As ComboBox = Me.uxLoginControl.uxCmbDomain
        cmbDomain.Items.Clear()

        ' Multi-domain licenses get an editable list of the domains in view; otherwise the combo
        ' box is locked to App.DomainName.
        If App.NdadLicense.IsMultiDomain Then
            cmbDomain.Enabled = True
            ' The current text is captured and written back after the list is refilled, so an
            ' earlier choice survives.
            Dim cmbVal As String = cmbDomain.Text
            Dim domains As String() = UtilsDomain.GetDomainsInView
            If domains IsNot Nothing Then
                For Each d As String In domains

                    cmbDomain.Items.Add(d)
                Next
            End If

            ' On first use the combo box is empty, so it falls back to the application's domain.
            If cmbVal = String.Empty Then
                cmbDomain.Text = App.DomainName
            Else
                cmbDomain.Text = cmbVal
            End If

        Else
            cmbDomain.Enabled = False
            cmbDomain.Text = App.DomainName
        End If

    End Sub

    Private Sub m_setLoginControl()
        Me.uxLoginControl = New LoginControl(Me.uxPanelMiddle)
        Me.uxLoginControl.uxTxtUser.Text = App.DefaultUserName
        Me.uxLoginControl.uxCmbDomain.Text = App.DomainName
    End Sub


    Private Sub m_setLogPathLabel(ByVal newPath As String, ByVal toolTip As String)
        Me.uxLblQuickLink.Text = newPath
        ' The link area covers the whole text so that every character of the label is clickable;
        ' m_setTopLink does the same.
        Me.uxLblQuickLink.LinkArea = New LinkArea(0, newPath.Length)
        Me.uxToolTip.SetToolTip(Me.uxLblQuickLink, toolTip)

    End Sub

    ''' <summary>
    ''' The tree is built in code and fill-docked in the middle panel, which it shares with the
    ''' login and license controls.
    ''' </summary>
    Private Sub m_setTreeProps()

        Me.uxTreeViewAd = New TreeViewAd
        uxPanelMiddle.Controls.Add(uxTreeViewAd)
        Me.uxTreeViewAd.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.uxTreeViewAd.Dock = System.Windows.Forms.DockStyle.Fill
        Me.uxTreeViewAd.HideSelection = False
        Me.uxTreeViewAd.ImageIndex = 1
        Me.uxTreeViewAd.Indent = 19
        Me.uxTreeViewAd.Name = "uxTreeViewAd"
        Me.uxTreeViewAd.ShowLines = False
        Me.uxTreeViewAd.TabIndex = 0
    End Sub

    Private Sub m_setTopLink(ByVal linkText As String, ByVal linkTooltip As String)
        Me.uxLblQuickLink.Text = linkText

        Me.uxLblQuickLink.LinkArea = New LinkArea(0, linkText.Length)

        Me.uxToolTip.SetToolTip(Me.uxLblQuickLink, linkTooltip)
    End Sub

    Private Sub m_setUiStrings()
        Me.uxMniExpand1.Text = _menuExpand1

        Me.uxMniExpand2.Text = _menuExpand2

        Me.uxMniExpand3.Text = _menuExpand3

        Me.uxMniCollapseAll.Text = _menuCollapseAll
    End Sub

    Private Sub m_doLicenseForm()
        Try
            'Add licensing form
            Dim f As New LicenseForm(App.NdadLicense)
            ' ShowDialog blocks until the form closes, and the form is then disposed. Failures are
            ' logged with no source.
            f.ShowDialog()
            f.Dispose()

        Catch ex As Exception
            LogFile.AddError(ex.Message, System.Reflection.MethodBase.GetCurrentMethod.Name(), Nothing)
        End Try
    End Sub

#End Region

#Region "Controls Events"


    Private Sub ADExplorer_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' The tree and the login control must exist before m_setControls runs, because every
        ' configuration touches both.
        m_setTreeProps()
        m_setLoginControl()
        m_setUiStrings()

        ' Brought to the front so it covers the fill-docked tree when both are visible.
        Me.uxLoginControl.BringToFront()
        Me.uxLoginControl.Visible = False

        uxLicControl = New LicenseControl(uxPanelMiddle, App.NdadLicense)
        uxLicControl.BringToFront()
        ' This starting visibility is overwritten right away by m_setControls.
        uxLicControl.Visible = App.NdadLicense.IsLicensed()

        ' This general tooltip lasts only until the configure methods set a state-specific one.
        Me.uxToolTip.SetToolTip(Me.uxLblQuickLink, _tooltipLogin)

        m_setControls()

    End Sub

    Private Sub uxLblQuickLink_LinkClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles uxLblQuickLink.LinkClicked

        ' Click priority: an open license panel opens the license dialog. A visible login control
        ' in demo mode leaves demo mode and re-dispatches; outside demo mode it takes focus. A
        ' hidden login control is shown so credentials can be changed.
        If uxLicControl.Visible Then
            Me.m_doLicenseForm()
            Exit Sub
        End If

        If Me.uxLoginControl.Visible Then
            If App.NdadLicense.IsDemoMode() Then
                App.NdadLicense.IsDemoMode = False
                Me.m_setControls()
            Else
                Me.uxLoginControl.Focus()
            End If
        Else
            Me.uxLoginControl.Show()
        End If

    End Sub

    Private Sub mnuCollapseAll_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles uxMniCollapseAll.Click
        uxTreeViewAd.CollapseAll()
    End Sub

    Private Sub uxMniExpand_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles uxMniExpand1.Click, uxMniExpand2.Click, uxMniExpand3.Click
        Dim levels As Integer = 0
        ' The sender is compared by reference with each menu item to decide how many levels to
        ' expand.
        Dim m As Menu = CType(sender, Menu)

        If m Is uxMniExpand1 Then
            levels = 1
        End If

        If m Is uxMniExpand2 Then
            levels = 2
        End If

        If m Is uxMniExpand3 Then
            levels = 3
        End If

        ' The Integer is used as a condition: 0 counts as False, so nothing happens when no item
        ' matched.
        If levels Then
            uxTreeViewAd.ExpandLevels(levels)
        End If
    End Sub

    Private Sub uxLoginControl_Cancelled() Handles uxLoginControl.Cancelled
        Me.uxLoginControl.Hide()

        ' Cancelling while in demo mode also leaves demo mode, and m_setControls then picks the
        ' new configuration.
        If Not Me.uxLoginControl.Visible AndAlso App.NdadLicense.IsDemoMode() Then
            App.NdadLicense.IsDemoMode = False
            m_setControls()
        End If
    End Sub

    Private Sub uxLoginControl_LoginFailed(ByVal errorMsg As String) Handles uxLoginControl.LoginFailed
        ' An empty error message shows no dialog.
        If errorMsg = String.Empty Then Exit Sub
        Dim errMsg As String = "Your login failed, with the following error:" + vbCrLf + vbCrLf + errorMsg
        MessageBox.Show(errMsg, "NetDoc AD")
    End Sub

    Private Sub uxLoginControl_UserChanged(ByRef de As NdadDirectoryEntry) Handles uxLoginControl.UserChanged
        ' A non-Nothing entry makes the next m_setControls call hide the login control and build
        ' the tree.
        Me._ndadRootDirectoryEntry = de
        m_setControls()
    End Sub

    Private Sub uxLoginControl_UserLoggedIn(ByVal username As String, ByVal password As String) Handles uxLoginControl.UserLoggedIn

        ' The credentials go into the shared CredentialStorage instance, not into this form.
        Dim cred As CredentialStorage = CredentialStorage.getInstance
        cred.Username = username
        cred.Password = password
    End Sub

    Private Sub uxTreeViewAd_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles uxTreeViewAd.MouseDown

        ' A right-click selects the node under the pointer before the menu opens; a click on empty
        ' space shows no menu.
        If e.Button = Windows.Forms.MouseButtons.Right Then
            Dim p As New Point(e.X, e.Y)
            Dim a As TreeNode = uxTreeViewAd.GetNodeAt(p)
            If a Is Nothing Then Exit Sub
            uxTreeViewAd.SelectedNode = a
            uxMnuRightClick.Show(uxTreeViewAd, p)
        End If
    End Sub

    Private Sub uxTreeViewAd_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles uxTreeViewAd.MouseMove
        ' Only the selected node shows its path as a tooltip, and other nodes clear it. Empty
        ' space leaves the tooltip unchanged, and every hovered node is cast to TreeNodeAd.
        Dim a As TreeNode = uxTreeViewAd.GetNodeAt(e.X, e.Y)
        If a IsNot Nothing Then
            If a Is uxTreeViewAd.SelectedNode Then
                uxToolTip.SetToolTip(uxTreeViewAd, CType(a, TreeNodeAd).AdPath)
            Else
                uxToolTip.SetToolTip(uxTreeViewAd, String.Empty)
            End If
        End If

    End Sub

#End Region

End Class
