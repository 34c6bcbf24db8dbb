' Replacement for the members of System.DirectoryServices that the add-in calls: Mono's own
' DirectoryEntry throws NotImplementedException from Guid. The LDAP work is handed to Mono's
' Novell.Directory.Ldap. Paths are LDAP://server/DN and LDAP://server/RootDSE. A bind is a simple
' bind whatever AuthenticationType asks for: that library has no Kerberos or NTLM.
Imports Novell.Directory.Ldap

Namespace System.DirectoryServices

    Public Enum AuthenticationTypes
        None = 0
        Secure = 1
        Encryption = 2
        ReadonlyServer = 4
        Anonymous = 16
        FastBind = 32
        Signing = 64
        Sealing = 128
        Delegation = 256
        ServerBind = 512
    End Enum

    ''' <summary>
    ''' An entry of the directory. As on Windows it binds lazily: the first read of its name, class,
    ''' Guid, properties or children binds with its user name and password and reads the entry.
    ''' </summary>
    Public Class DirectoryEntry
        Private Shared ReadOnly _connections As New Dictionary(Of String, LdapConnection)
        Private _attributes As Dictionary(Of String, List(Of Object))
        Private _dn As String

        Public Property Path As String = ""
        Public Property Username As String
        Public Property Password As String
        Public Property AuthenticationType As AuthenticationTypes = AuthenticationTypes.Secure

        Public Sub New()
        End Sub

        Public Sub New(ByVal path As String)
            Me.Path = path
        End Sub

        Public Sub New(ByVal path As String, ByVal username As String, ByVal password As String, ByVal authenticationType As AuthenticationTypes)
            Me.Path = path
            Me.Username = username
            Me.Password = password
            Me.AuthenticationType = authenticationType
        End Sub

        Private Sub New(ByVal server As String, ByVal entry As LdapEntry, ByVal parent As DirectoryEntry)
            Me.New("LDAP://" & server & "/" & entry.DN, parent.Username, parent.Password, parent.AuthenticationType)
            _load(entry)
        End Sub

        Public Shared Function Exists(ByVal path As String) As Boolean
            Try
                Return New DirectoryEntry(path)._read() IsNot Nothing
            Catch ex As LdapException
                Return False
            End Try
        End Function

        ''' <summary>The relative name of the entry, such as CN=Users.</summary>
        Public ReadOnly Property Name As String
            Get
                _ensure()
                Dim rdn As String = _dn.Split(","c)(0)
                Return rdn
            End Get
        End Property

        ''' <summary>The most specific class: Active Directory lists objectClass from top down.</summary>
        Public ReadOnly Property SchemaClassName As String
            Get
                _ensure()
                Dim classes As List(Of Object) = _values("objectClass")
                If classes.Count = 0 Then Return ""
                Return CStr(classes(classes.Count - 1))
            End Get
        End Property

        Public ReadOnly Property Guid As Guid
            Get
                _ensure()
                Dim bytes As List(Of Object) = _values("objectGUID")
                If bytes.Count = 0 Then Return Guid.Empty
                Return New Guid(CType(bytes(0), Byte()))
            End Get
        End Property

        Public ReadOnly Property Properties As PropertyCollection
            Get
                _ensure()
                Return New PropertyCollection(_attributes)
            End Get
        End Property

        ''' <summary>The entries one level down; referrals are skipped.</summary>
        Public ReadOnly Property Children As IEnumerable
            Get
                _ensure()
                Dim list As New List(Of DirectoryEntry)
                For Each entry As LdapEntry In _search(_dn, LdapConnection.SCOPE_ONE)
                    list.Add(New DirectoryEntry(_server, entry, Me))
                Next
                Return list
            End Get
        End Property

        Private ReadOnly Property _server As String
            Get
                Dim rest As String = Path.Substring(Path.IndexOf("//") + 2)
                Return rest.Split("/"c)(0)
            End Get
        End Property

        Private Function _values(ByVal name As String) As List(Of Object)
            If _attributes.ContainsKey(name) Then Return _attributes(name)
            Return New List(Of Object)
        End Function

        Private Sub _ensure()
            If _attributes Is Nothing Then _load(_read())
        End Sub

        Private Function _read() As LdapEntry
            Dim dn As String = Path.Substring(Path.IndexOf("//") + 2)
            dn = If(dn.Contains("/"), dn.Substring(dn.IndexOf("/") + 1), "")
            If String.Compare(dn, "RootDSE", True) = 0 Then dn = ""
            Return _search(dn, LdapConnection.SCOPE_BASE)(0)
        End Function

        ''' <summary>
        ''' Searches over a connection kept open for this server and login, as ADSI keeps them:
        ''' closing one makes Novell abort its reader thread, which Mono does not survive. A
        ''' connection that the server has closed is opened again once.
        ''' </summary>
        Private Function _search(ByVal base As String, ByVal scope As Integer) As List(Of LdapEntry)
            Dim key As String = _server & "|" & Username & "|" & Password
            For attempt As Integer = 1 To 2
                If Not _connections.ContainsKey(key) OrElse Not _connections(key).Connected Then _connections(key) = _connect()
                Dim conn As LdapConnection = _connections(key)
                Try
                    Dim list As New List(Of LdapEntry)
                    Dim results As LdapSearchResults = conn.Search(base, scope, "(objectClass=*)", Nothing, False)
                    While results.hasMore()
                        Try
                            list.Add(results.next())
                        Catch ex As LdapReferralException
                        End Try
                    End While
                    Return list
                Catch ex As LdapException When attempt = 1 AndAlso Not conn.Connected
                    _connections.Remove(key)
                End Try
            Next
            Return Nothing
        End Function

        Private Function _connect() As LdapConnection
            Dim server As String = _server
            Dim port As Integer = 389
            If server.Contains(":") Then
                port = CInt(server.Split(":"c)(1))
                server = server.Split(":"c)(0)
            End If
            Dim conn As New LdapConnection()
            conn.Connect(server, port)
            Try
                If String.IsNullOrEmpty(Username) Then
                ElseIf String.IsNullOrEmpty(Password) Then
                    ' Novell's Bind makes a bind with no password anonymous: sent as it is, the server answers it.
                    Dim reply As LdapResponse = CType(conn.SendRequest(New LdapBindRequest(LdapConnection.Ldap_V3, Username, New SByte() {}, Nothing), Nothing).getResponse(), LdapResponse)
                    If reply.ResultCode <> LdapException.SUCCESS Then Throw New LdapException(LdapException.resultCodeToString(reply.ResultCode), reply.ResultCode, reply.ErrorMessage)
                Else
                    conn.Bind(LdapConnection.Ldap_V3, Username, Password)
                End If
            Catch ex As LdapException
                ' As on Windows, a failed bind says why, in the server's words.
                Throw New Runtime.InteropServices.COMException(ex.Message & ": " & ex.LdapErrorMessage)
            End Try
            Return conn
        End Function

        Private Sub _load(ByVal entry As LdapEntry)
            _dn = entry.DN
            _attributes = New Dictionary(Of String, List(Of Object))(StringComparer.OrdinalIgnoreCase)
            For Each attr As LdapAttribute In entry.getAttributeSet()
                Dim values As New List(Of Object)
                If String.Compare(attr.Name, "objectGUID", True) = 0 OrElse String.Compare(attr.Name, "objectSid", True) = 0 Then
                    For Each sb As SByte() In attr.ByteValueArray
                        values.Add(CType(CType(sb, Array), Byte()))
                    Next
                Else
                    values.AddRange(attr.StringValueArray)
                End If
                _attributes(attr.Name) = values
            Next
        End Sub
    End Class

    Public Class PropertyCollection
        Private ReadOnly _attributes As Dictionary(Of String, List(Of Object))

        Friend Sub New(ByVal attributes As Dictionary(Of String, List(Of Object)))
            _attributes = attributes
        End Sub

        Default Public ReadOnly Property Item(ByVal propertyName As String) As PropertyValueCollection
            Get
                If _attributes.ContainsKey(propertyName) Then Return New PropertyValueCollection(_attributes(propertyName))
                Return New PropertyValueCollection(New List(Of Object))
            End Get
        End Property

        Public ReadOnly Property PropertyNames As ICollection
            Get
                Return New List(Of String)(_attributes.Keys)
            End Get
        End Property
    End Class

    Public Class PropertyValueCollection
        Implements IEnumerable

        Private ReadOnly _values As List(Of Object)

        Friend Sub New(ByVal values As List(Of Object))
            _values = values
        End Sub

        ''' <summary>Nothing, the one value, or all values as an array.</summary>
        Public ReadOnly Property Value As Object
            Get
                If _values.Count = 0 Then Return Nothing
                If _values.Count = 1 Then Return _values(0)
                Return _values.ToArray()
            End Get
        End Property

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return _values.GetEnumerator()
        End Function
    End Class
End Namespace
