''' <summary>
''' Edit outcome codes: cancel is one and save is two.
''' </summary>
Public Enum G_STATUS_EDIT As Short
    GB_SE_CANCEL = 1
    GB_SE_SAVE = 2
End Enum
