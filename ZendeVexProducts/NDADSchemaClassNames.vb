''' <summary>
''' Holds six Active Directory schema class names as string constants, with the spelling and casing
''' shown.
''' </summary>
Public Class NDADSchemaClassNames
    Public Const computer As String = "computer"
    Public Const organizationalunit As String = "organizationalunit"
    Public Const container As String = "container"
    Public Const domainDNS As String = "domainDNS"
    Public Const user As String = "user"
    Public Const group As String = "group"
End Class
