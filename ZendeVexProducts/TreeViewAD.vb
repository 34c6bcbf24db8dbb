Imports System.Windows.Forms

''' <summary>
''' Tree view that loads children on demand. It raises NodeExpanded and expects the handler to add
''' the child nodes.
''' </summary>
Public Class TreeViewAd
    Inherits TreeView

    '##################################################################################
    '#    Name: TreeViewAD.vb
    '# Purpose: Implementation of TreeViewAD function library
    '#          Implements TreeView and ImageList for Active Directory 
    '#          components to visually represent the actual object model in 
    '#          the Active Directory User and Computers (ACU).
    '#          Implements TreeNodeAD.
    '##################################################################################

    'Events raised when a node is about to expand and when a node is dragged
    Public Event NodeExpanded(ByVal objectNode As TreeNodeAd)
    Public Event TreeNodeDragged(ByVal objectNode As TreeNodeAd)


    'AD namespace TreeNode Icon
    Private iCurrentIndex As Integer = -1
    Private _imageListAD As ImageList

    Public Sub New()
        'create administrative object imagelist
        MyBase.New()
        m_initImageList()
    End Sub


    ''' <summary>
    ''' A parentNode of Nothing adds the child at the top level. The parent's placeholder stays
    ''' unless the caller removes it first.
    ''' </summary>
    Public Function AddChildNode(ByRef parentNode As TreeNodeAd, ByVal name As String, _
                                 ByVal domainName As String, ByVal schemaClassName As String, _
                                 ByVal hasChildren As Boolean, ByVal adPath As String) As TreeNodeAd

        Dim iThisNode As New TreeNodeAd(name, domainName, adPath, schemaClassName, hasChildren)
        m_addChild(parentNode, iThisNode)

        Return iThisNode
    End Function

    ''' <summary>
    ''' Expands from the selected node. With nothing selected or levels &lt; 1 it does nothing.
    ''' Example: levels = 2 expands the selected node and its children, then collapses its
    ''' grandchildren.
    ''' </summary>
    Public Sub ExpandLevels(ByVal levels As Integer)
        Dim iNode As TreeNode = SelectedNode
        If iNode Is Nothing Then Exit Sub
        If levels < 1 Then Exit Sub

        m_expandLevels(0, levels, iNode)
    End Sub


    Public Function AddRootNode(ByVal name As String, ByVal domainName As String, _
                               ByVal schemaClassName As String, ByVal hasChildren As Boolean, ByVal adPath As String) _
                                 As TreeNodeAd

        ' Only one root at a time: the whole previous tree is discarded.
        Nodes.Clear()   'start new tree display

        'create the node
        Dim iThisNode As New TreeNodeAd(name, domainName, adPath, schemaClassName, hasChildren)
        ' The node is added to the tree before it is expanded, so its expansion runs in this view
        ' and raises NodeExpanded here.
        m_addChild(Nothing, iThisNode)

        'expand to the next level as root level
        iThisNode.Expand()
        Return iThisNode
    End Function

    Private Sub m_addChild(ByRef parentTreeNodeAd As TreeNodeAd, ByVal childTreeNodeAd As TreeNodeAd)
        If parentTreeNodeAd Is Nothing Then
            Nodes.Add(childTreeNodeAd)
        Else
            parentTreeNodeAd.Nodes.Add(childTreeNodeAd)
        End If
    End Sub

    ''' <summary>
    ''' Expand runs before its children are iterated, so children loaded by a NodeExpanded handler
    ''' are included. An exception stops only the subtree it occurs in and is otherwise ignored.
    ''' </summary>
    Private Sub m_expandLevels(ByVal currentLevel As Integer, ByVal levels As Integer, ByRef theTreeNode As TreeNode)
        Try
            If currentLevel < levels Then
                theTreeNode.Expand()
                For Each iChildNode As TreeNode In theTreeNode.Nodes
                    m_expandLevels(currentLevel + 1, levels, iChildNode)
                Next
                Exit Sub
            End If

            ' Collapses the children at the last level so deeper branches that were expanded
            ' earlier are hidden.
            If currentLevel = levels Then
                For Each iChildNode As TreeNode In theTreeNode.Nodes
                    iChildNode.Collapse()
                Next
            End If
        Catch ex As Exception
            'do nothing
        End Try
    End Sub


    ''' <summary>
    ''' Images are added in Enum.GetNames order (by value) and names starting with "_" are skipped.
    ''' A list position equals its enum value only while the kept values run 0, 1, 2... with no
    ''' gaps.
    ''' </summary>
    Private Sub m_initImageList()

        'creates an imagelist from the AdIcons enumeration
        Dim asm As System.Reflection.Assembly

        asm = Me.GetType.Assembly

        Dim listAD As New ImageList()
        ' Magenta pixels in the bitmaps draw as transparent.
        listAD.TransparentColor = System.Drawing.Color.Magenta

        'Create icon list from AdIcons
        Dim sNamesArray() As String = System.Enum.GetNames(GetType(AdIcons.IconTypes))
        Dim sImageName As String
        Dim tmpBitmap As System.Drawing.Bitmap

        'Add all icons to the imagelist
        For Each sImageName In sNamesArray
            If Strings.Left(sImageName, 1) <> "_" Then
                ' Each enum name needs an embedded resource "ZendeVex.Products.<name>.bmp". If one
                ' is missing, the Bitmap constructor fails and the view cannot be created.
                tmpBitmap = New System.Drawing.Bitmap(asm.GetManifestResourceStream("ZendeVex.Products." & sImageName & ".bmp"))
                listAD.Images.Add(tmpBitmap)
            End If
        Next

        _imageListAD = listAD
        ImageList = _imageListAD

        ' Image used for nodes that do not set their own index.
        ImageIndex = 1
    End Sub

    Public ReadOnly Property GetCurrentIndex() As Integer
        Get
            Return iCurrentIndex
        End Get
    End Property

    ''' <summary>
    ''' Steps through the images and wraps to 0 after the last. Example: with 5 images, index 4
    ''' moves to 0.
    ''' </summary>
    Public Function NextImage() As System.Drawing.Image

        iCurrentIndex = iCurrentIndex + 1
        If iCurrentIndex >= _imageListAD.Images.Count Then iCurrentIndex = 0

        Return _imageListAD.Images.Item(iCurrentIndex)
    End Function

    ''' <summary>
    ''' Names the image at the current index, not the next one. An index of -1 gives
    ''' "&lt;invalid&gt;".
    ''' </summary>
    Public Function NextImageName() As String
        'Show Name of Current Index
        If iCurrentIndex < 0 Or iCurrentIndex > _imageListAD.Images.Count Then
            Return "<invalid>"
        End If

        Return System.Enum.Format(GetType(AdIcons.IconTypes), iCurrentIndex, "G")
    End Function

    ''' <summary>
    ''' An out-of-range value resets the current index to -1 and returns Nothing. Otherwise the
    ''' current index moves here, so NextImage continues from it.
    ''' </summary>
    Public Function GetIconByEnum(ByVal n As AdIcons.IconTypes) As System.Drawing.Image
        Dim iIndex As Integer = n
        If iIndex < 0 Or iIndex >= _imageListAD.Images.Count Then
            iCurrentIndex = -1
            Return Nothing
        Else
            iCurrentIndex = iIndex
            Return _imageListAD.Images.Item(iIndex)
        End If
    End Function

    Public Function GetIconByIndex(ByVal iIndex As Integer) As System.Drawing.Image
        If iIndex < 0 Or iIndex >= _imageListAD.Images.Count Then
            iCurrentIndex = -1
            Return Nothing
        Else
            iCurrentIndex = iIndex
            Return _imageListAD.Images.Item(iIndex)
        End If
    End Function



    ''' <summary>
    ''' The base method is not called, so the AfterSelect event is never raised to subscribers.
    ''' </summary>
    Protected Overrides Sub OnAfterSelect(ByVal e As System.Windows.Forms.TreeViewEventArgs)
    End Sub

    ''' <summary>
    ''' Only reports the drag to the application. No drag-and-drop operation is started here.
    ''' </summary>
    Private Sub ADTreeView_ItemDrag(ByVal sender As System.Object, ByVal e As System.Windows.Forms.ItemDragEventArgs) Handles MyBase.ItemDrag
        'A different successful  control MUST be found before Cut Data can be dropped.
        'However, a successful Drop event is not required to move, only to COPY.
        'Any Cut operation will always remove data even if the Drop event fails to occur.

        If Not TypeOf e.Item Is TreeNodeAd Then Exit Sub  'not my node

        'GetData into DataObject only in DragEnter, referenced in DragDrop
        Dim dropObject As TreeNodeAd = CType(e.Item, TreeNodeAd)

        'trigger an application-level event
        If Not (dropObject Is Nothing) Then
            RaiseEvent TreeNodeDragged(dropObject)
        End If
    End Sub

    ''' <summary>
    ''' Fires on every expansion, not only the first. Handlers can use HasDummyChild to avoid
    ''' loading the same children twice.
    ''' </summary>
    Private Sub ADTreeView_BeforeExpand(ByVal sender As System.Object, ByVal e As System.Windows.Forms.TreeViewCancelEventArgs) Handles MyBase.BeforeExpand
        'if the node isn't what we expect we'll simply ignore it and let
        ' other sub-classed TreeViews handle it
        If Not TypeOf e.Node Is TreeNodeAd Then Exit Sub


        'cast node to our custom node object
        Dim iExpandingNode As TreeNodeAd = CType(e.Node, TreeNodeAd)

        'UI NEEDS TO POPULATE CHILDNODE, THEN CALL "ADDCHILD(PARENT, CHILD)"
        RaiseEvent NodeExpanded(iExpandingNode)
    End Sub

End Class
