''' <summary>
''' Four states with fixed Integer values from 0 to 3.
''' </summary>
Public Enum ExpansionStates As Integer
    Expand = 0
    Collapse = 1
    Info = 2
    Ambiguous = 3
End Enum
