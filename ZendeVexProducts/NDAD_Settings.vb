''' <summary>
''' Declares read-only access to a flag and a limit for warning about nodes with too many children.
''' </summary>
Public Class NDAD_Settings
    Private _bWarnTooManyChildren As Boolean
    Private _tooManyChildrenLimit As Integer

    Public Sub New()

    End Sub
    ReadOnly Property WarnTooManyChildren() As Boolean
        Get
        End Get
    End Property

    ReadOnly Property TooManyChildrenLimit() As Integer
        Get
        End Get
    End Property
End Class
