Option Strict On
Option Explicit On
Imports System.Runtime.InteropServices
Imports System.Text

Module modGlobal 'PlainText 2-byte Unicode /Notification GEMALTO USE DOS866  / CP=ACP Encoding =unicode

#Region " Код команды(CMD) "
    ''' <summary>
    ''' Command codes are grouped by hundreds and must stay unique. Start and stop do not share an
    ''' order: 311 is before 312, but 503 is after 502.
    ''' </summary>
    Public Const CMD_COLUMNS As Short = 200 ' Формат строки
    Public Const CMD_CREATE As Short = 300 ' Cоздать новый 
    Public Const CMD_IMPORT As Short = 305 ' импорт 
    Public Const CMD_RQ_DOCS_INTERVAL As Short = 310 ' Вывести список (между датами)
    Public Const CMD_RQ_DOCS_DATE_START As Short = 311 ' Вывести список (с даты)
    Public Const CMD_RQ_DOCS_DATE_STOP As Short = 312 ' Вывести список (по дату)
    Public Const CMD_TO_EXCEL As Short = 315 ' отправка данных в EXCEL
    Public Const CMD_CLONE As Short = 500 ' Клонировать выбраный
    Public Const CMD_RQ_SHET_INTERVAL As Short = 501
    Public Const CMD_RQ_SHET_DATE_STOP As Short = 502
    Public Const CMD_RQ_SHET_DATE_START As Short = 503
    Public Const CMD_RQ_DOCS As Short = 504 ' вывести содержимое одного плат. поручения
    Public Const CMD_EDIT As Short = 510 ' Исправить
    Public Const CMD_DELETE As Short = 550 ' Удалить 
    Public Const CMD_DELETE_OLD As Short = 560 ' удалить все платежки в выходном периоде
    Public Const CMD_PRINT As Short = 600 ' Печатать
    Public Const CMD_PRINT_LS As Short = 601 ' печатать по ЛС по списку
    Public Const CMD_PRINT_TAB_LS As Short = 602 ' печатать по всем ЛС в виде таблицы
    Public Const CMD_PRINT_TAB_LS_PERIOD As Short = 603 ' печатать по ЛС по списку + выписка
    Public Const CMD_PRINT_OBR_PERIOD As Short = 604 ' печатать обороты за период
    Public Const CMD_EXPORT As Short = 605 ' печатать за период в файл
    Public Const CMD_PRINT_SHORT_LS As Short = 606
    Public Const CMD_CREA_MSG_ABORT_DOC As Short = 777
    Public Const CMD_PREPARE As Short = 800 ' Готовые к отправки  
    Public Const CMD_SIGN As Short = 810
    Public Const CMD_EXPORT_TO_SIGN As Short = 820
    Public Const CMD_IMPORT_TO_SIGN As Short = 830

#End Region
#Region " Для работы окна"
    'Для открытых окнон 
    Public Const GWL_STYLE As Integer = (-16)
    Public Const ES_NUMBER As Integer = &H2000 'for textboxes
    Public Declare Function SetWindowLong Lib "user32" Alias "SetWindowLongA" (ByVal hWnd As Integer, ByVal nIndex As Integer, ByVal dwNewLong As Integer) As Integer
    Public Declare Function GetWindowLong Lib "user32" Alias "GetWindowLongA" (ByVal hWnd As Integer, ByVal nIndex As Integer) As Integer
#End Region

#Region " Глобальные конструкции "
    Public Const GB_DB_NAME As String = "Client" '/EProbe /НАзвание программы не менять: если Client email is Prilog and It OK!
    ''' <summary>
    ''' Each box carries both backslashes, so it sits between a root path with no trailing backslash
    ''' and a bare file name.
    ''' </summary>
    Public Const GB_IN_BOX As String = "\IN\"
    Public Const GB_IN_TMP_BOX As String = "\IN.TMP\"
    Public Const GB_OUT_BOX As String = "\OUT\"
    Public Const GB_MAIL_BOX As String = "\MAIL\"
    Public Const GB_BAD_SIGN_BOX As String = "\BAD\"
    Public Const GB_BACKUP_BOX As String = "\BACKUP\"
    Public Const GB_FR_BOX As String = "\FR\"
    Public Const GB_DEMO_BOX As String = "\DEMO\"

    ''' <summary>
    ''' The trailing dot leaves room for the extension to be appended.
    ''' </summary>
    Public Const G_PUBLIC_KEY_F_NAME As String = "PUBLIC_K."
    Public Const G_PRIVATE_KEY_F_NAME As String = "PRIVAT_K."
    Public Const G_PUBLIC_KEY_BANK_F_NAME As String = "PUBLIC_B."
    Public Const G_PRIVATE_KEY_BANK_F_NAME As String = "PRIVAT_B."
    Public Const G_BOOK_SERTIF_F_NAME As String = "SERTBOOK."
    Public Const GB_BANK_BIC As String = "045773756" 'чтобы не рабиратся каждый раз из имени файла

    Public Const PASSIVE_LOCAL_IP_PORT0 As Short = 21198 '    Пассив ЗАО ЭР-Телеком Холдинг
    Public Const PASSIVE_LOCAL_IP_PORT1 As Short = 21198 '    Пассив ОАО Ростелеком 
    Public Const PASSIVE_LOCAL_IP_PORT2 As Short = 21198 '    Пассив ЗАО КОМСТАР-Регионы
    ''' <summary>
    ''' The 0 to 2 suffixes pair a port, address and name; entry 3 has a name only.
    ''' </summary>
    Public Const LOCAL_IP_ADDRES0 As String = "203.0.113.18"
    Public Const NAME_IP_ADDRES0 As String = "ЗАО ЭР-Телеком Холдинг"
    Public Const LOCAL_IP_ADDRES1 As String = "203.0.113.74"
    Public Const NAME_IP_ADDRES1 As String = "ОАО Ростелеком"
    Public Const LOCAL_IP_ADDRES2 As String = "203.0.113.205"
    Public Const NAME_IP_ADDRES2 As String = "ЗАО КОМСТАР-Регионы"
    Public Const NAME_IP_ADDRES3 As String = "Произвольный"

    ''' <summary>
    ''' GB_QCOMMA goes between items and GB_QUOTE around the ends, giving 'a','b'.
    ''' </summary>
    Public Const GB_QUOTE As String = "'" 'Код одинарной кавычки
    Public Const GB_QCOMMA As String = "','" 'Код одинарной кавычки + запятая 
    Public Const GB_BORDER As Short = 50 ' Размер строки по умолчанию
    ''' <summary>
    ''' A field or row value must not contain the delimiter of its own layout. Signed data uses "~"
    ''' and CRLF instead of "|" and "}".
    ''' </summary>
    Public Const GB_DELIMITER As String = "|" ' Разделитель
    Public Const GB_DELIMITER_ROW As String = "}"  ' Разделитель строки
    Public Const GB_SIGN_DELIMITER As String = "~"
    Public Const GB_SIGN_DELIMITER_ROW As String = vbCrLf
    Public Const GB_DELIM_SCHET As String = ";" 'Разделитель для вторичных данных
    Public Const CRLF As String = vbCrLf
    Public Const vbChecked As CheckState = CheckState.Checked
    Public Const vbUnchecked As CheckState = CheckState.Unchecked
    Public Const GB_SUMMA_FORMAT As String = "### ### ### ##0.00"
    Public Const GB_DATE_FORMAT As String = "dd.MM.yyyy"
    ''' <summary>
    ''' VB date literals are month/day/year whatever the culture. These bounds mark "no date" and
    ''' the latest date, so compare against them rather than against Nothing.
    ''' </summary>
    Public Const GB_DATE_EMPTY As Date = #1/1/1000#
    Public Const GB_DATE_EMPTY_MAX As Date = #12/31/2099#
    ''' <summary>
    ''' Index 0 is a blank choice, so the real kinds are 1 to 3.
    ''' </summary>
    Public vid_plat() As String = {" ", "электронно", "почтой", "телеграфом"}

    ''' <summary>
    ''' These keys are variables, not constants, so any code can reassign them at run time.
    ''' </summary>
    Public PARAM_COD_CLIENT As String = "K" ' код клиента (только 3 знака)
    Public PARAM_NAME_FILE_EXPORT As String = "F" ' имя файла для экспорта 
    Public PARAM_PSW_CLIENT As String = "P" ' код клиента (только 4 знака)
    Public PARAM_PERIOD As String = "B" ' период рассчета для обменных файлов на нужный период
    Public PARAM_FNAME_CLIENT As String = "*" ' Название клиента 
    Public PARAM_DEBUG_CLIENT As String = "D" ' Режим отладки клиента 

    Public NAME_POSTER As String = "ClientPlus.exe"
    Public NAME_UPDATER As String = "BClientUpdt.exe"
    Public WWW_BANK As String = "http://www.bank.example/bankclient"
    Public WWW_EMAIL As String = "mailto: bankclient@bank.example"

    Public NEW_EXE As String = "exe"
    Public OLD_EXE As String = "old_exe"
    Public StorePath As String = "DorveLix.Net"
    Public Const REGYSTRY_KEY As String = "DorveLix"
    Public Const REGYSTRY_KEY_FORM_SETTING As String = "Form Setting.Net" ' ключ реестара настройки форм
    ''' <summary>
    ''' The trailing backslash lets a value name be appended directly.
    ''' </summary>
    Public Const REGYSTRY_KEY_OPTIONS As String = "DorveLix\Options\"
    Public Const REGYSTRY_KEY_PATH_KEY As String = "Path to keys"
    Public Const REGYSTRY_KEY_PATH_KEY_DOC As String = "Path to keys doc"
    ' Новое сообщение
    Public Const MSG_NEW As String = "Новое"
    ''' <summary>
    ''' The percent signs are part of each token.
    ''' </summary>
    Public Const GB_MSG_HEADER_TYPE As String = "%TYPE%" ' Тип заголовка
    Public Const GB_MSG_SIZE_TYPE As String = "%SIZE%" ' Размер 
    Public Const GB_MSG_INAME_TYPE As String = "%INAME%" ' Имя вх файла
    Public Const GB_MSG_ONAME_TYPE As String = "%ONAME%" ' Имя вых файла
    Public Const GB_MSG_HASH_TYPE As String = "%HASH%" ' Шифр подписи    
    Public Const GB_MSG_TYPE_FILE As String = "FILE" ' Сообщение типа файл

#End Region
#Region " Коды событий"
    ''' <summary>
    ''' Codes are six characters or fewer. Some differ only by case or one letter, as in "удл.С" and
    ''' "удл.Д", so compare them exactly.
    ''' </summary>
    Public Const EV_START As String = "СТАРТ" ' запуск программы
    Public Const EV_STOP As String = "СТОП" ' Остановка программы
    Public Const EV_LOGIN As String = "КЛИЕН"
    Public Const EV_ERR As String = "ОШИБКА"
    Public Const EV_ECP As String = "ЭЦП"
    Public Const EV_ECPDOC As String = "ЭПДОК"
    Public Const EV_INPUT As String = "ВХ"
    Public Const EV_PRINT As String = "ПЕЧАТ"
    Public Const EV_IMPORT As String = "ИМПРТ"
    Public Const EV_SERTIF As String = "СЕРТФ"
    Public Const EV_DELMSG As String = "удл.С"
    Public Const EV_NEWDOC As String = "нов.Д"
    Public Const EV_DELDOC As String = "удл.Д"
    Public Const EV_PREPARE As String = ">БАНК"
    Public Const EV_BDCOPY As String = "копБД"
    Public Const EV_SEANS As String = "ОБМЕН"
    Public Const EV_SEANSEND As String = "СТАТ"
    Public Const EV_NEWNAME As String = "н.НЗВ"
#End Region

End Module
