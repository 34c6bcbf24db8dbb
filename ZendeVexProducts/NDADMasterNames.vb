''' <summary>
''' Holds the display names used as Visio master names for directory objects, listing general
''' directory and site objects first and then Exchange objects. NDAD_DummyMaster matches several of
''' these constants when it chooses an outline. NDAD_Master returns the same texts as string
''' literals from its icon mapping, so changing a value here without changing those literals would
''' split the lookups.
''' </summary>
Public Class NDADMasterNames
	' These are the master names! -- not the same as document names.
#Region " ==== Public const ===="

	''' <summary>
	''' Each value is compared case-sensitively with a master's Name and NameU in NDAD_Master, so
	''' spaces and capital letters must match exactly.
	''' </summary>
	Public Const Domain As String = "Domain"
	Public Const Computer As String = "Computer"
	Public Const User As String = "User"
	Public Const Group As String = "Group"
	Public Const Container As String = "Container"
	Public Const PrintQueue As String = "Print queue"
	Public Const Contact As String = "Contact"
	Public Const OrganizationalUnit As String = "Organizational unit"
	Public Const Policy As String = "Policy"
	Public Const Volume As String = "Volume"
	''' <summary>
	''' Same text as the fallback name that NDAD_Master gives to icon types without a master of
	''' their own.
	''' </summary>
	Public Const GenericObject As String = "Generic object"
	Public Const Site As String = "Site"
	Public Const SiteLink As String = "Site link"
	Public Const SiteLinkBridge As String = "Site link bridge"
	Public Const Server As String = "Server"
	Public Const NTDSsiteSettings As String = "NTDS site settings"
	Public Const IPsubnet As String = "IP subnet"
	Public Const CertificateTemplate As String = "Certificate template"
	Public Const LicensingSite As String = "Licensing site"

	Public Const Connection As String = "Connection"
	Public Const DirectoryConnector As String = "Directory connector"
	Public Const ExchangeOrganization As String = "Exchange organization"
	Public Const MessageFormats As String = "Message formats"
	Public Const ExchangeServers As String = "Exchange servers"
	Public Const ExchangeServer As String = "Exchange server"
	Public Const PublicFolders As String = "Public folders"
	Public Const StorageGroup As String = "Storage group"
	Public Const RecipientUpdateService As String = "Recipient update service"
	Public Const RecipientPolicy As String = "Recipient policy"
	Public Const MessageDelivery As String = "Message delivery"
	Public Const POPvirtualServer As String = "POP virtual server"
	Public Const ExchangeVirtualServer As String = "Exchange virtual server"
	Public Const Sessions As String = "Sessions"
	Public Const HTTPvirtualDirectory As String = "HTTP virtual directory"
	Public Const PublicStore As String = "Public store"
	Public Const MailboxStore As String = "Mailbox store"
	Public Const IMAPvirtualServer As String = "IMAP virtual server"
	Public Const NNTPvirtualServer As String = "NNTP virtual server"
#End Region


End Class
