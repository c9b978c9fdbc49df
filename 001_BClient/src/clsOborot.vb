' Holds turnover figures for one account number and operation date and writes them to the oborot
' table. ToDB counts the matching rows. When there is exactly one, it loads that row through
' FromFields and updates it; otherwise it inserts. isEQ decides whether a blank LS gets written.
Imports System.Data.Common
Public Class clsOborot
    Public NSCH As String = ""
    Public InOst, Debet, Credt, OutOst As Decimal
    Public LastDate, LastDatePrev As Date
    Public InOstV, DebetV, CredtV, OutOstV As Decimal
    Public LastDateV As Date = #1/1/1000#
    Public LastDatePrevV As Date
    Public OperDate As Date
    Public LS As String = ""

    Public Function ToDB() As Boolean
        Dim dFields As New Dictionary(Of String, Object)
        Dim rdr As Common.DbDataReader = Nothing

        Dim st, s As String
        st = "oborot"
        ToDB = False
        Try


            Dim ob As New clsOborot
            Dim cou As Integer
            Dim ins As Boolean = True

            s = "from " & st
            ' This one filter, with single quotes in NSCH doubled, drives the count, delete,
            ' select and update, so all four touch the same rows.
            Dim wh As String = " where (nschob = '" & NSCH.Replace("'", "''") & "' And " & DatesSQLWhere(OperDate, #1/1/1000#, "operdate") & " )"


            rdr = db.dbSelect("select count(*) " & s & wh, True)
            cou = 0

            ins = True

            If rdr.HasRows Then
                rdr.Read()


                Integer.TryParse(rdr.Item(0).ToString(), cou)
            End If
            ' With several matching rows, all are deleted and ins stays True, so one new row
            ' replaces them. Exactly one row is loaded into ob and updated. None means a plain
            ' insert.
            If cou > 1 Then
                db.dbExec("delete " & s & wh)
            ElseIf cou = 1 Then
                rdr.Close()
                rdr = db.dbSelect("select * " & s & wh, True)

                If rdr.HasRows Then
                    rdr.Read()
                    ob.FromFields(rdr)


                    ins = False

                End If
            End If
            rdr.Close()


            ' A blank LS is sent only when the amounts differ from ob. On insert ob is a new
            ' instance with zero amounts, so all-zero amounts plus a blank LS means ls is left
            ' out.
            If LS.Trim.Length = 0 Then
                If Not isEQ(ob) Then
                    dFields.Add("ls", LS)
                End If
            Else
                dFields.Add("ls", LS)
            End If

            ' operdate is not written on update, since it is part of the where filter.
            If ins Then dFields.Add("operdate", OperDate)


            dFields.Add("idcln", ClientUS.idClient)
            dFields.Add("nschob", NSCH)

            dFields.Add("updated", Now)

            dFields.Add("lastdat", LastDate)
            dFields.Add("outost", OutOst)
            dFields.Add("debet", Debet)
            dFields.Add("credit", Credt)

            dFields.Add("outostv", OutOstV)

            dFields.Add("lastdatv", LastDateV)
            dFields.Add("lastdato", LastDatePrev)
            dFields.Add("lastdatov", LastDatePrevV)

            Application.DoEvents()

            If ins Then
                ToDB = db.dbAddNew(st, dFields, True)
            Else
                ToDB = db.dbUpdate(st, dFields, wh)
            End If


            Application.DoEvents()


            Exit Function
        Catch ex As Exception
            ' On failure the reader is closed, the error is reported, and ToDB keeps its False
            ' result.
            If rdr IsNot Nothing AndAlso Not rdr.IsClosed Then rdr.Close()
            MSGError(System.Reflection.MethodBase.GetCurrentMethod().ToString & " - " & ex.Message, "", True)

        End Try



    End Function
    ''' <summary>
    ''' The reader must already sit on a row, as ToDB ensures by calling Read first. A missing
    ''' column or bad value reports an error and returns False, and the fields read until then are
    ''' kept.
    ''' </summary>
    Public Function FromFields(ByRef Fields As Common.DbDataReader) As Boolean
        Try
            OutOst = db.getFldDec(Fields.Item("outost"))
            Debet = db.getFldDec(Fields.Item("debet"))
            Credt = db.getFldDec(Fields.Item("credit"))
            OutOstV = db.getFldDec(Fields.Item("outostv"))
          
            LS = Fields.Item("ls").ToString
            NSCH = Fields.Item("nschob").ToString
            OperDate = db.getFldDate(Fields.Item("operdate"))
            LastDate = db.getFldDate(Fields.Item("lastdat"))
            LastDateV = db.getFldDate(Fields.Item("lastdatv"))
            LastDatePrev = db.getFldDate(Fields.Item("lastdato"))
            LastDatePrevV = db.getFldDate(Fields.Item("lastdatov"))
            Return True
        Catch ex As Exception
            MSGError(System.Reflection.MethodBase.GetCurrentMethod().ToString & " - " & L_ERR & " чтения из " & L_BAZA & "ы " & ex.Message, "", True)
            Return False
        End Try

    End Function
    Public Sub Delete()
        
    End Sub


    Private Function isEQ( ByRef ob As clsOborot) As Boolean
        isEQ = False

        If ob Is Nothing Then


        Else
            isEQ = OutOst = ob.OutOst And Debet = ob.Debet And _
                    Credt = ob.Credt And OutOstV = ob.OutOstV
        End If
    End Function
End Class
