Imports System.Windows.Forms

''' <summary>
''' Tree node for one directory object that carries its path, domain name and icon type. A node can
''' hold a placeholder child so its children can be loaded later.
''' </summary>
Public Class TreeNodeAd
    Inherits TreeNode

    '##################################################################################
    '#    Name: TreeNodeAD.vb
    '# Purpose: Represent an Object in the TreeView from AD infos
    '#          Inherited: Name, Text, SelectedImageIndex, ImageIndex
    '#    Usage: Dim myADTreeNode As TreeNodeAd (instead of TreeNode)
    '# More info on ADSI go to:
    '# msdn.microsoft.com/library/en-us/winsdk/netds_46af.asp
    '# msdn.microsoft.com/library/en-us/winsdk/netds_2pmc.asp
    '# msdn.microsoft.com/library/en-us/winsdk/netds_5xgr.asp
    '##################################################################################

    'member variables
    Private m_adPath As String
    Private m_domainName As String

    Private m_iconType As AdIcons.IconTypes

    Private m_hasDummy As Boolean = False

    Private m_isDummy As Boolean = False


    Public ReadOnly Property AdPath() As String
        Get
            Return m_adPath
        End Get
    End Property


    Public ReadOnly Property DomainName() As String
        Get
            Return m_domainName
        End Get
    End Property

    Public ReadOnly Property HasDummyChild() As Boolean
        Get
            Return m_hasDummy
        End Get
    End Property

    Public ReadOnly Property IconType() As AdIcons.IconTypes
        Get
            Return m_iconType
        End Get
    End Property

    Public ReadOnly Property IsDummy() As Boolean
        Get
            Return m_isDummy
        End Get
    End Property

    'constructors
    Private Sub New()
        'don't allow default instantiation (no paramters in scenario)
    End Sub


    Public Sub New(ByVal name As String, ByVal domainName As String, ByVal adPath As String, _
                   ByVal schemaClassName As String, ByVal hasChildren As Boolean)

        'make sure that Root has adPath starting with "LDAP" for domain.

        m_adPath = adPath
        m_domainName = domainName

        Text = name            'Caption: "Sub"
        SelectedImageIndex = ImageIndex

        'set the icon based on the type of object
        m_iconType = AdIcons.GetIconTypeFromClass(schemaClassName)
        ' The enum value is used directly as the image index, so it must match that icon's
        ' position in the TreeViewAd image list.
        ImageIndex = m_iconType
        SelectedImageIndex = m_iconType

        'indicate to the UI whether the node has children, if we already know...
        If hasChildren Then
            ' The placeholder child makes the expand glyph appear before any real children are
            ' loaded.
            AddDummyChild()
        End If

    End Sub

    Public Sub AddDummyChild()
        'simply creates a new instance of itself as a child
        Dim iChildNode As New TreeNodeAd()
        iChildNode.m_isDummy = True     'indicate that it's a dummy child
        iChildNode.Text = "-----"       'set the caption of the child node
        Nodes.Add(iChildNode)           'add the node to our child list
        m_hasDummy = True               'we now have a dummy node :)
    End Sub

    ''' <summary>
    ''' Clears every child, not just the placeholder. Call it before adding real children, or they
    ''' are removed too.
    ''' </summary>
    Public Sub RemoveDummyChild()
        If m_hasDummy = True Then
            Nodes.Clear()   'remove all the child objects if we have a dummy node
        End If
        m_hasDummy = False
    End Sub

End Class
