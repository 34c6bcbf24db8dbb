Imports System.DirectoryServices

''' <summary>
''' The root entry of a domain that a login gave, with the domain name it was asked for.
''' </summary>
Public Class NdadDirectoryEntry
    Private m_domainName As String
    Private m_de As DirectoryEntry

    Public Sub New(ByVal domainName As String, ByVal de As DirectoryEntry)
        m_domainName = domainName
        m_de = de
    End Sub

    Public ReadOnly Property DomainName() As String
        Get
            Return m_domainName
        End Get
    End Property

    Public ReadOnly Property DirectoryEntry() As DirectoryEntry
        Get
            Return m_de
        End Get
    End Property
End Class
