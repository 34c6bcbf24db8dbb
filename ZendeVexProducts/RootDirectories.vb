' Keeps a per-domain cache of logged-in root directory entries, keyed by the upper-cased domain
' name, so lookups ignore case. The four-argument GetRootDirectory logs in, forces a bind, and
' caches the entry only if the bind succeeds. The one-argument overload only reads the cache, so
' it returns Nothing until a login for that domain has succeeded. CurrentRootDirectory follows
' whichever domain was added most recently.
Imports System.DirectoryServices

Public Class RootDirectories

    ''' <summary>
    ''' The table stays Nothing until the first successful login creates it.
    ''' </summary>
    Private Shared m_rootDirEnts As Hashtable

    Public Shared CurrentRootDirectory As NdadDirectoryEntry

    Public Overloads Shared Function GetRootDirectory(ByVal domainName As String) As NdadDirectoryEntry
        If m_rootDirEnts Is Nothing Then Return Nothing
        Dim ucdomain As String = domainName.ToUpper
        If m_rootDirEnts.Contains(ucdomain) Then
            Return CType(m_rootDirEnts.Item(ucdomain), NdadDirectoryEntry)
        Else
            Return Nothing
        End If
    End Function

    Public Overloads Shared Function GetRootDirectory(ByVal domainName As String, ByVal userName As String, ByVal password As String, ByRef errorMessage As String) As NdadDirectoryEntry
        Dim rde As NdadDirectoryEntry = UtilsDomain.Login(domainName, userName, password)
        Try
            ' Reading Guid forces a bind, so bad credentials throw here. In that case the entry is
            ' not cached and the exception message is passed back through errorMessage.
            Dim s As String = rde.DirectoryEntry.Guid.ToString 'This should fail if login is invalid
            m_addRootDirectory(rde)
            errorMessage = String.Empty
            Return rde
        Catch ex As Exception
            errorMessage = ex.Message
            Return Nothing
        End Try
    End Function

    Private Shared Sub m_addRootDirectory(ByVal rootDirectoryEntry As NdadDirectoryEntry)
        Dim ucdomain As String = rootDirectoryEntry.DomainName.ToUpper
        If m_rootDirEnts Is Nothing Then
            m_rootDirEnts = New Hashtable
        ElseIf m_rootDirEnts.Contains(ucdomain) Then
            Exit Sub
        End If

        m_rootDirEnts.Add(ucdomain, rootDirectoryEntry)
        RootDirectories.CurrentRootDirectory = rootDirectoryEntry
    End Sub
End Class
