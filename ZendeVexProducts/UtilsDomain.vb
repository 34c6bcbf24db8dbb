' Wraps Windows networking and directory APIs to list the domains visible on the network and to
' bind to a domain's directory with given credentials. GetDomainsInView enumerates domain
' containers through the WNet functions of mpr.dll, restricted to the network provider named in
' the registry, and collects the remote names into an array. Login finds a domain controller
' through DsGetDcName, reads the default naming context from that server's RootDSE, and wraps a
' DirectoryEntry for that context, with the supplied credentials, in an NdadDirectoryEntry.
' Unmanaged enumeration handles and buffers are released in Finally blocks.
Imports System.Runtime.InteropServices
Imports System.IO
Imports Microsoft.Win32
Imports System.DirectoryServices

Public Class UtilsDomain

    ' ################################################################################
    ' # Win32 Native API and Constants
    ' ################################################################################

    ' for WNetOpenEnum (above and elsewhere)
    Private Const RESOURCEDISPLAYTYPE_DOMAIN As Integer = &H1
    ''' <summary>
    ''' Global scope enumerates resources on the network, not local connections.
    ''' </summary>
    Private Const RESOURCE_GLOBALNET As Integer = &H2

    Private Const RESOURCEUSAGE_CONTAINER As Integer = &H2

    ' for WNetEnumResourceW below
    Private Const RESOURCETYPE_ANY As Integer = 0
    ''' <summary>
    ''' WNetEnumResource returns this code when the enumeration is exhausted; it ends the read loop.
    ''' </summary>
    Private Const ERROR_NO_MORE_ITEMS As Long = 259

    ' error codes for DsGetDcName
    Private Const ERROR_SUCCESS As Integer = 0

    ' flags for DsGetDcName
    Private Const DS_FORCE_REDISCOVERY As Integer = &H1

    ''' <summary>
    ''' Receives the block returned by DsGetDcName through Marshal.PtrToStructure, so the field
    ''' order must match the native layout.
    ''' </summary>
    Public Structure DOMAIN_CONTROLLER_INFO
        Public DomainControllerName As String
        Public DomainControllerAddress As String
        Public DomainControllerAddressType As UInteger
        Public DomainGuid As System.Guid
        Public DomainName As String
        Public DnsForestName As String
        Public Flags As UInteger
        Public DcSiteName As String
        Public ClientSiteName As String
    End Structure

    ' http://msdn.microsoft.com/en-us/library/windows/desktop/aa453507(v=vs.85).aspx
    <DllImport("mpr.dll", EntryPoint:="WNetOpenEnumW", ExactSpelling:=True, CharSet:=CharSet.Ansi, SetLastError:=True)> _
    Public Shared Function WNetOpenEnum(ByVal dwScope As Integer, ByVal dwType As Integer, ByVal dwUsage As Integer, ByRef lpNetResource As NETRESOURCE, ByRef lphEnum As IntPtr) As Integer
    End Function

    ''' <summary>
    ''' On input lpcCount is the number of entries requested, and on output the number returned;
    ''' entries are written into lpBuffer, which holds lpBufferSize bytes.
    ''' </summary>
    <DllImport("mpr.dll", EntryPoint:="WNetEnumResourceW", ExactSpelling:=True, CharSet:=CharSet.Ansi, SetLastError:=True)> _
    Public Shared Function WNetEnumResource(ByVal hEnum As IntPtr, ByRef lpcCount As Integer, ByVal lpBuffer As IntPtr, ByRef lpBufferSize As Integer) As Integer
    End Function

    ''' <summary>
    ''' Releases the handle from WNetOpenEnum.
    ''' </summary>
    <DllImport("mpr.dll", EntryPoint:="WNetCloseEnum", ExactSpelling:=True, CharSet:=CharSet.Ansi, SetLastError:=True)> _
    Public Shared Function WNetCloseEnum(ByVal hEnum As IntPtr) As Integer
    End Function

    ''' <summary>
    ''' On success the system allocates the result block, which must be released with
    ''' NetApiBufferFree.
    ''' </summary>
    <DllImport("Netapi32.dll", EntryPoint:="DsGetDcNameA", ExactSpelling:=True, CharSet:=CharSet.Ansi, SetLastError:=True)> _
    Public Shared Function DsGetDcName(ByVal ComputerName As String, _
                                       ByVal DomainName As String, _
                                       ByVal DomainGuid As IntPtr, _
                                       ByVal SiteName As String, _
                                       ByVal Flags As Integer, _
                                       ByRef pDOMAIN_CONTROLLER_INFO As IntPtr) As Integer
    End Function

    ' Syntax reference:
    ' http://msdn.microsoft.com/en-us/library/aa366827(v=vs.85).aspx
    <DllImport("Netapi32.dll", EntryPoint:="NetApiBufferFree", ExactSpelling:=True, CharSet:=CharSet.Ansi, SetLastError:=True)> _
    Public Shared Function NetApiBufferFree(ByVal Buffer As IntPtr) As Integer
    End Function


    ''' <summary>
    ''' Sequential layout keeps the field order the native structure expects; strings are marshaled
    ''' as Unicode.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential, CharSet:=CharSet.Unicode)> _
    Public Structure NETRESOURCE
        Public dwScope As Integer
        Public dwType As Integer
        Public dwDisplayType As Integer
        Public dwUsage As Integer
        Public lpLocalName As String
        Public lpRemoteName As String
        Public lpComment As String
        Public lpProvider As String
    End Structure


    ' ################################################################################
    ' # Private functions
    ' ################################################################################

    Private Shared Function GetDcName(ByVal domain As String) As String
        ' returns the name of a DC in the given domain, prefixed with "\\".
        ' returns an empty name if no DC was found.

        Dim dcInfo As DOMAIN_CONTROLLER_INFO
        ' The pointer stays zero unless the API allocates a block, and the Finally block relies on
        ' that.
        Dim dcInfoPtr As IntPtr = IntPtr.Zero

        Try
            ' Passing Nothing for computer and site starts the lookup from the local computer; the
            ' forced rediscovery skips any cached controller.
            DsGetDcName(Nothing, domain, IntPtr.Zero, Nothing, DS_FORCE_REDISCOVERY, dcInfoPtr)

            ' The structure is copied into managed memory before the Finally block frees the
            ' native buffer, so the returned name remains valid.
            dcInfo = CType(Marshal.PtrToStructure(dcInfoPtr, GetType(DOMAIN_CONTROLLER_INFO)), DOMAIN_CONTROLLER_INFO)
        Catch ex As Exception
            Throw
        Finally
            If Not dcInfoPtr.Equals(IntPtr.Zero) Then
                NetApiBufferFree(dcInfoPtr)
            End If
        End Try

        ' The name begins with "\\", which Login strips.
        Return dcInfo.DomainControllerName
    End Function

    Public Shared Function GetDomainsInView() As String()
        ' Given no parameters, return all Domains

        Dim lpOrigBuffer As IntPtr = IntPtr.Zero
        ' Both pointers start at zero so the Finally block releases only what was actually
        ' acquired.
        Dim hEnum As IntPtr = IntPtr.Zero

        Try
            Dim dwResult As Integer
            Dim dwResultEnum As Integer
            Dim dwBufferSize As Integer
            Dim dwCount As Integer
            Dim i As Integer
            Dim lpbuffer As IntPtr

            ' list where records will be loaded
            Dim lsNetDomains As New ArrayList

            ' we want all Domains
            ' conceptually, we're asking on WNet for the list of Domains (workgroups)
            Dim nr As NETRESOURCE
            nr.dwScope = RESOURCE_GLOBALNET
            nr.dwType = RESOURCETYPE_ANY
            nr.dwDisplayType = RESOURCEDISPLAYTYPE_DOMAIN
            nr.dwUsage = RESOURCEUSAGE_CONTAINER

            ' The provider name of the lanmanworkstation service restricts enumeration to that
            ' provider.
            Dim networkProviderKey As RegistryKey = Registry.LocalMachine.OpenSubKey("System\CurrentControlSet\Services\lanmanworkstation\NetworkProvider")
            nr.lpProvider = networkProviderKey.GetValue("Name").ToString

            ' http://msdn.microsoft.com/en-us/library/aa453943(v=vs.85).aspx
            dwResult = WNetOpenEnum(RESOURCE_GLOBALNET, RESOURCETYPE_ANY, RESOURCEUSAGE_CONTAINER, nr, hEnum)

            If (dwResult <> ERROR_SUCCESS) Then
                Throw New Exception("WNetOpenEnum error " & dwResult.ToString)
            End If

            ' One 16 KB buffer is reused for every batch.
            dwBufferSize = 16384 ' start with a 16k buffer
            lpOrigBuffer = Marshal.AllocHGlobal(dwBufferSize)

            Do
                ' -1 asks for as many entries as fit in the buffer.
                dwCount = -1
                dwResultEnum = WNetEnumResource(hEnum, dwCount, lpOrigBuffer, dwBufferSize)

                ' Any other code throws; the Finally block still closes the handle and frees the
                ' buffer.
                If (dwResultEnum <> ERROR_SUCCESS) And (dwResultEnum <> ERROR_NO_MORE_ITEMS) Then
                    Throw New Exception("WNetEnumResource error " & dwResultEnum.ToString)
                End If

                ' we have a result, let's collect it.
                lpbuffer = lpOrigBuffer

                ' On ERROR_NO_MORE_ITEMS the count is 0, so no entries are read from that call.
                For i = 1 To dwCount
                    nr = CType(Marshal.PtrToStructure(lpbuffer, GetType(NETRESOURCE)), NETRESOURCE)

                    lsNetDomains.Add(nr.lpRemoteName)

                    ' on to the next one:
                    lpbuffer = New IntPtr(lpbuffer.ToInt64 + Marshal.SizeOf(nr))
                Next
            Loop Until (dwResultEnum = ERROR_NO_MORE_ITEMS)

            ' No domains yields Nothing, not an empty array, so callers must test for Nothing.
            If lsNetDomains.Count > 0 Then
                Dim domainsArr(lsNetDomains.Count - 1) As String
                lsNetDomains.CopyTo(domainsArr)
                Return domainsArr
            Else
                Return Nothing
            End If
        Catch ex As Exception
            ' Rethrows to the caller after the Finally block releases the unmanaged resources.
            Throw ex
        Finally
            If Not hEnum.Equals(IntPtr.Zero) Then
                WNetCloseEnum(hEnum)
            End If

            If Not lpOrigBuffer.Equals(IntPtr.Zero) Then
                Marshal.FreeHGlobal(lpOrigBuffer)
            End If
        End Try
    End Function

    ' Returns an NdadDirectoryEntry
    ' domainName - the DNS name of the domain
    Public Shared Function Login(ByVal domainName As String, ByVal userName As String, ByVal password As String) As NdadDirectoryEntry
        ' Any failure in the steps below, including an unreachable controller or a RootDSE read
        ' error, returns Nothing, so callers cannot tell the causes apart.
        Try
            Dim srvName As String = UtilsDomain.GetDcName(domainName)

            ' if the DC wasn't available, srvName = Nothing
            If srvName = "" Then
                srvName = domainName
            Else
                ' Removes the leading "\\", so "\\dc1.example.com" becomes "dc1.example.com".
                srvName = srvName.Substring(2)
            End If

            Dim directoryEntryRoot As New DirectoryEntry()
            ' This entry has no credentials set, so reading its property below binds with the
            ' current security context.
            directoryEntryRoot.Path = "LDAP://" & srvName & "/RootDSE"

            Dim directoryEntryDomain As New DirectoryEntry()
            directoryEntryDomain.Path = "LDAP://" + srvName + "/" + directoryEntryRoot.Properties("defaultNamingContext").Value

            directoryEntryDomain.Username = domainName & "\" & userName
            directoryEntryDomain.Password = password

            ' Secure requests Windows authentication, and Delegation lets the server use these
            ' credentials when it calls other servers.
            directoryEntryDomain.AuthenticationType = AuthenticationTypes.Secure Or AuthenticationTypes.Delegation

            Return New NdadDirectoryEntry(domainName, directoryEntryDomain)
        Catch ex As Exception
            Return Nothing
        End Try
    End Function
End Class
