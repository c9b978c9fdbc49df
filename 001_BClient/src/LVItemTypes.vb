Public Enum LVItemTypes As Short
    lvDate = 0
    lvNumber = 1
    lvBinary = 2
    lvAlphabetic = 3
End Enum
