Public Enum MESSAGE_INOUT As Short
    MESAGE_IN = 1
    MESSAGE_OUT = 2

End Enum
