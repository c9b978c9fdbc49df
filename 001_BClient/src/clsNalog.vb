''' <summary>
''' Holds one record of nine text fields in which F101 decides validity: the record counts only when
''' F101 trims to exactly two characters. FromStr reads the fields from one delimited line, starting
''' at a given column, and always ends with Check101. Check101 either clears every field or turns
''' line breaks into spaces. ToStr writes eight fields back out and leaves F22 aside. From copies
''' all nine fields from another instance.
''' </summary>
Public Class clsNalog
    Public F101 As String = ""
    Public F104 As String = ""
    Public F105 As String = ""
    Public F106 As String = ""
    Public F107 As String = ""
    Public F108 As String = ""
    Public F109 As String = ""
    Public F110 As String = ""
    Public F22 As String = ""

    Public Function ToStr(ByVal Delimiter As String, Optional ByVal WithoutEndDelim As Boolean = False) As String
        Dim stmp As String
        ' The length test here does not trim, unlike IsEmptyF101. When F101 is not exactly two
        ' characters, eight zeros keep the column count, e.g. with ";" the result is
        ' "0;0;0;0;0;0;0;0;".
        If Len(F101) = 2 Then
            stmp = F101 & Delimiter & F104 & Delimiter & F105 & Delimiter & F106 & Delimiter & _
            F107 & Delimiter & F108 & Delimiter & F109 & Delimiter & F110
        Else
            stmp = "0" & Delimiter & "0" & Delimiter & "0" & Delimiter & "0" & Delimiter & _
            "0" & Delimiter & "0" & Delimiter & "0" & Delimiter & "0"
        End If
        If Not WithoutEndDelim Then
            stmp = stmp & Delimiter
        End If
        Return stmp
    End Function
    Public Sub FromStr(ByVal sFrom As String, ByVal Delimiter As String, ByVal indFrom As Integer)
        Dim aStr() As String

        Try
            ' Fields come by position from indFrom to indFrom+7. A line too short raises an index
            ' error that is swallowed below, so the fields read so far are kept, and then Check101
            ' runs.
            aStr = sFrom.Split(Delimiter)
            F101 = aStr(indFrom).Trim()
            If Not (IsEmptyF101()) Then
                F104 = aStr(indFrom + 1).Trim()
                F105 = aStr(indFrom + 2).Trim()
                F106 = aStr(indFrom + 3).Trim()
                F107 = aStr(indFrom + 4).Trim()
                F108 = aStr(indFrom + 5).Trim()
                F109 = aStr(indFrom + 6).Trim()

                ' An F109 with no "." or "/" is reshaped by length. Six characters abcdef become
                ' "ab.cd." plus the first two digits of the current year plus "ef". Eight
                ' characters abcdefgh become "ab.cd.efgh". Other lengths stay as they are.
                If InStr(F109, ".") = 0 And InStr(F109, "/") = 0 Then

                    If Len(F109) = 6 Then
                        F109 = Left(F109, 2) & "." & Mid(F109, 3, 2) & "." & Left(Year(Date.Today), 2) & Right(F109, 2)
                    ElseIf Len(F109) = 8 Then
                        F109 = Left(F109, 2) & "." & Mid(F109, 3, 2) & "." & Right(F109, 4)
                    End If

                End If
                F110 = "" & aStr(indFrom + 7).Trim()
            End If
        Catch ex As Exception

        Finally
            Check101()
        End Try


    End Sub
    Public Sub Check101()
        If IsEmptyF101() Then
            F101 = ""
            F104 = ""
            F105 = ""
            F106 = ""
            F107 = ""
            F108 = ""
            F109 = ""
            F110 = ""
            F22 = ""
        Else
            ' CR and LF are replaced separately, so a CRLF pair becomes two spaces.
            F101 = F101.Replace(Chr(10), " ")
            F101 = F101.Replace(Chr(13), " ")

            F104 = F104.Replace(Chr(10), " ")
            F104 = F104.Replace(Chr(13), " ")

            F105 = F105.Replace(Chr(10), " ")
            F105 = F105.Replace(Chr(13), " ")

            F106 = F106.Replace(Chr(10), " ")
            F106 = F106.Replace(Chr(13), " ")

            F107 = F107.Replace(Chr(10), " ")
            F107 = F107.Replace(Chr(13), " ")

            F108 = F108.Replace(Chr(10), " ")
            F108 = F108.Replace(Chr(13), " ")

            F109 = F109.Replace(Chr(10), " ")
            F109 = F109.Replace(Chr(13), " ")

            F110 = F110.Replace(Chr(10), " ")
            F110 = F110.Replace(Chr(13), " ")

            F22 = F22.Replace(Chr(10), " ").Replace(Chr(13), " ")
            
        End If

    End Sub
    Public Function IsEmptyF101() As Boolean

        Return Len(Trim(F101)) <> 2

    End Function

    ''' <summary>
    ''' Nalogfrom must not be Nothing, because each member access in the With block dereferences it.
    ''' </summary>
    Public Sub From(ByVal Nalogfrom As clsNalog)
        With Nalogfrom
            F101 = .F101
            F104 = .F104
            F105 = .F105
            F106 = .F106
            F107 = .F107
            F108 = .F108
            F109 = .F109
            F110 = .F110
            F22 = .F22
        End With
    End Sub
End Class
