Module bDef

    Public Const LENBUFDATA As Integer = 512                ' Длина фрагмента файла (в байтах)
    Public Const BUFMAXBYTE As Integer = 5130               ' Максимальная длина буфера (в байтах)

    ''' <summary>
    ''' These are public variables, not constants, so any code in the program can reassign them at
    ''' run time.
    ''' </summary>
    Public NEW_EXE As String = "exe"
    Public OLD_EXE As String = "old_exe"


#Region "Общие коды ошибок выполнения функций Клиента"

#Region "Глобальные условные константы"

    Public Const OK As Integer = 0                      ' Нормальное выполнение функции
    Public Const FUNCERROR As Integer = -1              ' Ошибка выполнения функции, на которую надо обратить внимание

    Public Const C_BLOCK_DATA As String = "B"           ' Сигнатура, сопровождающая передаваемый блок данных
    Public Const C_END_DATA As String = "E"             ' Сигнатура окончания передаваемых данных

    ''' <summary>
    ''' Both folder names end in a backslash, so a file or subfolder name can be appended directly
    ''' without adding a separator.
    ''' </summary>
    Public Const GB_MAIL_BOX As String = "MAIL\"        ' Корневой каталог клиент-серверного обмена 
    Public Const GB_BACKUP_BOX As String = "BACKUP\"    ' Каталог архива принятых и отправленных файлов 
    Public Const C_LIMITER As String = "+"              ' Символ разделителя в строке сообщения перед отправкой сообщения

#End Region


    ' ============== Размеры байтовых буферов - переменных длин в примите
    ' ----- Несущая конструкция в Интернет: [10+10+} 
    Public Const MIN_BUFF As Integer = 64               ' МИНимальная длина объекта любого протокола 
    Public Const MAX_PUSH As Integer = 400              ' МАКСимальная длина буфера для приема шифрованной информации

    ' ============== Количество повторных попыток действий с файлами
    Public Const NUM_RETRY_OPEN_FILE As Integer = 3     '3 раза 
    Public Const NUM_RETRY_READ_FILE As Integer = 4     '4 раза ( с учетом "скользящего ")
    Public Const NUM_RETRY_READRECEIVE_FILE As Integer = 3     '3 раза 
    Public Const NUM_RETRY_STARTDATA_FILE As Integer = 3     '3 раза 

    ' ============== Состояния подсистемы Основного Протокола
    Public Const IS_NOTHING As Integer = 0         ' Нет соединения
    Public Const IS_RECEIVE As Integer = 1         ' Идет ПРИЕМ данных
    Public Const IS_SEND As Integer = 2            ' Идет ПЕРЕДАЧА данных
    Public Const IS_CLOSE As Integer = 3           ' ЗАКРЫТИЕ TCP/IP
    Public Const IS_ERROR As Integer = 4           ' ОШИБКА в данных
    Public Const IS_TIMEOUT As Integer = 5           ' ОШИБКА таймаута

    ' ============== Таймауты, ошибки, сеансы
    Public Const TIME_WAIT_MAX As Integer = 999999 
    Public Const TIME_10MS As Integer = 2

    Public Const TIME_WAIT_HELLO As Integer = 5      ' База времени таймаута на ответ приветствия
    Public Const TIME_WAIT_STARTBLOCK As Integer = 10    ' База времени таймаута на ответ перед началом передачи блоков данных
    Public Const TIME_WAIT_READYRECEIVE As Integer = 10    ' База времени таймаута на ответ перед началом передачи файлов
    Public Const TIME_WAIT_ANSWER_BLOCK_DATA As Integer = 10    ' База времени таймаута на ответ данным
    Public Const TIME_WAIT_ANSWER_END_BLOCK_DATA As Integer = 10    ' База времени таймаута на ответ данным

    Public Const MAX_TIME_SEANS As Integer = 100     ' Длительность сеанса в секундах

    ' ============== Типы телеграмм нашего ОСНОВНОГО ПРОТОКОЛА перевода данных (ОТП)
    ' ----- Код типа в 7-й служебный байт кадра 
    Public Const TYP_ERR As Byte = 153        ' ОШИБОЧНЫЙ - информация свидетельствует о нарушении правил основного протокола 
    ''' <summary>
    ''' Message types are Byte, so each code must fit 0 to 255. The regular codes run 48 to 57
    ''' without gaps, while TYP_ERR at 153 lies outside that run.
    ''' </summary>
    Public Const TYP_HELLO As Byte = 48       ' Приветствие
    Public Const TYP_READY As Byte = 49       ' От Сервера Готов к приему телеграмм, содержащих процедуру Авторизации
    Public Const TYP_BYE As Byte = 50         ' Сервер сообщает о Закрытии сеанса с клиентом 
    Public Const TYP_STARTDATA As Byte = 51   ' Старт передачи блоков DATA, сопровождаемых информацией о последнем (этом) файле 
    Public Const TYP_READYRECEIVE As Byte = 52   ' Готовность Сервера для приема файла
    Public Const TYP_BLOCK As Byte = 53       ' Блок 
    Public Const TYP_OK As Byte = 54          ' Гладкий ответ на надлежащий запрос
    Public Const TYP_ENDDATA As Byte = 55     ' Завершение передачи Блоков
    Public Const TYP_ISERROR As Byte = 56     ' Сервер сообщает об ошибке при получении последнего файла
    Public Const TYP_NEXTFILE As Byte = 57    ' Следующий файл


#End Region

#Region "ОШИБКИ ВЫЗОВА ПРОЦЕДУР ПРИЕМА"
    ''' <summary>
    ''' Both values equal FUNCERROR, so a result of -1 alone does not tell which of the three was
    ''' returned.
    ''' </summary>
    Public Const SEND_NOTHING As Integer = -1
    Public Const RECEIVE_NOTHING As Integer = -1
#End Region


#Region "Коды подсиcтемы ПЕРЕДАЧИ"

    ' =================== Схема действий с выделением мест ошибок в подсистеме передачи
    Public Const RETRY_OPEN As Integer = 1           ' Повтор открытия файла
    Public Const RETRY_READ_BLOCK As Integer = 2           ' Повтор чтения блока данных из файла
    Public Const RETRY_SEND_BLOCK As Integer = 3           ' Повтор передачи блока данных
    Public Const RETRY_POSITION As Integer = 4           ' Повтор Позиционирования в файле
    Public Const SEND_END_BLOCK As Integer = 5           ' Передача не полного блока (Меньше ЛенБлок)
    Public Const SCAN_FILES As Integer = 6           ' Сканирование файла/файлов ...
    Public Const RETRY_RECEIVE_BLOCK As Integer = 7           ' Повтор Приема блока

#End Region


#Region "ЭТАПЫ ОБЩЕГО  ОСНОВНОГО ПРОТОКОЛА"
    Public Const PHASE_NOTHING   As Integer = 0        ' Нет
    ''' <summary>
    ''' These phase values equal the message type codes with the same number. PHASE_HELLO to
    ''' PHASE_RECEIVE (48 to 51) match TYP_HELLO to TYP_STARTDATA, and PHASE_SEND and PHASE_OPEN
    ''' coincide with TYP_READYRECEIVE and TYP_BLOCK. Renumbering either set without the other
    ''' breaks that equality.
    ''' </summary>
    Public Const PHASE_HELLO    As Integer = 48        ' См Тип телеграмм
    Public Const PHASE_READY    As Integer = 49        ' См Тип телеграмм
    Public Const PHASE_BYE      As Integer = 50        ' См Тип телеграмм
    Public Const PHASE_RECEIVE  As Integer = 51        ' См Тип телеграмм
    Public Const PHASE_SEND     As Integer = 52
    Public Const PHASE_OPEN     As Integer = 53


#End Region


#Region "События"
    Public Const EVNT_NONE As Integer = 0
    Public Const EVNT_ISSENDRQS As Integer = 1
    Public Const EVNT_ISCONNECT As Integer = 2
    Public Const EVNT_ISBADCLIENT As Integer = 3
    Public Const EVNT_ISCLOSE As Integer = 4
    Public Const EVNT_ISFILESEND As Integer = 5
    Public Const EVNT_ISFILESENDPROGRESS As Integer = 6
    Public Const EVNT_ISFILERECEIVE As Integer = 7
    Public Const EVNT_ISFILERECEIVEPROGRESS As Integer = 8
    Public Const EVNT_ISERROR As Integer = 9
    Public Const EVNT_ISERROROPENFILE As Integer = 10
    Public Const EVNT_ISERRORREADFILE As Integer = 11
    Public Const EVNT_ISERRORWRITEFILE As Integer = 12
    Public Const EVNT_ISERRORDELETEFILE As Integer = 13
    Public Const EVNT_ISATACK As Integer = 14
    Public Const EVNT_ISERRORPROTOCOL As Integer = 15
    Public Const EVNT_ISFILERECEIVEDUBLE As Integer = 16
    Public Const EVNT_ISERRORCONNECT As Integer = 17
#End Region


#Region "Сообщения фазы отладки и в лог - файл"


    ''' <summary>
    ''' Most of these texts end in a space, and MSG_FILE ends in a hyphen, so a value can be
    ''' appended straight after them.
    ''' </summary>
    Public Const MSG_ERR As String = "Ошибка "
    Public Const MSG_ERR_TELEGRAMM As String = "Неверный тип данных "
    Public Const MSG_ERR_TYP As String = "Ошибка протокола обмена "
    Public Const MSG_ERR_CLIENT As String = "Клиента нет в списке разрешенных! "
    Public Const MSG_ERR_NUM_CLIENT As String = "Ошибка в номере Клиента! "
    Public Const MSG_ERR_TIMEOUT As String = "Вышло время ожидания данных! "

    Public Const MSG_CLIENT As String = "Клиент "

    Public Const MSG_RECEIVE As String = "Принят "
    Public Const MSG_SEND As String = "Передан "
    Public Const MSG_FILE As String = "файл-"
#End Region


#Region "Папки Сервера"
    ''' <summary>
    ''' This name begins with NameInMail, so a plain prefix test for "IN" also matches the temporary
    ''' folder name.
    ''' </summary>
    Public Const NameTempMail As String = "IN.TMP"     ' Этот символьный код папки - временное имя исходящего файла - по нему отличаются временные файлы создаваемые для исходящей почты Клиента
    Public Const NameInMail As String = "IN"
    Public Const NameOutMail As String = "OUT"
    Public Const NameBADMail As String = "BAD"

#End Region

    Public Const LEN_VERSION_STRING As Integer = 30

    ''' <summary>
    ''' C_CLOSE shares the value 0 with OK, IS_NOTHING, PHASE_NOTHING and EVNT_NONE, so these codes
    ''' are only distinguishable by the variable they are compared against.
    ''' </summary>
    Public Const C_CLOSE As Integer = 0              ' Сообщение, разрушающее объект 
    Public Const C_START As Integer = 1              ' Состояние объекта (его поток) начал действовать
    Public Const C_CONNECT As Integer = 2            ' Состояние после "удачной" авторизации


End Module
