''' <summary>
''' Named Short codes for client functions; maxFunctions and funCount both equal four.
''' </summary>
Public Enum ClientCommonFunctions As Short
funplatd = 0
funSchet = 1
funMess = 2
funEvent = 3
maxFunctions = 4
funCount = 4
End Enum
