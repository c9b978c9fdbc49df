''' <summary>
''' Three error severities, from none at zero up to critical at two.
''' </summary>
Public Enum D_Err_level As Short
    D_Err_none = 0
    D_Err_misc = 1
    D_Err_critical = 2
End Enum
