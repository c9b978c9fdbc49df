' Handles text entry on the payment document form. It picks a client and fills the client fields,
' sets iNavigator before reusing the cancel handler to step forward or back, and copies the payer
' address on request. It stops Enter from typing into the listed text boxes, and strips line
' breaks from them when a key is released or the field loses focus.
Partial Public Class frmPlatDoc
    Inherits System.Windows.Forms.Form


    Private Sub cmdClnSeek_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdClnSeek.Click
        Dim res2 As clsCorr = ShowListClients(False) 'выбор клиентов  
        isSetuping = True
        ' Focus moves to the purpose field only when ObTextClient accepts the chosen client, and
        ' isSetuping stays raised while the fields are filled.
        If (ObTextClient(res2)) Then
            tNazn.Focus()
        End If
        isSetuping = False
    End Sub

    Private Sub cmdNext_Click(sender As Object, e As EventArgs) Handles cmdNext.Click
        ' Stores the direction in iNavigator, then runs the cancel handler with Nothing for both
        ' sender and e.
        iNavigator = 2
        cmdCancel_Click(Nothing, Nothing)
    End Sub

    Private Sub cmdPrev_Click(sender As Object, e As EventArgs) Handles cmdPrev.Click
        iNavigator = 1
        cmdCancel_Click(Nothing, Nothing)
    End Sub

    Private Sub btnAddr_Click(sender As Object, e As EventArgs) Handles btnAddr.Click
        ' The address is copied only when a non-blank document address is configured and editing
        ' of the requisites is allowed.
        If opt.DocAddr.Trim.Length > 0 AndAlso opt.DocEnableEditRekv Then
            tCNameA.Text = ClientUS.AddrPlat
        End If
    End Sub

    Private Sub txt_KeyDown(sender As Object, e As KeyEventArgs) Handles tNazn.KeyDown, tPriority.KeyDown, _
               tF101.KeyDown, tF104.KeyDown, tF105.KeyDown, tF106.KeyDown, _
               tF107.KeyDown, tF108.KeyDown, tF109.KeyDown, tF110.KeyDown, tNplat.KeyDown, tKPPA.KeyDown, tKPPB.KeyDown, tINNB.KeyDown, _
               tCNameB.KeyDown, tINNA.KeyDown, tF22.KeyDown, tBicA.KeyDown, tBicB.KeyDown, tBNameA.KeyDown, tBNameB.KeyDown, _
               tKschA.KeyDown, tKschB.KeyDown, tCNameA.KeyDown, tStavkaNds.KeyDown
        If e.KeyCode = System.Windows.Forms.Keys.Enter Then
            ' Setting Handled and SuppressKeyPress keeps Enter from reaching the box, so no line
            ' break is typed there.
            e.Handled = True
            e.SuppressKeyPress = True
        End If
    End Sub

    Private Sub ReplC10C13(ByVal sender As Object)
        Try
            Dim T As TextBox = sender
            ' Moves the caret back by the number of removed characters: for "ab" CR LF "cd" with
            ' the caret at 4, l is 6, the new length is 4, and the caret goes to 4 - 2 = 2.
            If T.Text.Contains(vbLf) Or T.Text.Contains(vbCr) Then
                Dim Pos As Integer = T.SelectionStart
                Dim l As Integer = T.Text.Length
                T.Text = T.Text.Replace(vbLf, "").Replace(vbCr, "")
                T.SelectionStart = Pos - (l - T.Text.Length)
            End If

        Catch ex As Exception
        End Try
    End Sub

    Private Sub txt_KeyUp(ByVal sender As Object, e As System.Windows.Forms.KeyEventArgs) Handles tNazn.KeyUp, _
               tPriority.KeyUp, tF101.KeyUp, tF104.KeyUp, tF105.KeyUp, tF106.KeyUp, tF107.KeyUp, tF108.KeyUp, tF109.KeyDown, _
               tF110.KeyUp, tNplat.KeyUp, tKPPA.KeyUp, tKPPB.KeyUp, tINNB.KeyUp, tCNameB.KeyUp, tINNA.KeyUp, tF22.KeyUp, _
               tBicA.KeyUp, tBicB.KeyUp, tBNameA.KeyUp, tBNameB.KeyUp, tKschA.KeyUp, tKschB.KeyUp, tCNameA.KeyUp, _
               tStavkaNds.KeyUp
        ' Runs on key release (the overload below on leaving the field), so pasted breaks are stripped too.
        ReplC10C13(sender)
    End Sub

    Private Sub txt_KeyUp(ByVal sender As Object, e As System.EventArgs) Handles tNazn.Leave, tPriority.Leave, tF101.Leave, _
               tF104.Leave, tF105.Leave, tF106.Leave, tF107.Leave, tF108.Leave, tF109.Leave, tF110.Leave, tNplat.Leave, _
               tKPPA.Leave, tKPPB.Leave, tINNB.Leave, tCNameB.Leave, tINNA.Leave, tF22.Leave, tBicA.Leave, tBicB.Leave, _
               tBNameA.Leave, tBNameB.Leave, tKschA.Leave, tKschB.Leave, tCNameA.Leave, tStavkaNds.Leave

        ReplC10C13(sender)

    End Sub

End Class
