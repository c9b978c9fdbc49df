#Region "Imports"
Imports System
Imports System.IO.Ports
Imports System.Management
Imports Microsoft.Win32.Registry
Imports Microsoft.VisualBasic
Imports System.Security.Cryptography
Imports System.Security.Cryptography.X509Certificates
Imports BClient.ModuleCOM
#End Region

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class frmOptions
    Inherits System.Windows.Forms.Form

    'Форма переопределяет dispose для очистки списка компонентов.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Managed children are released only on an explicit Dispose call, when disposing is True.
        ' On the finalizer path they may already have been collected, so they are left alone. The
        ' container is also Nothing when the designer created no component needing one, and the
        ' second test guards that case.
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        ' The base call runs on both paths, so the form's window and child controls are released
        ' even when components is Nothing or disposing is False.
        MyBase.Dispose(disposing)
    End Sub

    'Является обязательной для конструктора форм Windows Forms
    Private components As System.ComponentModel.IContainer

    Friend WithEvents chkShowFormInMessage As System.Windows.Forms.CheckBox

    ''' <summary>
    ''' The book of the signers' keys registered at the bank (MAIL\SERTBOOK.id) is read in lines: line 5
    ''' holds a SERT_BOOK_SECTION per signer, its fields split by SERT_BOOK_SUB_SECTION. New keys wait in
    ''' boxes named FILE_BOX_KEY (FILE_BOX_SKEY for a signer's) + signature + "." + client id.
    ''' </summary>
    Private TITLE_SIGN As String = Uword(L_PODP) & "и " & L_DOC & "ов"
    Private SERT_BOOK_HEADER As String = "Книга " & L_REGISTR.ToLower & "ии " & L_KEY & "ей " & L_ECP
    Private SERT_BOOK_SECTION As String = "[SIGN]"
    Private SERT_BOOK_SUB_SECTION As String = "|"
    Private PROG_KEY_GENERATE As String = "ClientGEN.EXE"
    Private FILE_BOX_KEY As String = "NEWKEY_"
    Private FILE_BOX_SKEY As String = "NEWSKEY_"
    ''' <summary>
    ''' A Const is substituted into every use at compile time, so changing it requires rebuilding
    ''' every caller in the assembly. Because it is a Long, comparing it with an Integer length
    ''' widens the Integer instead of narrowing the constant.
    ''' </summary>
    Private Const MAX_FIO As Long = 39
    ''' <summary>
    ''' The kinds of requests deleted after some days, set by SetDelDays.
    ''' </summary>
    Private msgDel() As System.Windows.Forms.CheckBox
    ''' <summary>
    ''' This flag is Public, so code outside the form can read or reset it after the window closes.
    ''' A Boolean field starts as False, so a newly created form reports no change until something
    ''' sets it.
    ''' </summary>
    Public isModify As Boolean
End Class
