''' <summary>
''' Shows product and support text, makes three link labels open mail or web targets, and offers
''' buttons that clear or view the log file and open the license form. On load it centers itself
''' through UtilsVisio and then sets every caption in _setUiStrings, replacing any designer text.
''' Each link click builds a target string and hands it to _followLink, which logs failures instead
''' of throwing them.
''' </summary>
Public Class AboutBox

#Region "Private Members"

    Private Const _urlSupportWeb As String = "www.vendor.example"
    Private Const _mailSupport As String = "support@vendor.example"
    Private Const _mailComments As String = "support@vendor.example"

    ''' <summary>
    ''' Process.Start lets the shell open the default mail client or browser; any exception goes to
    ''' LogFile with this method's name, so a failed link leaves the dialog open with no error
    ''' shown.
    ''' </summary>
    Private Sub _followLink(ByVal linkCommand As String)
        Try
            Diagnostics.Process.Start(linkCommand)
        Catch ex As Exception
            LogFile.AddError(ex.Message, System.Reflection.MethodBase.GetCurrentMethod.Name, Nothing)
        End Try
    End Sub

    Private Sub _setUiStrings()
        Me.uxLblCopyright.Text = "NetDoc AD 2.1.3, © 2006 by ZendeVex e.K.."
        Me.uxLnkSupportWeb.Text = "For support, please contact: " & _urlSupportWeb
        ' LinkArea takes a start and a length, so only the URL after the 29-character prefix is
        ' clickable.
        Me.uxLnkSupportWeb.LinkArea = New LinkArea("For support, please contact: ".Length, _urlSupportWeb.Length)

        Me.uxLnkSupportEmail.Text = "or contact: " & _mailSupport
        ' The prefix "or contact: " is 12 characters, so the link starts at index 12 and covers
        ' just the mail address.
        Me.uxLnkSupportEmail.LinkArea = New LinkArea("or contact: ".Length, _mailSupport.Length)

        Dim commentsPrefix As String = "For comments, ideas, and feature requests, contact: "
        Me.uxLnkComments.Text = commentsPrefix & _mailComments
        ' The link starts after the prefix, so rewording the prefix keeps the link aligned.
        Me.uxLnkComments.LinkArea = New LinkArea(commentsPrefix.Length, _mailComments.Length)

        Me.uxCmdOk.Text = "OK"
        Me.uxCmdClearLog.Text = "Clear log file"
        Me.uxCmdViewLog.Text = "View log file..."
        Me.uxCmdUpdateLic.Text = "Update license file..."
    End Sub


#End Region


#Region "Public Interface"


    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

#End Region

#Region "EventHandlers"

    Private Sub AboutBox_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        UtilsVisio.CenterDialogWithVisio(Me)
        _setUiStrings()
    End Sub

    Private Sub uxCmdOK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles uxCmdOk.Click
        Me.Close()
    End Sub

    Private Sub uxCmdClearLog_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles uxCmdClearLog.Click
        LogFile.PurgeLogFile()
    End Sub

    Private Sub uxCmdViewLog_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles uxCmdViewLog.Click
        LogFile.ViewLogInBrowser()
    End Sub

    Private Sub uxCmdUpdateLic_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles uxCmdUpdateLic.Click
        Dim currentLicense As License = App.NdadLicense
        ' The license form is modal and gets the current license from App.NdadLicense, so the
        ' about box waits until it closes.
        Dim form As New LicenseForm(currentLicense)
        form.ShowDialog()
    End Sub

    Private Sub uxLnkComments_LinkClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles uxLnkComments.LinkClicked
        ' The subject is added as a query part, giving "MailTo:" plus the address plus
        ' "?Subject=NetDoc AD Comments".
        Dim sCmd As String = "MailTo:" & _mailComments
        Dim sMailArgs As String = "?Subject=NetDoc AD Comments"
        _followLink(sCmd & sMailArgs)
    End Sub

    Private Sub uxLnkSupport_LinkClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles uxLnkSupportEmail.LinkClicked
        Dim sCmd As String = "MailTo:" & _mailSupport
        Dim sMailArgs As String = "?Subject=NetDoc AD Support"
        _followLink(sCmd & sMailArgs)
    End Sub

    Private Sub uxLnkSupportWeb_LinkClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles uxLnkSupportWeb.LinkClicked
        ' The address has no scheme, so the shell has to treat it as a web URL on its own.
        _followLink(_urlSupportWeb)
    End Sub
#End Region

End Class
