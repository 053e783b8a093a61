''' <summary>
''' Use this to determine how to do wildcard Searches.
''' </summary>
Public Enum eWildCardSearch
    ''' <summary>
    ''' Numbers are explicit, so stored values keep their meaning if members are reordered.
    ''' </summary>
    None = 0
    StartsWith = 1
    EndsWith = 2
    Contains = 3
End Enum
