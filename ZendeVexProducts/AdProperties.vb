''' <summary>
''' One value of a directory property. Sorting orders properties by name.
''' </summary>
Public Class AdProperty
    Implements IComparable

    Private m_name As String
    Private m_value As String

    Public Sub New(ByVal name As String, ByVal value As String)
        m_name = name
        m_value = value
    End Sub

    Public ReadOnly Property Name() As String
        Get
            Return m_name
        End Get
    End Property

    Public ReadOnly Property Value() As String
        Get
            Return m_value
        End Get
    End Property

    Public Function CompareTo(ByVal obj As Object) As Integer Implements IComparable.CompareTo
        Return String.Compare(m_name, CType(obj, AdProperty).Name)
    End Function
End Class

''' <summary>
''' The properties of a directory object, one AdProperty a value.
''' </summary>
Public Class AdProperties
    Inherits CollectionBase

    Default Public ReadOnly Property Item(ByVal index As Integer) As AdProperty
        Get
            Return CType(InnerList(index), AdProperty)
        End Get
    End Property

    Public Sub AddRange(ByVal props As ICollection)
        InnerList.AddRange(props)
    End Sub

    ''' <summary>
    ''' The names and the values, each joined with the separator, in the same order.
    ''' </summary>
    Public Sub GetLists(ByRef names As String, ByRef values As String, ByVal separator As String)
        Dim nameList As New ArrayList
        Dim valueList As New ArrayList
        For Each prop As AdProperty In InnerList
            nameList.Add(prop.Name)
            valueList.Add(prop.Value)
        Next
        names = String.Join(separator, CType(nameList.ToArray(GetType(String)), String()))
        values = String.Join(separator, CType(valueList.ToArray(GetType(String)), String()))
    End Sub
End Class
