''' <summary>
''' Two Short codes, data and info, used for message truncation.
''' </summary>
Public Enum GB_MESSAGE_TRUNCATE As Short
    GB_M_T_DATA = 1
    GB_M_T_INFO = 2
End Enum
