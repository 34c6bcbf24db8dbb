' Treats major version 11 of the Visio application as Visio 2003 and tells the professional
' edition apart by a value in the local machine registry. The public checks return False instead
' of throwing on any error.
Imports Microsoft.Win32
Imports Microsoft.Office.Interop

Public Class VisVersion

	Public Shared Function IsVisioPro2003(ByVal visApp As Visio.Application) As Boolean
		Try
			If Not _is2003(visApp) Then Return False

			If _is2003Pro(visApp) Then
				Return True
			Else
				Return False
			End If
		Catch ex As Exception
			Return False
		End Try
	End Function

	Public Shared Function IsVisio2003(ByVal visApp As Visio.Application) As Boolean
		Try
			If Not _is2003(visApp) Then Return False Else Return True
		Catch ex As Exception
			Return False
		End Try
	End Function

	Private Shared Function _is2003(ByVal visApp As Visio.Application) As Boolean
		If _majorVersion(visApp) = 11 Then Return True Else Return False
	End Function

	Private Shared Function _is2003Pro(ByVal visApp As Visio.Application) As Boolean
		Dim key As Microsoft.Win32.RegistryKey
		Dim editionOrdinal As String

		Dim keyLM As Microsoft.Win32.RegistryKey
		keyLM = Registry.LocalMachine

		' A missing version 11 key means no professional edition is recorded, so the result is
		' False.
		key = keyLM.OpenSubKey("Software\Microsoft\Office\11.0\Visio")
		If (key Is Nothing) Then Return False

		Dim sArr() As String = key.GetSubKeyNames()
		Dim s As String
		Dim key2 As Microsoft.Win32.RegistryKey
		' Reads EditionOrdinal from each subkey whose name is four characters long; when several
		' exist, the last one read in enumeration order decides.
		For Each s In sArr
			If Len(s) = 4 Then
				key2 = key.OpenSubKey(s)
				If (key2 Is Nothing = False) Then
					editionOrdinal = CStr(key2.GetValue("EditionOrdinal"))
				End If
			End If
		Next s

		' Only the two listed ordinals count as professional; no matching subkey or no value gives
		' False.
		If (editionOrdinal Is Nothing = False) Then
			If editionOrdinal = "30" Or _
					editionOrdinal = "40" Then ' 40 == Visio 2003 Prof with SP3
				Return True
			Else
				Return False
			End If
		End If

		Return False

	End Function

	Private Shared Function _majorVersion(ByVal visApp As Visio.Application) As Int16
		Dim sVersion As String
		sVersion = visApp.Version
		' The text before the first dot is the major number, so 11.0 gives 11; a non-numeric part
		' throws, which the public callers turn into False.
		Dim retArr() As String = sVersion.Split(".".ToCharArray)
		If Not retArr Is Nothing Then
			Dim n As Int16
			n = CShort(retArr(0))
			Return n
		Else
			Return 0
		End If
	End Function


End Class
