''' <summary>
''' Correspondent lookup fields; GB_Corr_RSCH and GB_Corr_sch share the value 2.
''' </summary>
Public Enum G_corr_find As Short
    GB_Corr_id = 0
    GB_Corr_NAME = 1
    GB_Corr_RSCH = 2
    GB_Corr_sch = 2
    GB_Corr_INN = 3
    GB_Corr_ALIAS = 4
End Enum
