''' <summary>
''' Sort direction codes: ascending is zero and descending is one.
''' </summary>
Public Enum LVSortTypes As Short
    lvAscending = 0
    lvDescending = 1
End Enum
