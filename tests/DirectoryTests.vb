Imports ZendeVex.Products

''' <summary>Demo mode's login to the domain controller and the nodes read from it.</summary>
Public Class DirectoryTests
    ''' <summary>
    ''' This is the expected AdPath of the domain's root node: the server part followed by the
    ''' domain's distinguished name, and the Sales paths in the tests sit below it.
    ''' </summary>
    Private Const RootPath As String = "LDAP://localhost/DC=example,DC=test"

    ''' <summary>
    ''' xUnit builds a new instance for each test, so every test in this class starts with the
    ''' drawing opened and demo mode switched on.
    ''' </summary>
    Public Sub New()
        OpenDrawing(StartVisio())
        App.NdadLicense.IsDemoMode = True
    End Sub

    ''' <summary>
    ''' Logs in to the shared test domain and also puts the password into the CredentialStorage
    ''' instance. The error text is dropped, so a failed login only shows as a Nothing result.
    ''' </summary>
    Private Shared Function Login() As NdadDirectoryEntry
        Dim errorMessage As String = Nothing
        Dim rde As NdadDirectoryEntry = RootDirectories.GetRootDirectory(Domain, User, Password, errorMessage)
        CredentialStorage.getInstance().Password = Password
        Return rde
    End Function

    <Fact>
    Public Sub DemoLoginGivesTheDomainRootAndItsChildrenWithMaskedNames()
        Dim rde As NdadDirectoryEntry = Login()
        ' The password is not sent in clear: the bind asks for secure authentication.
        Assert.NotEqual(0, rde.DirectoryEntry.AuthenticationType And System.DirectoryServices.AuthenticationTypes.Secure)
        Dim root As NdadNode = NodeCreator.GetNdadNodeWithImmediateChildren(rde, False)

        Assert.Equal(RootPath, root.AdPath)
        Assert.Equal("domainDNS", root.SchemaClassName)
        Assert.True(root.HasChildren)
        Dim names As New List(Of String)
        For Each child As NdadNode In root.Children
            names.Add(child.DisplayName)
        Next
        ' "OU=Sales" has 8 characters: four are kept, four become dashes.
        Assert.Contains("Demo: OU=S----", names)
    End Sub

    <Fact>
    Public Sub WrongOrEmptyPasswordGivesTheServersReasonAndCachesNoRoot()
        ' This is taken before the failed logins: the one-argument overload gives the root already
        ' held for the domain, and the last check requires that the same object survives both
        ' failures.
        Dim before As NdadDirectoryEntry = RootDirectories.GetRootDirectory(Domain)
        Dim errorMessage As String = Nothing
        ' Each failing call fills its own message, so the comparison below checks that an empty
        ' password gives exactly the text that a wrong one gives.
        Dim emptyMessage As String = Nothing

        Assert.Null(RootDirectories.GetRootDirectory(Domain, User, "wrong", errorMessage))
        Assert.NotEmpty(errorMessage)
        Assert.Null(RootDirectories.GetRootDirectory(Domain, User, "", emptyMessage))
        Assert.Equal(errorMessage, emptyMessage)
        Assert.Same(before, RootDirectories.GetRootDirectory(Domain))
    End Sub

    <Fact>
    Public Sub GroupChildrenAreItsMembersAndOtherChildrenOnlyTheShownClasses()
        ' Called only to log the domain in; the node reads below go by domain name and path, not
        ' by the returned entry.
        Login()
        Dim team As NdadNode = NodeCreator.GetNdadNodeWithImmediateChildren(Domain, "LDAP://localhost/CN=Sales Team,OU=Sales,DC=example,DC=test", False)
        Dim members As New List(Of String)
        For Each member As NdadNode In team.Children
            members.Add(member.AdPath)
        Next
        ' A group's children are its members, so the Sales Team node lists exactly two member
        ' paths, with Bob Seller among them.
        Assert.Equal(2, members.Count)
        Assert.Contains("LDAP://localhost/CN=Bob Seller,OU=Sales,DC=example,DC=test", members)

        ' Every child of the domain root must have one of these six schema classes.
        Dim shown As String() = {"computer", "container", "domainDNS", "group", "organizationalUnit", "user"}
        Dim root As NdadNode = NodeCreator.GetNdadNodeWithImmediateChildren(Domain, RootPath, False)
        For Each child As NdadNode In root.Children
            Assert.Contains(child.SchemaClassName, shown)
        Next
    End Sub
End Class

''' <summary>The login that a shape command asks for when its domain is not logged in.</summary>
Public Class LoginPopupTests
    <Fact>
    Public Sub LoginPopupAsksForThePasswordAndGivesTheRoot()
        OpenDrawing(StartVisio())
        Dim rde As NdadDirectoryEntry = Nothing
        ' Answer runs the second action and handles the LoginPopup with the first; asked must come
        ' back True.
        Dim asked As Boolean = Answer(Of LoginPopup)(
            Sub(popup)
                ' The user field is already filled in from the user name passed to
                ' GetRootNdadDirectoryEntry, so only the password is typed.
                Assert.Equal(User, FindControl(Of TextBox)(popup, "uxTxtUser").Text)
                FindControl(Of TextBox)(popup, "uxTxtPass").Text = Password
                FindControl(Of Button)(popup, "uxOK").PerformClick()
            End Sub,
            Sub() rde = LoginPopup.GetRootNdadDirectoryEntry(Domain, User))

        Assert.True(asked)
        Assert.Equal(Domain, rde.DomainName)
    End Sub
End Class
