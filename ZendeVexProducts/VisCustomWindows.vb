' Creates Visio child windows (general, anchor bar, docked stencil) and hosts a Windows Forms form
' inside one. Each Add function calls Windows.Add with the same position and size arguments and
' differs only in the parent window and the state and type flags it passes. AddFormToCustomWindow
' turns the form into a visible child of the Visio window through user32 calls, docks it to fill,
' and then enlarges the Visio window.
Imports System.Runtime.InteropServices
Imports Microsoft.Office.Interop
Imports Microsoft.Office.Interop.Visio
Imports System.Windows.Forms

<ComVisible(False)> Module VisCustomWindows

    ' In the following code sample, the parent window is the Visio drawing window and the new
    ' custom windows are simple object windows.
    Public Function AddCustomWindow(ByVal visApp As Visio.Application, ByVal caption As String, ByVal windowStates As Object, ByVal windowTypes As Object) As Visio.Window
        Dim win As Visio.Window
        ' Needs an active window; the caller's state and type objects are passed through
        ' unchanged.
        win = visApp.ActiveWindow.Windows.Add(caption, windowStates, windowTypes, _
                                              8, 10, 250, 250, 0, 0, 0)
        Return win
    End Function

    Public Function AddCustomAnchorBar(ByVal visContainerWin As Visio.Window, ByVal caption As String) As Visio.Window
        Dim win As Visio.Window
        Dim winState As Visio.VisWindowStates = Visio.VisWindowStates.visWSDockedLeft Or Visio.VisWindowStates.visWSDockedBottom Or _
                                                 Visio.VisWindowStates.visWSVisible Or Visio.VisWindowStates.visWSRestored
        Dim winType As Visio.VisWinTypes = Visio.VisWinTypes.visAnchorBarAddon
        ' Parented to the given container window rather than the active window, docked with fixed
        ' state flags.
        win = visContainerWin.Windows.Add( _
                caption, _
                winState, _
                winType, _
                8, 10, 250, 250, 0, 0, 0)
        Return win
    End Function

    ' For the stencil, you need to use the object type only, not an overlapped window.
    Public Function AddCustomStencilWindow(ByVal visApp As Visio.Application, ByVal caption As String, ByVal windowStates As Object, ByVal windowTypes As Object) As Visio.Window
        Dim win As Visio.Window

        Dim winState As Visio.VisWindowStates = Visio.VisWindowStates.visWSDockedLeft Or Visio.VisWindowStates.visWSDockedBottom Or _
                                                 Visio.VisWindowStates.visWSVisible Or Visio.VisWindowStates.visWSRestored
        Dim winType As Visio.VisWinTypes = Visio.VisWinTypes.visDockedStencilAddon
        win = visApp.ActiveWindow.Windows.Add( _
            caption, _
            winState, _
            winType, _
            8, 10, 250, 250, 0, 0, 0)

        ' The final caption is always NetDoc AD, replacing the caption given to Windows.Add.
        win.Caption = "NetDoc AD"

        Return win
    End Function

    Public Sub AddFormToCustomWindow(ByVal customWin As Visio.Window, ByVal displayForm As Form)
        'add form to win
        displayForm.Show()
        ' Converted to Int32 to match the integer-typed user32 declarations below.
        Dim formHandle As Int32 = displayForm.Handle.ToInt32
        Dim winHandle As Int32
        Dim left, top, right, bottom As Integer

        ' Add WS_WHILD and WS_VISIBLE to the window's styles
        NativeMethods.SetWindowLongW(formHandle, NativeMethods.GWL_STYLE, NativeMethods.WS_VISIBLE Or NativeMethods.WS_CHILD)
        winHandle = customWin.WindowHandle32
        NativeMethods.SetParent(formHandle, winHandle)
        ' Fill docking makes the form follow the size of its new parent.
        displayForm.Dock = DockStyle.Fill

        customWin.GetWindowRect(left, top, right, bottom)
        ' Grows the window by moving its right and bottom edges out by 50 units each.
        customWin.SetWindowRect(left, top, right + 50, bottom + 50)
    End Sub

    ''' <summary>
    ''' user32 declarations that pass window handles as 32-bit integers; GWL_STYLE selects the
    ''' window style for SetWindowLongW.
    ''' </summary>
    Private Class NativeMethods
        ' Useful constants for SetWindowLong.
        Friend Const GWL_STYLE As Short = -16I
        Friend Const WS_CHILD As Integer = &H40000000
        Friend Const WS_VISIBLE As Integer = &H10000000
        Private Sub New()
        End Sub
        ' Change window style to child
        <DllImport("user32", SetLastError:=True)> Friend Shared Function SetParent(ByVal hWndChild As Integer, ByVal hWndNewParent As Integer) As Integer

        End Function
        ' Change window style to visible
        <DllImport("user32", SetLastError:=True)> Friend Shared Function SetWindowLongW(ByVal hwnd As Integer, ByVal nIndex As Integer, ByVal dwNewLong As Integer) As Long

        End Function

    End Class
End Module
