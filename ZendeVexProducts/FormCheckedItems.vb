' Shows a modal checklist of named values and returns the items the user left visible, as a
' separator-joined string of zero-based item positions. GetVisibilityList fills the private fields
' before ShowDialog, and the Load handler splits the names, values and original visibility string
' into one row per name. A row starts checked when its position appears in that string. OK
' rebuilds the string from the checked rows. Cancel or closing the window returns the original
' string unchanged.
Imports Microsoft.Office.Interop
Imports System.Windows.Forms

Public Class FormCheckedItems

    Public Shared Function GetVisibilityList( _
        ByVal formCaption As String, _
        ByVal listNames As String, _
        ByVal listVals As String, _
        ByVal listVisibility As String, _
        ByVal sepNamesVals As String, _
        ByVal sepIndices As String, _
        ByRef visApp As Visio.Application) As String

        ' The fields must be set before ShowDialog, because the Load handler reads them when the
        ' form first appears.
        Dim frm As FormCheckedItems = New FormCheckedItems
        frm.Text = formCaption
        frm._listNames = listNames
        frm._listVals = listVals
        frm._listVisibilityOriginal = listVisibility
        ' The updated list starts as a copy of the original, so any exit other than OK hands the
        ' caller back its input.
        frm._listVisibilityUpdated = listVisibility
        frm._sepNamesAndVals = sepNamesVals
        frm._sepVisibleItems = sepIndices

        frm.StartPosition = FormStartPosition.Manual
        UtilsVisio.CenterDialogWithVisio(frm)

        frm.ShowDialog()
        ' The result is read after the modal dialog returns and before Dispose, while the field is
        ' still available.
        Dim result As String = frm._listVisibilityUpdated
        frm.Dispose()
        Return result
    End Function

    Private ResColShow As String = "Show"
    Private ResColPropName As String = "Name"
    Private ResColPropVal As String = "Current Value"
    Private ResCheckAll As String = "Show All Properties"
    Private ResCheckNone As String = "Show No Properties"

    ''' <summary>
    ''' These defaults apply only until GetVisibilityList overwrites them with the caller's
    ''' separators.
    ''' </summary>
    Private _sepNamesAndVals As String = ";"
    Private _sepVisibleItems As String = ";"
    Private _listNames As String
    Private _listVals As String
    Private _listVisibilityOriginal As String
    Private _listVisibilityUpdated As String

    ''' <summary>
    ''' Joins the Tag positions of the checked rows in list order. For example, rows 0 and 2 checked
    ''' with ";" give "0;2". No checked rows give an empty string.
    ''' </summary>
    Private Function _getVisibilityList() As String
        Dim visList As String = String.Empty

        Dim li As ListViewItem
        For i As Integer = 0 To uxLstView.Items.Count - 1
            li = uxLstView.Items(i)
            If li.Checked Then
                If visList <> String.Empty Then
                    visList += _sepVisibleItems
                End If
                visList += li.Tag.ToString
            End If
        Next

        Return visList
    End Function
    Private Sub _setCheckForAllItems(ByVal trueOrFalse As Boolean)
        For i As Integer = 0 To uxLstView.Items.Count - 1
            uxLstView.Items(i).Checked = trueOrFalse
        Next
    End Sub
    Private Sub m_setUiStrings()
        Me.colCheck.Text = ResColShow
        Me.colItemName.Text = ResColPropName
        Me.colItemValue.Text = ResColPropVal
        Me.uxCmdAll.Text = ResCheckAll
        Me.uxCmdNone.Text = ResCheckNone
    End Sub
    ''' <summary>
    ''' Splits on a separator string of any length. For "a;b;" with ";" the loop yields "a" and "b",
    ''' and no empty final entry is added because idxCurrent equals len. Two separators in a row
    ''' produce an empty entry. An empty input returns Nothing rather than an empty array.
    ''' </summary>
    Private Function _splitByString(ByVal list As String, ByVal sep As String) As String()
        Dim vals As New ArrayList

        Dim idxCurrent, idxNext As Integer
        Dim len As Integer = list.Length
        Dim lenSep As Integer = sep.Length
        Dim val As String
        idxCurrent = 0
        Do Until idxCurrent > len
            idxNext = list.IndexOf(sep, idxCurrent)
            If idxNext = -1 Then
                If idxCurrent < len Then
                    'Final value
                    val = list.Substring(idxCurrent, len - idxCurrent)
                    vals.Add(val)
                End If
                Exit Do
            Else
                val = list.Substring(idxCurrent, idxNext - idxCurrent)
                vals.Add(val)
                idxCurrent = idxNext + lenSep
            End If
        Loop

        If vals.Count > 0 Then
            Dim ret(vals.Count - 1) As String
            vals.CopyTo(ret)
            Return ret
        Else
            Return Nothing
        End If
    End Function
    ''' <summary>
    ''' Walks the visibility positions with one pointer while the rows are added, so the positions
    ''' must be ascending. For example, names "A;B;C" with visibility "0;2" give A checked, B
    ''' unchecked and C checked.
    ''' </summary>
    Private Sub m_addItems()
        '   get the names, vals, and visible items
        Dim names() As String = _splitByString(_listNames, _sepNamesAndVals)
        Dim vals() As String = _splitByString(_listVals, _sepNamesAndVals)
        Dim visible() As String = _splitByString(_listVisibilityOriginal, _sepVisibleItems)

        '   check for capacity
        Dim returnNow As Boolean = False
        Dim visTruncated As Boolean = False
        Dim stopAtVis As Integer
        Dim index As Integer = 0
        Dim vis As Integer
        Dim lastVal As Integer

        ' Without names no rows are added, and an empty visibility string is then returned on OK.
        If names Is Nothing Then
            returnNow = True
        ElseIf names.Length = 0 Then
            returnNow = True
        End If
        If returnNow Then
            Exit Sub
        End If

        '   more capacity
        If vals Is Nothing Then
            lastVal = -1
        Else
            lastVal = vals.Length - 1
        End If
        If visible Is Nothing Then
            visTruncated = True
        ElseIf visible.Length = 0 Then
            visTruncated = True
        End If
        If Not visTruncated Then
            ' Each position is parsed with Convert.ToInt16, so a non-numeric entry throws here.
            vis = Convert.ToInt16(visible(index))
            stopAtVis = visible.Length - 1
        End If

        '   add to list view
        Dim nm, vl As String
        Dim chk As Boolean
        For i As Integer = 0 To names.Length - 1
            nm = names(i)
            ' Rows that have no matching value get an empty value column.
            If i <= lastVal Then
                vl = vals(i)
            Else
                vl = String.Empty
            End If
            ' When no visibility list was given, chk keeps its default of False and every row
            ' starts unchecked.
            If Not visTruncated Then
                If vis = i Then
                    chk = True
                    index += 1
                    If index <= stopAtVis Then
                        vis = Convert.ToInt16(visible(index))
                    End If
                Else
                    chk = False
                End If
            End If
            m_addItem(chk, i, nm, vl)
        Next
    End Sub
    Private Sub m_addItem(ByVal checked As Boolean, ByVal index As Integer, ByVal name As String, ByVal val As String)
        ' The item's own text stays empty and shows under the check column. The name and the value
        ' become sub-items 1 and 2, and Tag holds the row's position for _getVisibilityList.
        Dim li As ListViewItem = New ListViewItem
        li.SubItems.Add(name)
        li.SubItems.Add(val)
        li.Tag = index
        li.Checked = checked
        Me.uxLstView.Items.Add(li)
    End Sub

    Private Sub FormCheckedItems_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        m_setUiStrings()
        m_addItems()

        '   set the column widths
        Dim listWidth As Integer = (Me.uxLstView.Width - Me.colCheck.Width)
        colItemName.Width = Convert.ToInt16((listWidth * 0.45))
        colItemValue.Width = (listWidth - colItemName.Width)
    End Sub

    Private Sub uxCmdAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles uxCmdAll.Click
        _setCheckForAllItems(True)
    End Sub

    Private Sub uxCmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles uxCmdCancel.Click
        Me.Close()
    End Sub

    Private Sub uxCmdNone_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles uxCmdNone.Click
        _setCheckForAllItems(False)
    End Sub

    Private Sub uxCmdOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles uxCmdOk.Click
        _listVisibilityUpdated = _getVisibilityList()
        Me.DialogResult = DialogResult.OK
        Me.Close()
    End Sub

    Private Sub uxLstView_ColumnClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ColumnClickEventArgs) Handles uxLstView.ColumnClick
        ' Clicking the check column header sets every row to the opposite of the first row's
        ' state.
        If e.Column <> colCheck.Index OrElse uxLstView.Items.Count = 0 Then
            Exit Sub
        Else
            _setCheckForAllItems(Not uxLstView.Items(0).Checked)
        End If
    End Sub
End Class
