' Filter dialog that edits the shared cFILTER object. Load copies its fields into the controls,
' the filter button writes them back and closes, and cancel resets it. SetPlat must run before
' Load for its name to prefill the name box when no filter is set.
Imports System.Windows.Forms

Public Class frmFilter

    ''' <summary>
    ''' Stays empty unless SetPlat received a non-null argument.
    ''' </summary>
    Dim mname As String = ""

    Sub SetPlat(ByVal pld As clsPlatd)
        Dim s As String = ""
        If Not pld Is Nothing Then
            ' ClientUS.FindRSCH on the a side's RSCH picks which side's Name becomes the default,
            ' and a Nothing argument leaves mname unchanged.
            If ClientUS.FindRSCH(pld.a.RSCH) Then
                mname = pld.b.Name
            Else
                mname = pld.a.Name
            End If
        End If
    End Sub

    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        If TypeOf sender Is Button Then
            If CType(sender, Button).Name.ToLower = "cmdcancel" Then
                cFILTER.ResetFilter()
            End If
        End If
    End Sub

    Private Sub frmFilter_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        Call SaveFormSetting(Me, True)
    End Sub

    Private Sub frmFilter_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        Call RestoreFormSetting(Me, True)
        With cFILTER
            txNazn.Text = .fString
            If cFILTER.isFilterSet Then
                txtFStringName.Text = .fStringName
            Else
                txtFStringName.Text = mname
            End If
            chkA.Checked = .fStringNameA
            chkB.Checked = .fStringNameB
            chkDate.Checked = .fDateFilter
        End With
    End Sub

    Private Sub frmFilter_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown
        txtFStringName.Focus()
        ' Load sets chkA and chkB after the name text, so running this again afterwards leaves
        ' both boxes ticked for any non-empty preset name.
        txtFStringName_TextChanged(Nothing, Nothing)
    End Sub

    Private Sub txtFStringName_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtFStringName.TextChanged
        If txtFStringName.Text.Trim.Length > 0 Then
            chkA.Checked = True
            chkB.Checked = True
        End If
    End Sub

    Private Sub cmdFilter_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdFilter.Click
        With cFILTER
            .fString = txNazn.Text
            .fStringName = txtFStringName.Text
            .fStringNameA = chkA.Checked
            .fStringNameB = chkB.Checked
            ' The date filter stays on only alongside another criterion. For example, chkDate
            ' ticked with A and B unchecked and a blank txNazn stores False.
            .fDateFilter = chkDate.Checked And (chkA.Checked Or chkB.Checked Or txNazn.Text.Trim.Length > 0)
        End With
        Me.Close()
    End Sub

End Class
