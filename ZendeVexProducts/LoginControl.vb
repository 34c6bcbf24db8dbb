' Shows a login panel that gathers a domain, a user name and a password, and checks them with
' RootDirectories.GetRootDirectory. It reports the result only through events: UserLoggedIn and
' then UserChanged on success, LoginFailed with the error text on failure, and Cancelled from the
' cancel button. The constructor docks the panel inside the given host panel. Focus goes to the
' first empty field, or to the password box if the others are filled. The key handlers move focus
' through tab indexes 0 to 4 using a shift flag, and turn Enter into a button click.
Option Strict On
Option Explicit On

Imports System.Windows.Forms

Public Class LoginControl

    Public Sub New(ByVal parentPanelToFill As Windows.Forms.Panel)
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        ' The host panel must not be Nothing, because the control adds itself to it before
        ' docking.
        parentPanelToFill.Controls.Add(Me)
        Me.Dock = DockStyle.Fill

    End Sub

    Public Sub Show()

        Me.Visible = True
        Me.Focus()
        ' Focus goes to the control first, then to the field chosen by _setFocusControl.
        Me._setFocusControl()

    End Sub

    Public Event Cancelled()
    Public Event UserChanged(ByRef rootDe As NdadDirectoryEntry)
    Public Event UserLoggedIn(ByVal UserName As String, ByVal PassWord As String)
    Public Event LoginFailed(ByVal ErrorMessage As String)

	Private Const _res_domain As String = "Domain"
	Private Const _res_user As String = "User"
	Private Const _res_pwd As String = "Password"
	Private Const _res_ok As String = "OK"
	Private Const _res_cancel As String = "Cancel"

	Private Sub LoginControl_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
		Me._resizeControls()
	End Sub


	Private Sub LoginControl_VisibleChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.VisibleChanged
		If Me.Visible Then
			Me._setFocusControl()
		End If
	End Sub

	Private Sub LogIn_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
		Me._setUiStrings()
	End Sub

	Private Sub uxCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles uxCancel.Click
		RaiseEvent Cancelled()
	End Sub

	Private Sub uxOK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles uxOK.Click

		'//Verify login
		Dim errorMsg As String = Nothing
		' Any Nothing result counts as a failure, and errorMsg is passed on to LoginFailed exactly
		' as it comes back.
		Dim rootNdadDe As NdadDirectoryEntry = RootDirectories.GetRootDirectory(uxCmbDomain.Text, uxTxtUser.Text, uxTxtPass.Text, errorMsg)

		If Not rootNdadDe Is Nothing Then

			' The credentials are raised before the root entry, so a listener that stores them has
			' them before UserChanged is handled.
			RaiseEvent UserLoggedIn(uxTxtUser.Text, uxTxtPass.Text)

			RaiseEvent UserChanged(rootNdadDe)

		Else

			RaiseEvent LoginFailed(errorMsg)

		End If

	End Sub

	Private Sub _resizeControls()

		'//Resize OK
		Me.uxOK.Left = 4
		' For a width of 212, each button is (212-12)/2 = 100 wide. OK covers 4 to 104 and Cancel
		' covers 108 to 208.
		Me.uxOK.Width = CType((Me.Width - 12) / 2, Integer)
		Me.uxOK.Top = Me.uxTxtPass.Top + Me.uxTxtPass.Height + 12

		'//Resize Cancel
		Me.uxCancel.Left = Me.uxOK.Left + Me.uxOK.Width + 4
		Me.uxCancel.Width = Me.uxOK.Width
		Me.uxCancel.Top = Me.uxOK.Top

	End Sub

	Private Sub _setFocusControl()

		Dim focusControl As Control

		' Later checks override earlier ones, so an empty domain wins over an empty user name. For
		' example, if both are empty, focus goes to the domain box.
		focusControl = Me.uxTxtPass

		If Me.uxTxtUser.Text = String.Empty Then
			focusControl = Me.uxTxtUser
		End If

		If Me.uxCmbDomain.Text = String.Empty Then
			focusControl = Me.uxCmbDomain
		End If

		focusControl.Focus()

	End Sub

	Private Sub _setUiStrings()
		Me.uxLblDomain.Text = LoginControl._res_domain
		Me.uxLblUser.Text = LoginControl._res_user
		Me.uxLblPass.Text = LoginControl._res_pwd

		Me.uxOK.Text = LoginControl._res_ok
		Me.uxCancel.Text = LoginControl._res_cancel
	End Sub

	Private Sub controlKeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) _
		Handles uxTxtUser.KeyPress, uxTxtPass.KeyPress, uxOK.KeyPress, uxCancel.KeyPress, uxCmbDomain.KeyPress

		'//If tab key then advance to next control
		If e.KeyChar = ChrW(Keys.Tab) Then
			Dim senderControl As Control = CType(sender, Control)
			Dim nextControl As Control = Nothing
			Dim nextTabIndex As Integer

			' The shift flag is set in controlKeyDown and cleared on any KeyUp.
			If Me._bShiftPressed Then
				nextTabIndex = senderControl.TabIndex - 1
			Else
				nextTabIndex = senderControl.TabIndex + 1
			End If

			' The index wraps at both ends: going back from 0 gives 4, and going forward from 4
			' gives 0. If no tab-stop child has that index, focus does not move.
			If nextTabIndex < 0 Then
				nextTabIndex = 4
			End If

			If nextTabIndex > 4 Then
				nextTabIndex = 0
			End If

			Dim childControl As Control

			For Each childControl In Me.Controls
				If (childControl.TabStop = True) AndAlso (childControl.TabIndex = nextTabIndex) Then
					nextControl = childControl
					Exit For
				End If
			Next childControl

			If Not nextControl Is Nothing Then
				nextControl.Focus()
			End If

			'//If enter key then click OK button
		ElseIf e.KeyChar = ChrW(Keys.Return) Then
			' Enter in a text box submits the form through OK, while Enter on a button clicks that
			' button, Cancel included.
			If TypeOf sender Is TextBox Then
				Me.uxOK.PerformClick()
			ElseIf TypeOf sender Is Button Then
				CType(sender, Button).PerformClick()
			End If
		End If
	End Sub

	''' <summary>
	''' Only the five handled controls update this flag, so a Shift press made elsewhere is not
	''' seen.
	''' </summary>
	Private _bShiftPressed As Boolean = False
	Private Sub controlKeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) _
		Handles uxTxtUser.KeyDown, uxTxtPass.KeyDown, uxOK.KeyDown, uxCancel.KeyDown, uxCmbDomain.KeyDown
		If e.Shift Then
			Me._bShiftPressed = True
		End If
	End Sub

	Private Sub controlKeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) _
		Handles uxTxtUser.KeyUp, uxTxtPass.KeyUp, uxOK.KeyUp, uxCancel.KeyUp, uxCmbDomain.KeyUp
		Me._bShiftPressed = False
	End Sub

    Private Sub uxLblDomain_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles uxLblDomain.DoubleClick

    End Sub


    Private Sub uxLblUser_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles uxLblUser.DoubleClick

    End Sub

End Class
