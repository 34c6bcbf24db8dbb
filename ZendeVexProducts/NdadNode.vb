Imports Microsoft.Office.Interop

''' <summary>
''' One directory object as NodeCreator reads it: its names, path, properties and the children
''' read so far. Children stays Nothing until children are read or added.
''' </summary>
Public Class NdadNode
    Private m_domainName As String
    Private m_adPath As String
    Private m_name As String
    Private m_displayName As String
    Private m_schemaClassName As String
    Private m_hasChildren As Boolean
    Private m_properties As AdProperties
    Private m_children As NDAD_Nodes

    Public Sub New(ByVal domainName As String, ByVal adPath As String)
        m_domainName = domainName
        m_adPath = adPath
    End Sub

    Public ReadOnly Property DomainName() As String
        Get
            Return m_domainName
        End Get
    End Property

    Public ReadOnly Property AdPath() As String
        Get
            Return m_adPath
        End Get
    End Property

    Public Property Name() As String
        Get
            Return m_name
        End Get
        Set(ByVal Value As String)
            m_name = Value
        End Set
    End Property

    ''' <summary>
    ''' The name unless a display name was set, as demo mode does.
    ''' </summary>
    Public Property DisplayName() As String
        Get
            If m_displayName Is Nothing Then Return m_name
            Return m_displayName
        End Get
        Set(ByVal Value As String)
            m_displayName = Value
        End Set
    End Property

    Public Property SchemaClassName() As String
        Get
            Return m_schemaClassName
        End Get
        Set(ByVal Value As String)
            m_schemaClassName = Value
        End Set
    End Property

    Public Property HasChildren() As Boolean
        Get
            Return m_hasChildren
        End Get
        Set(ByVal Value As Boolean)
            m_hasChildren = Value
        End Set
    End Property

    Public Property Properties() As AdProperties
        Get
            Return m_properties
        End Get
        Set(ByVal Value As AdProperties)
            m_properties = Value
        End Set
    End Property

    Public Property Children() As NDAD_Nodes
        Get
            Return m_children
        End Get
        Set(ByVal Value As NDAD_Nodes)
            m_children = Value
        End Set
    End Property

    Public Sub AddChild(ByVal child As NdadNode)
        If m_children Is Nothing Then m_children = New NDAD_Nodes
        m_children.Add(child)
    End Sub

    ''' <summary>
    ''' The children read so far; with recursive, every descendant.
    ''' </summary>
    Public Function ChildCount(ByVal recursive As Boolean) As Integer
        If m_children Is Nothing Then Return 0
        Dim count As Integer = m_children.Count
        If recursive Then
            For Each child As NdadNode In m_children
                count += child.ChildCount(True)
            Next
        End If
        Return count
    End Function

    Public ReadOnly Property DescendantCount() As Integer
        Get
            Return ChildCount(True)
        End Get
    End Property

    ''' <summary>
    ''' Removes the first child whose AD path equals adPath exactly.
    ''' </summary>
    Public Sub PruneChild(ByVal adPath As String)
        If m_children Is Nothing Then Exit Sub
        For Each child As NdadNode In m_children
            If child.AdPath = adPath Then
                m_children.Remove(child)
                Exit Sub
            End If
        Next
    End Sub

    ''' <summary>
    ''' The drawing's master for this node's class, made on the fly when the drawing has none.
    ''' </summary>
    Public Function GetVisioMaster(ByVal visDoc As Visio.Document) As Visio.Master
        Dim iconType As AdIcons.IconTypes = NDAD_ObjectMapper.GetIcon(m_schemaClassName)
        Dim bMetric As Boolean = UtilsVisio.CellResultBool(visDoc.DocumentSheet, MyResources.UserCells.MetricDoc_User)
        Return New NDAD_Master().GetOrMakeMaster(iconType, visDoc, bMetric)
    End Function
End Class
