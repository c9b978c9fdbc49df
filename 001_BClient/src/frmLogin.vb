Imports System.Data.Common

''' <summary>
''' Login: the client code (clncodpred) and the password, checked against client.clnpassword as
''' ChangeP stores it (Mixer of CompanyName and the password, written through dbUpdate).
''' </summary>
Public Class frmLogin
    Private mCode As Integer = 0

    ''' <summary>
    ''' Shows the dialog until a right password or Cancel; returns the client code, or 0. With
    ''' ClientCodPred given the code is fixed.
    ''' </summary>
    Public Function GetPassword(ByVal ClientCodPred As String, ByVal isNoCode As Boolean) As Integer
        If isNoCode Then
            Dim rs As DbDataReader = db.dbSelect("select clncodpred, clnname from client order by clncodpred", True)
            While rs.Read()
                cmbCode.Items.Add(rs(0).ToString.Trim & " " & rs(1).ToString.Trim)
            End While
            rs.Close()
            If cmbCode.Items.Count > 0 Then cmbCode.SelectedIndex = 0
        Else
            cmbCode.Text = ClientCodPred
            cmbCode.Enabled = False
        End If
        If ShowDialog() <> DialogResult.OK Then Return 0
        Return mCode
    End Function

    ''' <summary>
    ''' The same check without a window, for the auto mode (/K= /P=).
    ''' </summary>
    Public Function GetPasswordA(ByRef ClientCodPred As Integer, ByRef psw As String) As Integer
        Return IIf(CheckPassword(ClientCodPred, psw), ClientCodPred, 0)
    End Function

    Private Function CheckPassword(ByVal code As Integer, ByVal psw As String) As Boolean
        Dim rs As DbDataReader = db.dbSelect("select clnpassword from client where clncodpred='" & code & "'", True)
        Dim ok As Boolean = False
        If rs.Read() Then ok = ("" & rs(0).ToString) = Mixer(myFInfo.CompanyName, psw, C_PASW_LENGHT).Replace("'", "`")
        rs.Close()
        Return ok
    End Function

    Private Sub btnOK_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnOK.Click
        Dim code As Integer
        Integer.TryParse(Split(cmbCode.Text.Trim, " ")(0), code)
        If code > 0 AndAlso CheckPassword(code, txPassword.Text.Trim) Then
            mCode = code
            DialogResult = DialogResult.OK
        Else
            MessageBox.Show("Неверный код клиента или " & L_PRL & "ь", L_ERR, MessageBoxButtons.OK, MessageBoxIcon.Warning)
            txPassword.Text = ""
            txPassword.Focus()
        End If
    End Sub
End Class
