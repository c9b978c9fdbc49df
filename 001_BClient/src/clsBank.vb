' Holds one bank's details and moves them between this object and the bank table through the
' shared db helper. GetFromDB and FindInDB query by id or by BIC prefix, and FromFields fills the
' fields from the current reader row. ToDB inserts or updates a row keyed on BIC plus
' correspondent account, then reads back its bankid. isFill judges completeness, with isFederal
' relaxing the account requirement, and FromFields uses it so that a loaded row only counts when
' it is complete.
Imports System.Collections.Generic
Imports System.Windows.Forms
Imports System.Data.Common
Imports System.Management
Imports System.IO.Ports

''' <summary>
''' Описатель Банка
''' </summary>
''' <remarks></remarks>
Public Class clsBank
    ''' <summary>
    ''' Код Банка
    ''' </summary>
    ''' <remarks></remarks>
    Public IDBank As Integer
    ''' <summary>
    ''' Наименование
    ''' </summary>
    ''' <remarks></remarks>
    Public Name As String = ""
    ''' <summary>
    ''' This is the maximum length ToDB keeps of the trimmed name; lnCity, lnBIC and lnKSCH play the
    ''' same role for their columns.
    ''' </summary>
    Private lnName As Integer = 80
    ''' <summary>
    ''' Бик
    ''' </summary>
    ''' <remarks></remarks>
    Public BIC As String = ""
    Private lnBIC As Integer = 9
    ''' <summary>
    ''' Корр. счет
    ''' </summary>
    ''' <remarks></remarks>
    Public KSCH As String = ""
    Private lnKSCH As Integer = 20
    ''' <summary>
    ''' ИНН банка
    ''' </summary>
    ''' <remarks></remarks>
    Public BINN As String = ""
    Private lnINN As Integer = 12
    ''' <summary>
    ''' Город
    ''' </summary>
    ''' <remarks></remarks>
    Public City As String = ""
    Private lnCity As Integer = 40
    ''' <summary>
    ''' Считать наименование банка со всеми добавлениями
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property GetBankName() As String
        Get
            Dim ix As Integer
            Dim s As String
            ' A comma in Name means it already carries extra parts, so it is returned unchanged.
            ' Otherwise the city is appended up to its first comma, so Name "Bank" with City
            ' "Town, District" gives "Bank, Town".
            ix = InStr(Name, ",")
            If ix > 0 Then
                s = Name
            ElseIf Len(City) > 0 Then
                ix = InStr(City, ",")
                If ix > 0 Then
                    s = Name & ", " & Left(City, ix - 1)
                Else
                    s = Name & ", " & City
                End If
            Else
                s = Name
            End If
            Return s
        End Get
    End Property
    ''' <summary>
    ''' Заполнен ?
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks>
    ''' bic, name, corr
    ''' </remarks>
    Function isFill(Optional ByVal isCity As Boolean = False) As Boolean
        Dim b As Boolean
        ' Name and BIC must be non-blank after trimming, and City only when isCity is True. The
        ' correspondent account is required below only for banks that isFederal rejects.
        b = (Me.Name.Trim.Length > 0 And Me.BIC.Trim.Length > 0) And IIf(isCity, Me.City.Trim.Length > 0, True)
        If Not isFederal() Then
            b = b And (Me.KSCH.Trim.Length > 0)
        End If
        isFill = b
    End Function
    Function GetFromDB(ByVal id As String, Optional ByVal what As String = "id") As Boolean

        Dim UReader As DbDataReader
        Dim q As String = "select * from bank where "

        ' what is matched ignoring case, so "bic" also selects the BIC search. Any other value,
        ' including the empty default, searches by numeric id, and an id that does not parse
        ' becomes 0.
        Select Case what.ToUpper
            Case Is = "BIC"
                q &= " bankbic='" & Replace(id, "'", "''") & "'"
            Case Else
                Dim nid As Integer
                Integer.TryParse(id, nid)
                q &= " bankid=" & nid.ToString
        End Select
        UReader = db.dbSelect(q, True)
        If UReader.HasRows Then
            ' Only the first matching row is used, and success also requires FromFields to accept
            ' the row.
            UReader.Read()
            If FromFields(UReader) Then
                GetFromDB = True
            Else
                GetFromDB = False
            End If
        Else
            GetFromDB = False
        End If
        UReader.Close()
        UReader = Nothing
    End Function
    Function FindInDB(ByVal sbic As String, ByRef aresult() As String) As Boolean
        Try
            FindInDB = False
            ' This gives room for 21 codes, and reading stops once all are filled. IDBank is reset
            ' to 0 only when nothing matches.
            ReDim aresult(20)
            Dim UReader As DbDataReader
            Dim q As String = "select * from bank where bankbic like '" & Replace(sbic, "'", "''") & "%'"
            Dim n As Short = 0
            UReader = db.dbSelect(q, True)
            If UReader.HasRows Then
                While UReader.Read
                    aresult(n) = Trim(UReader("bankbic"))
                    n += 1
                    If n > aresult.Length - 1 Then Exit While
                End While
                ' Keeps just the n matches (a list box takes no empty element).
                ReDim Preserve aresult(n - 1)
            Else
                IDBank = 0
            End If
            UReader.Close()
            UReader = Nothing
            FindInDB = (n > 0)
        Catch ex As Exception
            MessageBox.Show(System.Reflection.MethodBase.GetCurrentMethod.ToString & " - " & ex.Message, L_ERR, MessageBoxButtons.OK, MessageBoxIcon.Error)
            FindInDB = False
        End Try
    End Function
    Function FromFields(ByRef Fields As DbDataReader) As Boolean
        Try
            Integer.TryParse(Fields("bankid"), Me.IDBank)
            Me.Name = "" & Fields("bankname")
            Me.BIC = "" & Fields("bankbic")
            Me.KSCH = "" & Fields("bankksch")
            Me.City = "" & Fields("bankcity")
            ' The row counts only when bankid parses to a positive number and isFill accepts it
            ' without requiring a city.
            If Me.IDBank > 0 And Me.isFill Then
                FromFields = True
            Else
                FromFields = False
            End If
        Catch ex As Exception
            MessageBox.Show(System.Reflection.MethodBase.GetCurrentMethod.ToString & " - " & ex.Message, L_ERR, MessageBoxButtons.OK, MessageBoxIcon.Error)
            FromFields = False
        End Try
    End Function
    Public Function ToDB(Optional ByVal noSearch As Boolean = False) As Integer
        Dim uEntry As New Dictionary(Of String, Object)
        Dim b As Boolean
        Dim UReader As System.Data.Common.DbDataReader
        Dim uWhere As String = ""
        b = False
        Dim b0 As Integer
        Dim bf As Boolean
        Dim iid As Integer
        Dim ffound As Boolean
        ' Rows are matched on the trimmed BIC and correspondent account pair. The same filter is
        ' reused for the existence check, the update and the final id lookup.
        uWhere = " where bankbic = '" & Replace(Me.BIC.Trim, "'", "''") & "' And bankksch = '" & Replace(Me.KSCH.Trim, "'", "''") & "'"
        uEntry.Add("bankname", Left(Trim(Me.Name), lnName))
        uEntry.Add("bankcity", Left(Trim(Me.City), lnCity))
        ' With noSearch a row is inserted without checking for an existing one. Otherwise a match
        ' is updated with name and city only, since its BIC and account already equal the filter.
        If noSearch Then
            uEntry.Add("bankbic", Left(Me.BIC.Trim, lnBIC))
            uEntry.Add("bankksch", Left(Me.KSCH.Trim, lnKSCH))
            b = db.dbAddNew("bank", uEntry, True)
        Else
            bf = False
            UReader = db.dbSelect("select * from bank " & uWhere, True)
            bf = UReader.HasRows
            UReader.Close()
            If Not bf Then
                uEntry.Add("bankbic", Left(Me.BIC.Trim, lnBIC))
                uEntry.Add("bankksch", Left(Me.KSCH.Trim, lnKSCH))
                b = db.dbAddNew("bank", uEntry, True)
            Else
                b = db.dbUpdate("bank", uEntry, uWhere)
            End If
        End If
        ' After a successful write, the bankid is read back by the same filter and stored in
        ' IDBank. The result is that id, or -1 when the write fails or the id is not positive.
        If b Then
            ffound = False
            iid = 0
            UReader = db.dbSelect("select bankid from bank " & uWhere, True)
            If UReader.HasRows Then
                ffound = True
                UReader.Read()
                Integer.TryParse(UReader!bankid, iid)
            Else
                ffound = False
            End If
            UReader.Close()
            If ffound Then
                Me.IDBank = iid
                If Not UReader.IsClosed Then UReader.Close()
                b0 = IIf(Me.IDBank > 0, CInt(Me.IDBank), -1)
            End If
        Else
            b0 = -1
        End If
        UReader = Nothing
        Return b0
    End Function
    Sub FromBank(ByVal bnkFrom As clsBank)
        ' Copies every field, including BINN and IDBank; a Nothing source leaves this instance
        ' unchanged.
        If bnkFrom Is Nothing Then Exit Sub
        With bnkFrom
            Me.BIC = .BIC
            Me.KSCH = .KSCH
            Me.Name = .Name
            Me.City = .City
            Me.BINN = .BINN
            Me.IDBank = .IDBank
        End With
    End Sub
    Function ChkBank(ByVal id As String, Optional ByVal what As String = "") As Boolean
        ' A separate instance is loaded so this object's fields stay untouched, and only the
        ' success flag is returned.
        Dim b As New clsBank
        Dim rc As Boolean = False
        rc = b.GetFromDB(id, what)
        b = Nothing
        Return rc
    End Function
    Function isFederal() As Boolean
        Dim ib As Integer = 0
        Dim rc As Boolean = False
        ' The last three BIC characters are parsed as a number, and a value of 9 or less, or text
        ' that does not parse, counts as federal: "…001" gives 1 and True, "…123" gives 123 and
        ' False.
        Integer.TryParse(Microsoft.VisualBasic.Right(Me.BIC, 3), ib)
        rc = IIf(ib > 9, False, True)
        Return rc
    End Function
    Function getKey() As String
        ' The key is "k" followed by the trimmed BIC and account, and chkKey compares it ignoring
        ' case.
        Return "k" & Me.BIC.Trim & Me.KSCH.Trim
    End Function
    Function chkKey(ByVal skey As String) As Boolean
        Return String.Compare(skey, Me.getKey, True) = 0
    End Function
    Function isMyBank() As Boolean
        Return IIf(Me.BIC = "045773756", True, False)
    End Function
    Function Delete() As Boolean
        ' Nothing is deleted for a bank whose IDBank is 0 or below, and False is returned then.
        If Me.IDBank > 0 Then Return db.dbExec("DELETE FROM bank WHERE bankid = " & CStr(Me.IDBank))
    End Function
End Class
