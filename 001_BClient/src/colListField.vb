''' <summary>
''' Holds a list view's column definitions in a DictionaryBase keyed by "k" plus the field's 1-based
''' Index, so each key and Index must stay in step. MoveUp and MoveDown swap neighbours by re-adding
''' both fields under exchanged keys and Index values. GetFromDB loads the definitions for one
''' command number from the columns table in ind order, and SaveToDB replaces that command's rows.
''' ResizeWidth_1 reloads from the database, shrinks oversized widths and saves. SoftUpdate copies
''' widths back from a ListView, and Status folds field names and selection flags into one integer.
''' </summary>
Public Class colListField
    Inherits DictionaryBase

    Private m_TableName As String = "columns"

    Public Function Add(ByVal Name As String, ByVal fName As String, ByVal width As Short, ByVal AttribIndex As Short _
    , ByVal TypeData As LVItemTypes, Optional ByVal Selected As Boolean = False, Optional ByVal Alignment As HorizontalAlignment = HorizontalAlignment.Left) As clsListField

        Dim lf As New clsListField
        With lf
            .Name = Name
            .fName = fName
            .width = width
            .AttribIndex = AttribIndex
            .Selected = Selected
            .Alignment = Alignment
            .TypeData = TypeData
            ' The new field takes position Count + 1, so with three fields it becomes Index 4
            ' under key "k4".
            .Index = Count + 1
            Dictionary.Add("k" & .Index.ToString, lf)
        End With
        Add = lf
        lf = Nothing
    End Function
    ''' <summary>
    ''' Uses the Index already set on the field as the key; a second field with the same Index makes
    ''' Dictionary.Add throw.
    ''' </summary>
    Public Function Add(ByVal lf As clsListField) As Boolean
        Dictionary.Add("k" & lf.Index.ToString, lf)
        Add = True
    End Function

    Default Public ReadOnly Property Item(ByVal IndexKey As Integer) As clsListField
        Get
            If Dictionary.Contains("k" & IndexKey) Then
                Item = Dictionary.Item("k" & IndexKey)
            Else     ' Объект ListField не найден с вашего ключа
                Item = Nothing
            End If
        End Get
    End Property

    ''' <summary>
    ''' Missing keys are ignored. The remaining fields keep their Index values, so positions are not
    ''' renumbered.
    ''' </summary>
    Public Sub Remove(ByVal IndexKey As Integer)
        If Dictionary.Contains("k" & IndexKey) Then
            Call Dictionary.Remove("k" & IndexKey)
        Else
            ' Объект ListField не найден с вашего ключа
        End If
    End Sub

    Public Function CountSelected() As Integer
        Dim tmpSel As Integer = 0
        Dim pair As Object = Dictionary.GetEnumerator()
        For Each pair In Dictionary
            Dim lf As clsListField = pair.value
            If lf.Selected Then tmpSel += 1
        Next
        Return tmpSel
    End Function

    ''' <summary>
    ''' Swaps the field at the given position with the next one. With five fields, MoveDown(2) puts
    ''' the old "k3" field under "k2" with Index 2 and the old "k2" field under "k3" with Index 3.
    ''' The last position or beyond does nothing, and a missing neighbour is swallowed by the catch.
    ''' </summary>
    Public Sub MoveDown(ByVal vntIndexKey As Integer)
        Try
            If vntIndexKey >= Dictionary.Count Then Exit Sub
            Dim ns0 As String = "k" & vntIndexKey
            Dim ns1 As String = "k" & (vntIndexKey + 1)
            Dim lfCur As clsListField = Dictionary.Item(ns0)
            Dim lfNext As clsListField = Dictionary.Item(ns1)

            Call Dictionary.Remove(ns0)
            Call Dictionary.Remove(ns1)

            lfCur.Index = vntIndexKey + 1
            lfNext.Index = vntIndexKey
            Call Dictionary.Add(ns1, lfCur)
            Call Dictionary.Add(ns0, lfNext)
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Mirror of MoveDown that swaps with the previous position; position 1 or lower does nothing.
    ''' </summary>
    Public Sub MoveUp(ByVal vntIndexKey As Integer)
        Try
            If vntIndexKey <= 1 Then Exit Sub
            Dim ns0 As String = "k" & vntIndexKey
            Dim ns1 As String = "k" & (vntIndexKey - 1)
            Dim lfCur As clsListField = Dictionary.Item(ns0)
            Dim lfPrevios As clsListField = Dictionary.Item(ns1)

            Call Dictionary.Remove(ns0)
            Call Dictionary.Remove(ns1)

            lfCur.Index = vntIndexKey - 1
            lfPrevios.Index = vntIndexKey
            Call Dictionary.Add(ns1, lfCur)
            Call Dictionary.Add(ns0, lfPrevios)
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' A missing index gives Nothing, and reading Selected on it throws inside the Try, so the
    ''' result is Nothing both then and for an unselected field.
    ''' </summary>
    Public Function ItemSelected(ByVal vntIndexKey As Integer) As clsListField
        Dim LF As clsListField = Me(vntIndexKey)
        Try
            ItemSelected = IIf(LF.Selected, LF, Nothing)
        Catch ex As Exception
            ItemSelected = Nothing
        End Try
    End Function

    ''' <summary>
    ''' For a selected field, adds each character code of its fName; for an unselected field,
    ''' subtracts it. After each character, XORs the running total with that character's 1-based
    ''' position. A lone selected field "ab" gives 97 xor 1 = 96, then 96 + 98 = 194, and 194 xor 2
    ''' = 192.
    ''' </summary>
    Public Function Status() As Integer
        Dim pair As Object = Dictionary.GetEnumerator()
        Dim tmpStatus As Integer = 0
        For Each pair In Dictionary
            Dim lf As clsListField = pair.value
            With lf
                For i As Integer = 1 To Len(.fName)
                    If .Selected Then
                        tmpStatus += Asc(Mid(.fName, i, 1))
                    Else
                        tmpStatus -= Asc(Mid(.fName, i, 1))
                    End If
                    tmpStatus = tmpStatus Xor i
                Next
            End With
        Next
        Return tmpStatus
    End Function

    ''' <summary>
    ''' Matches on the Name property, not fName, and returns the first hit in enumeration order, or
    ''' Nothing.
    ''' </summary>
    Public Function ItemByName(ByVal fName As String) As clsListField
        ItemByName = Nothing
        Dim LF As clsListField
        Dim enumerator As IDictionaryEnumerator = Dictionary.GetEnumerator
        Do While enumerator.MoveNext
            LF = enumerator.Value
            If LF.Name = fName Then
                ItemByName = LF
                Exit Do
            End If
        Loop
    End Function

    'Return True of False (Succes/Fail)
    Public Function GetFromDB(ByVal CommandNo As Integer) As Boolean
        GetFromDB = False
        ' The collection is emptied before the query, so every failure path leaves it empty.
        Call Dictionary.Clear()
        Dim ns, s, se As String
        Dim dr As Common.DbDataReader
        s = "select * from " & m_TableName & " where cmd=" & CommandNo & " order by ind"
        dr = db.dbSelect(s, False)
        ' A Nothing reader leads to AddTableCOLUMNS. When that reports failure, its message in se
        ' is shown; otherwise the select is retried with True as the second argument.
        If dr Is Nothing Then
            se = ""
            If Not db.AddTableCOLUMNS(se) Then
                MessageBox.Show(se, L_ERR, MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Function
            End If
            dr = db.dbSelect(s, True)
            If dr Is Nothing Then Exit Function
        End If
        If Not dr.HasRows Then
            dr.Close()
            Exit Function
        End If
        Dim lf As clsListField
        Do While dr.Read
            lf = New clsListField
            ' Rows that FromFields rejects are skipped. Positions are numbered from Count + 1, so
            ' Index follows the ind order without gaps.
            If lf.FromFields(dr) Then
                lf.Index = Dictionary.Count + 1
                ns = "k" & lf.Index.ToString
                Dictionary.Add(ns, lf)

            End If
        Loop
        dr.Close()
        lf = Nothing
        ' Success needs at least one loaded field, so an empty result counts as failure.
        GetFromDB = Dictionary.Count > 0
    End Function

    Public Function SaveToDB(ByVal CommandNo As Integer) As Boolean
        SaveToDB = True
        Dim dc As Generic.Dictionary(Of String, Object)
        Dim pair As Object = Dictionary.GetEnumerator()
        Dim lf As clsListField
        ' Deletes this command's rows before reinserting every field. The result ANDs every step,
        ' so one failed insert makes it False while the remaining inserts still run.
        SaveToDB = SaveToDB And db.dbExec("delete from " & m_TableName & " where cmd=" & CommandNo)
        For Each pair In Dictionary
            lf = pair.value

            dc = lf.ToFields
            ' Fields whose ToFields is empty are not written; each of the others gets the command
            ' number added as cmd.
            If dc.Count > 0 Then
                dc.Add("cmd", CommandNo)
                SaveToDB = SaveToDB And db.dbAddNew(m_TableName, dc, True)
            End If
        Next
    End Function

    Public Function ResizeWidth_1(ByVal CommandNo As Integer, ByVal wLV As Integer) As Boolean
        ResizeWidth_1 = False
        ' Reloads from the database first, which discards in-memory width changes.
        If Not GetFromDB(CommandNo) Then Exit Function
        Dim pair As Object = Dictionary.GetEnumerator()

        Dim cntSel As Object = CountSelected()
        If cntSel = 0 Then cntSel = 1
        ' Width per selected column, with a divisor of 1 when none is selected; for wLV 1000 and 4
        ' selected columns, newW is 250.
        Dim newW As Integer = wLV / cntSel
        Dim ALLDIV As Integer = cntSel
        ' ALLDIV counts the selected fields still remaining, including the current one. Any width
        ' above wLV becomes newW. While ALLDIV > 0, a width above ALLDIV * newW / 2, or more than
        ' five times newW, also becomes newW. Example: the first field is selected, so ALLDIV is
        ' 3, and its width 400 exceeds 375, so it drops to 250. These rules apply to unselected
        ' fields too.
        For Each pair In Dictionary
            Dim lf As clsListField = pair.value
            If lf.Selected Then ALLDIV -= 1
            If lf.width > wLV Then
                lf.width = newW
                ResizeWidth_1 = True
            ElseIf ALLDIV > 0 Then
                If lf.width > ALLDIV * newW / 2 Then
                    lf.width = newW
                    ResizeWidth_1 = True
                ElseIf lf.width / newW > 5 Then
                    lf.width = newW
                    ResizeWidth_1 = True
                End If
            End If
        Next
        ' Saves only when some width changed, and then returns the save result.
        If ResizeWidth_1 Then ResizeWidth_1 = Me.SaveToDB(CommandNo)
    End Function

    ''' <summary>
    ''' Copies each ListView column width into the field whose Name equals the column header text.
    ''' Returns True when any match was found, and saves nothing.
    ''' </summary>
    Public Function SoftUpdate(ByRef lv As ListView) As Boolean
        SoftUpdate = False
        Dim pair As Object = Dictionary.GetEnumerator
        Dim LF As clsListField
        For Each pair In Dictionary
            LF = pair.value
            With LF
                For i As Integer = 1 To lv.Columns.Count
                    If lv.Columns.Item(i - 1).Text = .Name Then
                        LF.width = lv.Columns(i - 1).Width
                        SoftUpdate = True
                    End If
                Next
            End With
        Next
    End Function
End Class
