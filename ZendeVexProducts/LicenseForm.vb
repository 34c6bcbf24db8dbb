''' <summary>
''' A dialog shown when the product is unlicensed: it shows the domain and machine names from the
''' shared License object, lets the user send a license request by e-mail, or lets them pick a
''' license file to install. The License held in m_lic supplies those names and the target file
''' path, and it checks any candidate file. After a valid file is installed, the form refreshes the
''' License and raises its update event so other listeners can react. Cancel and OK only set
''' DialogResult and close the form; licensing happens only in the Browse handler.
''' </summary>
Public Class LicenseForm
    Inherits System.Windows.Forms.Form
    Private m_lic As License

    ''' <summary>
    ''' m_lic is set before the form can load, because the Load handler fills the labels from it.
    ''' </summary>
    Sub New(ByRef lic As License)
        m_lic = lic
        InitializeComponent()
    End Sub

    Private Sub m_setUiStrings()
        Me.Text = "NetDoc AD License"
        Me.lblLicMessage.Text = "Your product is not currently licensed. " & _
                                "You may request a license file from ZendeVex via e-mail, " & _
                                "or if you already received an NetDocAD.lic file, you can " & _
                                "browse to it right now."
        lblDomainLabel.Text = "Domain:"
        lblMachineLabel.Text = "Machine:"
        lblRequestLable.Text = "Request license key file:"
        lblLocateLicFile.Text = "Locate license key file:"
        cmdBrowse.Text = "Browse..."
        cmdCancel.Text = "Cancel"
        cmdOK.Text = "OK"

        '********************************
        ' Fill in dialog
        '********************************

        Me.lblDomain.Text = m_lic.DomainName
        Me.lblMachine.Text = m_lic.MachineName

    End Sub

    Private Sub License_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        UtilsVisio.CenterDialogWithVisio(Me)
        ' Labels are filled on Load, after the dialog has been centered.
        m_setUiStrings()
    End Sub

    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        Me.DialogResult = DialogResult.Cancel

        Me.Close()
    End Sub

    Private Sub cmdBrowse_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdBrowse.Click
        Dim fd As OpenFileDialog = New OpenFileDialog()
        Dim nfi As IO.FileInfo = New IO.FileInfo(m_lic.PathToLicenseFile)
        fd.Filter = "ZendeVex License Files (NetDocAD.lic)|*.lic"
        fd.Multiselect = False
        ' The picker opens in the folder of the active license file, taken from the parent
        ' directory of its path.
        fd.InitialDirectory = nfi.Directory.FullName

        Dim warnings As String

        If fd.ShowDialog() = DialogResult.OK Then
            Try

                ' The License validates the chosen file and fills warnings, which are shown in the
                ' failure message.
                If m_lic.TestOtherLicenseFile(fd.FileName, warnings) Then
                    ' The path comparison ignores case. If the user picked the active file itself,
                    ' the copy is skipped, since source and target would be the same file.
                    If String.Compare(m_lic.PathToLicenseFile, fd.FileName, True) = 0 Then
                        ' Don't make the file it not license just because we wrote the file to
                        ' the same place. Odd behavior. 
                        MessageBox.Show("NetDoc AD is now licensed!", "NetDoc AD")
                    Else
                        ' update the active file. 
                        MessageBox.Show("NetDoc AD is now licensed! The license file will be copied to the application directory.", "NetDoc AD")
                        ' Overwrite is True, so an existing license file at the target path is
                        ' replaced.
                        IO.File.Copy(fd.FileName, m_lic.PathToLicenseFile, True)
                    End If
                    ' The License reloads its state before the event is raised, so listeners see
                    ' the updated state.
                    m_lic.Refresh()
                    m_lic.RaiseLicenseUpdatedEvent()

                Else
                    Dim sMsg As String = "This file is not a valid license file. NetDoc AD is still not licensed!" & vbCrLf & vbCrLf & warnings
                    MessageBox.Show(sMsg, "NetDoc AD")
                End If

            Catch ex As Exception

            End Try
        End If

    End Sub

    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        Me.DialogResult = DialogResult.OK
        Me.Close()
    End Sub

    Private Sub lnkRequest_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lnkRequest.LinkClicked
        ' The mailto URI takes its address from the link text, with the subject and body added as
        ' query parameters. For example, domain CORP and machine PC1 give the body CORP$PC1.
        Dim mailTo As String = "MailTo:" & lnkRequest.Text
        Dim mailSubject As String = "?Subject=NetDoc AD License Key Request"
        Dim machineAndDomain As String = m_lic.DomainName & "$" & m_lic.MachineName
        Dim mailText As String = "&Body=" & m_lic.DomainName & "$" & m_lic.MachineName

        Dim mBrowserURL As String = mailTo & mailSubject & mailText
        ' Starting the URI hands it to the system's default mail handler.
        Process.Start(mBrowserURL)
    End Sub
End Class
