''' <summary>
''' Holds a universal cell name together with three Short indices.
''' </summary>
Public Structure CellSrc
    Public NameU As String
    Public S As Short
    Public R As Short
    Public C As Short
End Structure
