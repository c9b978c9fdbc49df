''' <summary>
''' Two Short enums that number list item value kinds, each from zero to three.
''' </summary>
Public Enum LVItemTypes As Short
    lvDate = 0
    lvNumber = 1
    lvBinary = 2
    lvAlphabetic = 3
End Enum
Public Enum LVITEM_TYPES As Short
    LVIT_STRING = 0
    LVIT_INT = 1
    LVIT_DECIMAL = 2
    LVIT_DATETIME = 3
End Enum
