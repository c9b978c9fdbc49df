Public Enum G_STATUS_DOC As Short
    GB_D_null = -1 ' не определен
    GB_D_SAVE = 0 'сообщение сохранено устаревший код - не используется
    GB_D_ERR = 1 'ошибка проверки документа - документ не заполнен или неверно заполнен
    GB_D_CANCEL = 2 ' сообщение отменено - удалено - помечено уделение - т.е. скрыто из всех списков, но не совсем удалено. 
    GB_D_NO_ERR = 5 'документ проверен и не содержит ошибок. для входного сообщения.
    GB_D_READYTOOUT = 10
    GB_D_SIGN = 10 'документ подписан для исходящего, но еще не отправлен 
    GB_D_SENT = 11 'документ отправлен
    GB_D_MODERCLIENT = 12
    GB_D_RECEIVED = 12 'документ принят к рассмотрению.
    GB_D_RECEIVEDT = 13 ' принят для рассмотрения согласующим.
    GB_D_RECEIVEDTY = 14 'принят для рассмотрения надписывающим
    GB_D_KART = 15
End Enum
Public Enum G_STAT_DOC_LETTER As Short
    GB_SDL_TDOC_ONLY = 16
    GB_SDL_PRINT = 17
    GB_SDL_DISKETTE = 18
    GB_SDL_INTERNETBANK = 19
    GB_SDL_FAX = 20
End Enum
