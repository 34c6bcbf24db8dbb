''' <summary>
''' Maps an Active Directory schema class name to one of the IconTypes icon categories. The input is
''' lower-cased before it is matched, and any class that is not listed falls back to the volume
''' icon. Some enum members, such as printQueue or site, are never returned by this lookup.
''' </summary>
Public Class AdIcons

    Public Enum IconTypes
        ''' <summary>
        ''' Setting this member to -1 makes the following members number from 0, so account is 0 and
        ''' computer is 1.
        ''' </summary>
        _notAssigned = -1
        account
        computer
        contact
        container
        domainDNS
        domainPolicy
        group
        licenseSiteSettings
        msExchAddressListService
        msExchContentConfigContainer
        msExchMessageDeliveryConfig
        msExchOrganisationContainer
        msExchPFTree
        msExchPrivateMDB
        msExchProtocolCfgHTTPVirtualDirectory
        msExchProtocolCfgPOPSessions
        msExchPublicMDB
        msExchRecipientPolicy
        msExchServer
        msExchServersContainer
        msExchStorageGroup
        nTDSSiteSettings
        organizationalUnit
        pkICertificateTemplate
        printQueue
        protocolCfgHTTPServer
        protocolCfgIMAPServer
        protocolCfgNNTPServer
        protocolCfgPOPServer
        rRASAdministrationConnectionPoint
        server
        site
        sitelink
        subnet
        user
        volume
    End Enum

    Public Shared Function GetIconTypeFromClass(ByVal schemaClassName As String) As IconTypes
        ' Because the input is lower-cased, "DomainDNS" and "domaindns" both give domainDNS.
        Dim sClassName As String = schemaClassName.ToLower
        Select Case sClassName
            Case "computer" : Return IconTypes.computer
            Case "container" : Return IconTypes.container
            Case "domaindns" : Return IconTypes.domainDNS
            Case "group" : Return IconTypes.group
            Case "organizationalunit" : Return IconTypes.organizationalUnit
            Case "user" : Return IconTypes.user

            ' builtinDomain shares the domain icon, and msExchSystemObjectsContainer shares the
            ' servers-container icon.
            Case "builtindomain" : Return IconTypes.domainDNS
            Case "container" : Return IconTypes.container
            Case "organizationalUnit" : Return IconTypes.organizationalUnit
            Case "infrastructureUpdate" : Return IconTypes.volume
            Case "lostAndFound" : Return IconTypes.volume
            Case "msexchsystemobjectscontainer" : Return IconTypes.msExchServersContainer
            Case "user" : Return IconTypes.user
            Case "group" : Return IconTypes.group

            ' Any other class, for example "printQueue", falls back to volume.
            Case Else : Return IconTypes.volume
        End Select
    End Function

End Class
