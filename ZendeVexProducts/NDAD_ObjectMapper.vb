''' <summary>
''' Maps a directory schema class name, compared without regard to case, to an icon type or to a
''' prefixed Visio master name. It knows six classes: computer, container, domainDNS, group,
''' organizationalUnit and user. Any other class gives _notAssigned or the bare prefix NDAD_. A
''' Nothing class name throws on ToLower.
''' </summary>
Public Class NDAD_ObjectMapper

	Public Shared Function GetIcon(ByVal schemaClassName As String) As AdIcons.IconTypes
		' Return the IconTypes enumerated type.

		Select Case schemaClassName.ToLower
			Case "computer" : Return AdIcons.IconTypes.computer
			Case "container" : Return AdIcons.IconTypes.container
			Case "domaindns" : Return AdIcons.IconTypes.domainDNS
			Case "group" : Return AdIcons.IconTypes.group
			Case "organizationalunit" : Return AdIcons.IconTypes.organizationalUnit
			Case "user" : Return AdIcons.IconTypes.user
			Case Else : Return AdIcons.IconTypes._notAssigned
		End Select

	End Function


	Public Shared Function GetMasterName(ByVal schemaClassName As String) As String

		' Returns the master name to use in Visio, based
		' on the object's schemaClassName.

		Select Case schemaClassName.ToLower
			Case "computer" : Return "NDAD_Computer"
			Case "container" : Return "NDAD_Container"
			Case "domaindns" : Return "NDAD_Domain"
			Case "group" : Return "NDAD_Group"
			Case "organizationalunit" : Return "NDAD_Organizational unit"
			Case "user" : Return "NDAD_User"
			Case Else : Return "NDAD_"
		End Select


	End Function


End Class
