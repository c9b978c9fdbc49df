''' <summary>
''' Short codes one through fifteen that identify document kinds, the last one being DOC_MSG.
''' </summary>
Public Enum DOCS_TYPES As Short
    DOC_PP = 1
    DOC_PT = 2
    DOC_MO = 3
    DOC_DC = 4
    DOC_RO = 5
    DOC_KO = 6
    DOC_PO = 7
    DOC_OB = 8
    DOC_IZ = 9
    DOC_T = 10
    DOC_R = 11
    DOC_IP = 12
    DOC_RC = 13
    DOC_BO = 14
    DOC_MSG = 15
End Enum
