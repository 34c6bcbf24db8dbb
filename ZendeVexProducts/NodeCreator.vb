' Builds trees of NdadNode objects from Active Directory entries for display. Each public entry
' point first gets the domain's root entry, either from the RootDirectories cache or through
' m_getRootDir, which may show a login prompt. It then opens a new DirectoryEntry for the
' requested path, using the root's username and authentication type with the stored password, and
' turns it into a node through m_getNdadNode. Children come either from a group's "member" values
' or from ordinary child entries of six allowed schema classes. Two of the loaders collect
' NodePacket pairs, ask the user with a message box when more than 25 nodes are involved, and only
' then read properties. In demo mode, names and values are masked.
Imports System.DirectoryServices
Imports ZendeVex

Public Class NodeCreator

    ''' <summary>
    ''' Only counts strictly above 25 bring up the prompt, so exactly 25 nodes load without asking.
    ''' </summary>
    Private Const NotificationThreshold As Short = 25
    ''' <summary>
    ''' The {0} placeholder is filled by a plain string Replace in m_proceedWithManyNodesUI.
    ''' </summary>
    Private Const Res_AddManyNodesWarning As String = "This operation will add {0} nodes and might take a while. Would you like to continue?"

    ''' <summary>
    ''' Goes through m_getRootDir, so an uncached domain may open a login prompt; returns
    ''' Nothing when no root entry can be had or the entry is gone from the directory.
    ''' </summary>
    Public Shared Function GetNdadNode(ByVal domainName As String, ByVal adPath As String, ByVal getProperties As Boolean) As NdadNode

        ' The root entry has to be resolved first, because its username and authentication type
        ' are reused when the new entry is opened.
        Dim rde As NdadDirectoryEntry = m_getRootDir(domainName)
        If rde Is Nothing Then Return Nothing
        If Not UtilsAD.DirectoryExists(adPath) Then Return Nothing

        Dim de As DirectoryEntry = rde.DirectoryEntry
        Dim newDe As New DirectoryEntry(adPath, de.Username, CredentialStorage.getPassword, de.AuthenticationType)

        'Get the actual node
        Dim theNode As NdadNode = m_getNdadNode(domainName, newDe, getProperties)
        theNode.HasChildren = m_hasChildren(newDe)
        Return theNode

    End Function

    ''' <summary>
    ''' Rebuilds the part of the tree the user has already expanded under tnadParent. Collapsed tree
    ''' nodes still get their own node but no descendants. This uses the cache only, so a domain
    ''' that has not been logged into returns Nothing and no prompt appears.
    ''' </summary>
    Public Shared Function GetNdadNodeTree(ByVal tnadParent As TreeNodeAd, ByVal getProperties As Boolean) As NdadNode

        Dim deRoot As DirectoryEntry
        Dim domainName As String = tnadParent.DomainName
        Dim entryCount As Integer

        Dim rde As NdadDirectoryEntry = RootDirectories.GetRootDirectory(domainName)
        If rde Is Nothing Then Return Nothing

        deRoot = rde.DirectoryEntry

        Dim newDe As New DirectoryEntry(tnadParent.AdPath, deRoot.Username, CredentialStorage.getPassword, deRoot.AuthenticationType)

        Dim theNode As NdadNode
        Dim theNodePacket As NodePacket
        Dim nodeColl As New ArrayList 'collection of node packets

        'Get the actual node
        theNode = m_getNdadNode(domainName, newDe, getProperties)

        'Add the actual node - parent to collection
        theNodePacket = New NodePacket(theNode, newDe)
        ' The parent packet goes into the collection first, so the property loop below covers it
        ' as well as the descendants.
        nodeColl.Add(theNodePacket)

        'Get any nodes that are expanded already
        m_getNdadNode(domainName, deRoot, theNode, tnadParent, nodeColl)

        'Get count
        entryCount = theNode.DescendantCount

        'Ask the user if we should proceed
        If getProperties Then
            ' The root's properties are read before the prompt, so the root keeps them even if the
            ' user answers No.
            theNode.Properties = m_getProperties(newDe)
        End If

        ' If the user answers Yes, or the count is 25 or less, each packet's node gets properties
        ' from that packet's own entry. If the user answers No, the root's children are cleared.
        ' Example: 30 descendants bring up "This operation will add 30 nodes…", and No returns the
        ' root alone.
        If m_proceedWithManyNodesUI(entryCount) Then
            'Get properties
            If getProperties Then
                For Each theNodePacket In nodeColl
                    theNodePacket.Node.Properties = m_getProperties(theNodePacket.Entry)
                Next
            End If
        Else
            theNode.Children.Clear()
        End If

        Return theNode

    End Function

    ''' <summary>
    ''' Reopens the path of an existing NdadDirectoryEntry with fresh credentials and loads one
    ''' level of children. There is no prompt, and when getProperties is set each child's properties
    ''' are read at once.
    ''' </summary>
    Public Shared Function GetNdadNodeWithImmediateChildren(ByRef ndeNode As NdadDirectoryEntry, ByVal getProperties As Boolean) As NdadNode
        If ndeNode Is Nothing Then Return Nothing
        Dim de As DirectoryEntry = ndeNode.DirectoryEntry
        Dim domainName As String = ndeNode.DomainName
        Dim newDe As New DirectoryEntry(de.Path, de.Username, CredentialStorage.getPassword, de.AuthenticationType)
        Dim theNode As NdadNode = m_getNdadNode(domainName, newDe, getProperties)
        theNode.Children = m_getChildNodes(domainName, newDe, getProperties)
        Return theNode
    End Function

    ''' <summary>
    ''' Uses only the cached root, so an uncached domain returns Nothing. There is no existence
    ''' check and no prompt.
    ''' </summary>
    Public Shared Function GetNdadNodeWithImmediateChildren(ByVal domainName As String, ByVal adPath As String, ByVal getProperties As Boolean) As NdadNode

        Dim rde As NdadDirectoryEntry = RootDirectories.GetRootDirectory(domainName)
        If rde Is Nothing Then Return Nothing
        Dim de As DirectoryEntry = rde.DirectoryEntry

        Dim newDe As New DirectoryEntry(adPath, de.Username, CredentialStorage.getPassword, de.AuthenticationType)

        'Get the actual node
        Dim theNode As NdadNode = m_getNdadNode(domainName, newDe, getProperties)

        'Get the child nodes
        theNode.Children = m_getChildNodes(domainName, newDe, getProperties)

        Return theNode

    End Function

    ''' <summary>
    ''' Loads one level of children without properties, asks when there are more than 25, and
    ''' reads their properties only if the user agrees. An uncached domain may open a login
    ''' prompt. Returns Nothing when the entry is gone from the directory.
    ''' </summary>
    Public Shared Function GetNdadNodeWithConfirmedChildren(ByVal domainName As String, ByVal adPath As String, ByVal getProperties As Boolean) As NdadNode

        Dim rde As NdadDirectoryEntry = m_getRootDir(domainName)
        If rde Is Nothing Then Return Nothing
        If Not UtilsAD.DirectoryExists(adPath) Then Return Nothing

        Dim deRoot As DirectoryEntry = rde.DirectoryEntry
        Dim newDe As New DirectoryEntry(adPath, deRoot.Username, CredentialStorage.getPassword, deRoot.AuthenticationType)

        Dim theNode As NdadNode
        Dim theNodePacket As NodePacket
        Dim nodeColl As New ArrayList 'collection of node packets
        Dim entryCount As Integer

        'Get the actual node
        theNode = m_getNdadNode(domainName, newDe, getProperties)

        'Get child nodes
        theNodePacket = New NodePacket(theNode, newDe)
        ' Fills nodeColl with the child packets and sets theNode.Children to the same node
        ' objects.
        m_getChildPackets(theNodePacket, nodeColl)

        'Get count
        entryCount = theNode.Children.Count

        'Ask the user if we should proceed
        If getProperties Then
            theNode.Properties = m_getProperties(newDe)
        End If

        If m_proceedWithManyNodesUI(entryCount) Then
            'Get properties
            If getProperties Then
                For Each theNodePacket In nodeColl
                    theNodePacket.Node.Properties = m_getProperties(theNodePacket.Entry)
                Next
            End If
        Else
            theNode.Children.Clear()
        End If

        Return theNode

    End Function

    ''' <summary>
    ''' Chooses between group and normal children, appends the packets to the shared collection, and
    ''' sets the top node's Children to the same NdadNode instances. Because the packets and the
    ''' tree share these objects, properties assigned later through a packet show up in the tree.
    ''' </summary>
    Private Shared Sub m_getChildPackets(ByRef npTopNode As NodePacket, ByRef npCollection As ArrayList)
        Dim domainName As String = npTopNode.Node.DomainName
        Dim npChildren As ArrayList

        If m_isGroup(npTopNode.Entry) Then
            npChildren = m_getChildPackets_Group(npTopNode)
        Else
            npChildren = m_getChildPackets_Normal(npTopNode)
        End If

        npCollection.AddRange(npChildren)
        Dim ndnChildren As New NDAD_Nodes
        Dim np As NodePacket
        For Each np In npChildren
            ndnChildren.Add(np.Node)
        Next
        npTopNode.Node.Children = ndnChildren

    End Sub

    ''' <summary>
    ''' Pairs a node with the DirectoryEntry it was built from, so its properties can be read later
    ''' without opening the entry again.
    ''' </summary>
    Private Class NodePacket
        Private m_ndn As NdadNode
        Private m_de As DirectoryEntry

        Public ReadOnly Property Node() As NdadNode
            Get
                Return m_ndn
            End Get
        End Property

        Public ReadOnly Property Entry() As DirectoryEntry
            Get
                Return m_de
            End Get
        End Property

        Public Sub New(ByRef theNdadNode As NdadNode, ByRef theDirectoryEntry As DirectoryEntry)
            m_ndn = theNdadNode
            m_de = theDirectoryEntry
        End Sub
    End Class

    ''' <summary>
    ''' Walks the tree depth-first and follows only the TreeNodeAd nodes that are expanded. For each
    ''' child tree node it opens an entry with the root's credentials, builds a node without
    ''' properties, attaches it to ndnParent, records a packet, and then recurses into that child.
    ''' </summary>
    Private Shared Sub m_getNdadNode(ByVal domainName As String, ByRef deRoot As DirectoryEntry, ByRef ndnParent As NdadNode, ByRef tnadParent As TreeNodeAd, ByRef nodePackets As ArrayList)

        Dim deNew As DirectoryEntry
        Dim newNdnParent As NdadNode
        Dim newTnadParent As TreeNodeAd

        If tnadParent.IsExpanded Then
            For Each newTnadParent In tnadParent.Nodes
                deNew = New DirectoryEntry(newTnadParent.AdPath, deRoot.Username, CredentialStorage.getPassword, deRoot.AuthenticationType)
                newNdnParent = m_getNdadNode(domainName, deNew, False)
                ndnParent.AddChild(newNdnParent)
                nodePackets.Add(New NodePacket(newNdnParent, deNew))
                m_getNdadNode(domainName, deRoot, newNdnParent, newTnadParent, nodePackets)
            Next
        End If

    End Sub

    ''' <summary>
    ''' Builds a node from one entry. Reading HasChildren enumerates the entry's children or
    ''' properties, so each call queries the directory.
    ''' </summary>
    Private Shared Function m_getNdadNode(ByVal domainName As String, ByRef de As DirectoryEntry, ByVal getProps As Boolean) As NdadNode
        Dim ndn As New NdadNode(domainName, de.Path)
        ndn.SchemaClassName = de.SchemaClassName
        ndn.Name = de.Name

        'Demo
        Dim dn As String = ndn.DisplayName
        Dim oldCount As Integer = dn.Length
        ' In demo mode the first four characters are kept, each later character becomes "-", and
        ' "Demo: " is prepended. For example, "Accounting" becomes "Demo: Acco------", and "HR"
        ' becomes "Demo: HR".
        If App.NdadLicense.IsDemoMode Then
            If dn.Length > 4 Then
                dn = dn.Substring(0, 4)
                For i As Integer = 4 To oldCount - 1
                    dn &= "-"
                Next
            End If
            ndn.DisplayName = "Demo: " & dn
        End If

        ndn.HasChildren = m_hasChildren(de)
        If getProps Then ndn.Properties = m_getProperties(de)
        Return ndn
    End Function

    Private Shared Function m_hasChildren(ByRef de As DirectoryEntry) As Boolean
        If m_isGroup(de) Then
            Return m_hasChildren_Group(de)
        Else
            Return m_hasChildren_Normal(de)
        End If
    End Function

    Private Shared Function m_isGroup(ByRef de As DirectoryEntry) As Boolean
        ' The class name is compared to "group" without regard to case, so "Group" also counts.
        Return String.Compare(de.SchemaClassName, "group", True) = 0
    End Function

    Private Shared Function m_getChildNodes(ByVal domainName As String, ByRef de As DirectoryEntry, ByVal getProps As Boolean) As NDAD_Nodes
        If m_isGroup(de) Then
            Return m_getChildNodes_Group(domainName, de, getProps)
        Else
            Return m_getChildNodes_Normal(domainName, de, getProps)
        End If
    End Function

    Private Shared Function m_getChildNodes_Group(ByVal domainName As String, ByRef de As DirectoryEntry, ByVal getProps As Boolean) As NDAD_Nodes
        Dim u As String = de.Username
        Dim p As String = CredentialStorage.getPassword
        Dim at As AuthenticationTypes = de.AuthenticationType
        Dim path As String = de.Path
        path = path.Substring(0, path.IndexOf("/", 8) + 1)

        Dim ndns As New NDAD_Nodes
        Dim s As String                 'Property
        Dim v As Object                 'Value
        ' Every property is scanned, but only the values of "member" (matched without regard to
        ' case) are used. Each value is one member's distinguished name.
        For Each s In de.Properties.PropertyNames
            For Each v In de.Properties(s)
                If String.Compare(s, "member", True) = 0 Then
                    Try
                        Dim deMember As New DirectoryEntry(path & v.ToString, u, p, at)
                        Dim ndn As NdadNode = m_getNdadNode(domainName, deMember, getProps)
                        ndns.Add(ndn)
                    Catch ex As Exception

                    End Try
                End If
            Next
        Next

        Return ndns
    End Function

    ''' <summary>
    ''' Same member walk as m_getChildNodes_Group, but nodes are built without properties and
    ''' returned as packets along with their entries.
    ''' </summary>
    Private Shared Function m_getChildPackets_Group(ByRef npTopNode As NodePacket) As ArrayList
        Dim npColl As New ArrayList
        Dim de As DirectoryEntry = npTopNode.Entry
        Dim domainName As String = npTopNode.Node.DomainName

        Dim u As String = de.Username
        Dim p As String = CredentialStorage.getPassword
        Dim at As AuthenticationTypes = de.AuthenticationType
        Dim path As String = de.Path
        path = path.Substring(0, path.IndexOf("/", 8) + 1)

        Dim s As String                 'Property
        Dim v As Object                 'Value
        For Each s In de.Properties.PropertyNames
            For Each v In de.Properties(s)
                If String.Compare(s, "member", True) = 0 Then
                    Try
                        Dim deMember As New DirectoryEntry(path & v.ToString, u, p, at)
                        Dim ndn As NdadNode = m_getNdadNode(domainName, deMember, False)
                        npColl.Add(New NodePacket(ndn, deMember))
                    Catch ex As Exception

                    End Try
                End If
            Next
        Next

        Return npColl
    End Function

    Private Shared Function m_getChildNodes_Normal(ByVal domainName As String, ByRef de As DirectoryEntry, ByVal getProps As Boolean) As NDAD_Nodes
        Dim ndns As New NDAD_Nodes
        Dim deChild As DirectoryEntry
        For Each deChild In de.Children
            ' Children whose class fails m_isNdadEntry, such as a printQueue, are left out of the
            ' tree.
            If m_isNdadEntry(deChild.SchemaClassName) Then
                Dim ndn As NdadNode = m_getNdadNode(domainName, deChild, getProps)
                ndns.Add(ndn)
            End If
        Next

        Return ndns
    End Function

    Private Shared Function m_getChildPackets_Normal(ByRef npTopNode As NodePacket) As ArrayList
        Dim npColl As New ArrayList
        Dim domainName As String = npTopNode.Node.DomainName
        Dim deChild As DirectoryEntry
        For Each deChild In npTopNode.Entry.Children
            If m_isNdadEntry(deChild.SchemaClassName) Then
                Dim ndn As NdadNode = m_getNdadNode(domainName, deChild, False)
                npColl.Add(New NodePacket(ndn, deChild))
            End If
        Next

        Return npColl
    End Function

    ''' <summary>
    ''' props starts as Nothing so that m_setProps creates the collection.
    ''' </summary>
    Private Shared Function m_getProperties(ByRef de As DirectoryEntry) As AdProperties
        Dim props As AdProperties = Nothing
        m_setProps(props, de)
        Return props
    End Function

    ''' <summary>
    ''' Returns the cached root when there is one. Otherwise it shows the login prompt only where
    ''' the license allows: in demo mode only for App.DomainName, with a multi-domain license for
    ''' any domain, and otherwise only for the licensed domain. Any other domain gets Nothing. All
    ''' name comparisons ignore case.
    ''' </summary>
    Private Shared Function m_getRootDir(ByVal domainName As String) As NdadDirectoryEntry
        Dim rde As NdadDirectoryEntry = RootDirectories.GetRootDirectory(domainName)
        If rde Is Nothing Then
            If App.NdadLicense.IsDemoMode Then
                If String.Compare(domainName, App.DomainName, True) = 0 Then
                    rde = LoginPopup.GetRootNdadDirectoryEntry(domainName, ZendeVex.Products.App.DefaultUserName)
                End If
            ElseIf App.NdadLicense.IsMultiDomain Then
                rde = LoginPopup.GetRootNdadDirectoryEntry(domainName, ZendeVex.Products.App.DefaultUserName)
            Else
                If String.Compare(domainName, App.NdadLicense.LicensedDomainName, True) = 0 Then
                    rde = LoginPopup.GetRootNdadDirectoryEntry(domainName, ZendeVex.Products.App.DefaultUserName)
                End If
            End If
        End If
        Return rde
    End Function

    ''' <summary>
    ''' A group counts as having children as soon as it has a member attribute.
    ''' </summary>
    Private Shared Function m_hasChildren_Group(ByVal de As DirectoryEntry) As Boolean
        Dim s As String
        For Each s In de.Properties.PropertyNames
            If String.Compare(s, "member", True) = 0 Then
                Return True
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' The loop stops at the first child of an allowed class, so a container needs only one such
    ''' child to count.
    ''' </summary>
    Private Shared Function m_hasChildren_Normal(ByVal de As DirectoryEntry) As Boolean
        Dim deChild As DirectoryEntry
        For Each deChild In de.Children
            If m_isNdadEntry(deChild.SchemaClassName) Then
                Return True
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' These six classes are the only ones that become nodes.
    ''' </summary>
    Private Shared Function m_isNdadEntry(ByVal schemaClassname As String) As Boolean
        Select Case schemaClassname.ToLower
            Case "computer" : Return True
            Case "container" : Return True
            Case "domaindns" : Return True
            Case "group" : Return True
            Case "organizationalunit" : Return True
            Case "user" : Return True
            Case Else : Return False
        End Select
    End Function

    Private Shared Function m_proceedWithManyNodesUI(ByVal nodeCount As Integer) As Boolean
        Dim proceed As Boolean = True
        ' For counts of 25 or less the method returns True without showing a dialog.
        If nodeCount > NotificationThreshold Then
            Dim msg As String = Res_AddManyNodesWarning
            msg = msg.Replace("{0}", nodeCount.ToString)
            Dim dr As DialogResult = MessageBox.Show(msg, "NetDoc AD", MessageBoxButtons.YesNo)
            If dr = DialogResult.No Then
                proceed = False
            End If
        End If
        Return proceed
    End Function

    ''' <summary>
    ''' Collects one AdProperty per value, sorts them, and adds them to props. A multi-valued
    ''' attribute, such as a group with three members, gives three "member" entries. If anything
    ''' throws, the Catch leaves props without the gathered values.
    ''' </summary>
    Private Shared Sub m_setProps(ByRef props As AdProperties, ByVal de As DirectoryEntry)
        Try
            If props Is Nothing Then props = New AdProperties

            Dim propKeys As New ArrayList
            Dim pkey As String
            For Each key As Object In de.Properties.PropertyNames
                pkey = CStr(key)
                m_setSubProps(pkey, de.Properties(pkey), propKeys)
            Next
            ' The sort depends on how AdProperty compares its instances.
            propKeys.Sort()
            props.AddRange(propKeys)
            propKeys.Clear()
        Catch ex As Exception
        End Try
    End Sub

    Private Shared Sub m_setSubProps(ByVal propName As String, ByVal propValCollection As PropertyValueCollection, ByRef propArray As ArrayList)
        Dim sVal As String
        For Each obVal As Object In propValCollection
            Try
                ' In demo mode every value is replaced with "Demo value". A value whose ToString
                ' fails is skipped, and the other values are still added.
                If App.NdadLicense.IsDemoMode Then
                    sVal = "Demo value"
                Else
                    sVal = obVal.ToString
                End If

                propArray.Add(New AdProperty(propName, sVal))
            Catch ex As Exception
            End Try
        Next
    End Sub

End Class
