' Finds a Visio master in a drawing by name and falls back to NDAD_DummyMaster to create one when
' none matches. Callers pass either a master name directly or an icon type, which
' _getNameFromIndex first turns into one of the display names. GetOrMakeMaster also stores the
' drawing's Visio application for GetConnector to use. GetConnector therefore works only after at
' least one GetOrMakeMaster call on the same instance.
Imports Microsoft.Office.Interop

Public Class NDAD_Master

#Region " ==== Class vars ===="

	''' <summary>
	''' Overwritten on each GetOrMakeMaster call and Nothing until the first one.
	''' </summary>
	Private _visApp As Visio.Application

#End Region

#Region " ==== Public methods ===="

	Public Function GetOrMakeMaster( _
				ByVal masterName As String _
				, ByVal visDoc As Visio.Document _
				, ByVal bMetric As Boolean _
				) As Visio.Master

		_visApp = visDoc.Application

		Dim vMaster As Visio.Master

		vMaster = _getFromDoc(masterName, visDoc)

		If Not vMaster Is Nothing Then
			Return vMaster
		Else
			' A new master is created on every call that finds no match, and afterwards the name
			' matches, so later calls return the created master.
			Return NDAD_DummyMaster.MakeDummyMaster(masterName, visDoc, bMetric)
		End If

	End Function

	Public Function GetOrMakeMaster( _
				ByVal adtIndex As AdIcons.IconTypes _
				, ByVal doc As Visio.Document _
				, ByVal bMetric As Boolean _
				) As Visio.Master
		' An icon type without a case in _getNameFromIndex gives Nothing as the name, which is
		' passed on unchanged.
		Return Me.GetOrMakeMaster(_getNameFromIndex(adtIndex), doc, bMetric)
	End Function

	Public Function GetConnector() As Visio.Master
		' Returns the application's connector tool object cast to a master; _visApp must already
		' be set by GetOrMakeMaster.
		Return CType(_visApp.ConnectorToolDataObject, Visio.Master)
	End Function

#End Region

#Region " ==== Private methods ===="

	''' <summary>
	''' Checks the universal name before the local name on each master and returns the first match
	''' in collection order. No match, or an error while walking the collection, gives Nothing, and
	''' the error is logged with its source.
	''' </summary>
	Private Function _getFromDoc(ByVal masterName As String, ByVal doc As Visio.Document) As Visio.Master
		Try

			For Each vMaster As Visio.Master In doc.Masters
				If vMaster.NameU = masterName Then
					Return vMaster
				End If
				If vMaster.Name = masterName Then
					Return vMaster
				End If
			Next

		Catch ex As Exception
			LogFile.AddError(ex.Message, Reflection.MethodBase.GetCurrentMethod.Name, ex.Source)
			Return Nothing
		End Try
	End Function

	''' <summary>
	''' Many icon types share the generic object name because they have no master of their own, and
	''' values without a case give Nothing.
	''' </summary>
	Private Function _getNameFromIndex(ByVal adt As AdIcons.IconTypes) As String

		' Same text as NDADMasterNames.GenericObject, but kept as a local literal, so both must
		' change together.
		Dim genericObjectName As String = "Generic object"

		Select Case adt

			Case AdIcons.IconTypes._notAssigned
				' We have not yet built an icon for this element
				Return genericObjectName

			Case AdIcons.IconTypes.account
				Return genericObjectName

			Case AdIcons.IconTypes.computer
				Return "Computer"

			Case AdIcons.IconTypes.contact
				Return "Contact"

			Case AdIcons.IconTypes.container
				Return "Container"

			Case AdIcons.IconTypes.domainDNS
				Return "Domain"

			Case AdIcons.IconTypes.domainPolicy
				Return "Policy"

			Case AdIcons.IconTypes.group
				Return "Group"

			Case AdIcons.IconTypes.licenseSiteSettings
				Return "Licensing site"

			Case AdIcons.IconTypes.msExchAddressListService
				Return genericObjectName

			Case AdIcons.IconTypes.msExchContentConfigContainer
				Return genericObjectName

			Case AdIcons.IconTypes.msExchMessageDeliveryConfig
				Return genericObjectName

			Case AdIcons.IconTypes.msExchOrganisationContainer
				Return "Exchange organization"

			Case AdIcons.IconTypes.msExchPFTree
				Return genericObjectName

			Case AdIcons.IconTypes.msExchPrivateMDB
				Return genericObjectName

			Case AdIcons.IconTypes.msExchProtocolCfgHTTPVirtualDirectory
				Return "HTTP virtual directory"

			Case AdIcons.IconTypes.msExchProtocolCfgPOPSessions
				Return genericObjectName

			Case AdIcons.IconTypes.msExchPublicMDB
				Return genericObjectName

			Case AdIcons.IconTypes.msExchRecipientPolicy
				Return "Recipient policy"

			Case AdIcons.IconTypes.msExchServer
				Return "Exchange server"

			Case AdIcons.IconTypes.msExchServersContainer
				Return "Exchange servers"

			Case AdIcons.IconTypes.msExchStorageGroup
				Return genericObjectName

			Case AdIcons.IconTypes.nTDSSiteSettings
				Return "NTDS site settings"

			Case AdIcons.IconTypes.organizationalUnit
				Return "Organizational unit"

			Case AdIcons.IconTypes.pkICertificateTemplate
				Return genericObjectName

			Case AdIcons.IconTypes.printQueue
				Return "Print queue"

			Case AdIcons.IconTypes.protocolCfgHTTPServer
				Return genericObjectName

			Case AdIcons.IconTypes.protocolCfgIMAPServer
				Return "IMAP virtual server"

			Case AdIcons.IconTypes.protocolCfgNNTPServer
				Return "NNTP virtual server"

			Case AdIcons.IconTypes.protocolCfgPOPServer
				Return genericObjectName

			Case AdIcons.IconTypes.rRASAdministrationConnectionPoint
				Return genericObjectName

			Case AdIcons.IconTypes.server
				Return "Server"

			Case AdIcons.IconTypes.site
				Return genericObjectName

			Case AdIcons.IconTypes.sitelink
				Return "Site link"

			Case AdIcons.IconTypes.subnet
				Return genericObjectName
			Case AdIcons.IconTypes.user
				Return "User"
			Case AdIcons.IconTypes.volume
				Return "Volume"

			Case Else
				Return Nothing

		End Select

	End Function

#End Region

End Class
