''' <summary>
''' Holds the shape IDs of a connector and of the shapes at its begin and end, with -1 meaning an ID
''' is absent. Each setter turns any negative value into -1, so -1 is the only negative value ever
''' stored. HasBeg and HasEnd therefore only compare against -1, and a new item starts with all
''' three IDs absent.
''' </summary>
Public Class VisManyConnectItem
    Private _idConn As Short
    Private _idBeg As Short
    Private _idEnd As Short

    Public Property ConnId() As Short
        Get
            Return _idConn
        End Get
        Set(ByVal Value As Short)
            If Value < 0 Then
                _idConn = -1
            Else
                _idConn = Value
            End If
        End Set
    End Property
    Public Property BegId() As Short
        Get
            Return _idBeg
        End Get
        Set(ByVal Value As Short)
            If Value < 0 Then
                _idBeg = -1
            Else
                _idBeg = Value
            End If
        End Set
    End Property
    Public Property EndId() As Short
        Get
            Return _idEnd
        End Get
        Set(ByVal Value As Short)
            If Value < 0 Then
                _idEnd = -1
            Else
                _idEnd = Value
            End If
        End Set
    End Property

    Public ReadOnly Property HasBeg() As Boolean
        Get
            Return _idBeg <> -1
        End Get
    End Property
    Public ReadOnly Property HasEnd() As Boolean
        Get
            Return _idEnd <> -1
        End Get
    End Property

    Public Sub New()
        _idConn = -1
        _idBeg = -1
        _idEnd = -1
    End Sub
End Class
