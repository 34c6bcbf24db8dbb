Option Strict On
Option Explicit On

Imports System.Windows.Forms

Public Class LoginPopup

	Public Sub New()
		MyBase.New()

		'This call is required by the Windows Form Designer.
		InitializeComponent()

		'Add any initialization after the InitializeComponent() call

		uxLogin = New LoginControl(uxPnlMiddle)

	End Sub


    '////////////////////////////////////////////////////////////////////////////////////
    '// Member data for this popup
    '//

    Dim WithEvents uxLogin As LoginControl

	Dim m_rootNdadDe As NdadDirectoryEntry = Nothing


	'////////////////////////////////////////////////////////////////////////////////////
	'// Public interface for this popup
	'//

    Public Shared Function GetRootNdadDirectoryEntry(ByVal domainName As String, ByVal defaultUser As String) As NdadDirectoryEntry
        ' The dialog's result is m_rootNdadDe, which only a successful sign-in sets; cancelling or
        ' failing leaves Nothing.
        Dim dlgLogin As New LoginPopup

        '// Set the domain and userName
        dlgLogin.uxLogin.uxCmbDomain.Text = domainName
        ' The caller fixes the domain, so only the user name and password can be edited.
        dlgLogin.uxLogin.uxCmbDomain.Enabled = False

        dlgLogin.uxLogin.uxTxtUser.Text = defaultUser

        UtilsVisio.CenterDialogWithVisio(CType(dlgLogin, System.Windows.Forms.Form))

        dlgLogin.ShowDialog()

        Dim rootNdadDe As NdadDirectoryEntry = dlgLogin.m_rootNdadDe
        dlgLogin.Dispose()
        Return rootNdadDe

    End Function


	'///////////////////////////////////////////////////////////////////////////
	'//  Some functions that are handy to have in dialogs

	Private Sub uxLogin_Cancelled() Handles uxLogin.Cancelled
		' Hiding ends ShowDialog without setting a result, so the caller gets Nothing.
		Me.Hide()
	End Sub

    ''' <summary>
    ''' This is raised after UserLoggedIn, so the credentials are already stored when the form
    ''' closes.
    ''' </summary>
    Private Sub uxLogin_UserChanged(ByRef rootDe As NdadDirectoryEntry) Handles uxLogin.UserChanged
        m_rootNdadDe = rootDe
        Me.Close()
    End Sub

	Private Sub uxLogin_LoggedIn(ByVal username As String, ByVal password As String) Handles uxLogin.UserLoggedIn

		'// Save the username and passwords in a singleton credential service
		Dim store As CredentialStorage = ZendeVex.Products.CredentialStorage.getInstance()
		store.Username = username
		store.Password = password

	End Sub

	Private Sub LoginPopup_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
		Me.Text = "NetDoc AD"
	End Sub

	Private Sub uxLogin_LoginFailed(ByVal errorMsg As String) Handles uxLogin.LoginFailed

		' In VB a Nothing string also equals String.Empty, so no message box appears and the
		' dialog stays open.
		If errorMsg = String.Empty Then
			Return
		End If

		Dim msg As String = "Your login failed, with the following error:" & ControlChars.NewLine & ControlChars.NewLine & errorMsg

		System.Windows.Forms.MessageBox.Show(msg, "NetDoc AD")

		m_rootNdadDe = Nothing

	End Sub

End Class
