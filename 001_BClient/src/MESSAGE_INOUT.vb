''' <summary>
''' Message direction codes; MESSAGE_OUT and mGB_OUT both equal 2.
''' </summary>
Public Enum MESSAGE_INOUT As Short
    MESAGE_IN = 1
    MESSAGE_OUT = 2
    mGB_OUT = 2
    MESSAGE_OUTPARS = 3

End Enum
