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
    ''' These strings have no initializer, so they are Nothing until assigned. The &amp; operator
    ''' treats Nothing as an empty string, but calling a member such as Length or Trim on one before
    ''' it is set throws NullReferenceException.
    ''' </summary>
    Private TITLE_SIGN As String
    Private SERT_BOOK_HEADER As String
    Private SERT_BOOK_SECTION As String
    Private SERT_BOOK_SUB_SECTION As String
    Private PROG_KEY_GENERATE As String
    Private FILE_BOX_KEY As String
    Private FILE_BOX_SKEY As String
    ''' <summary>
    ''' A Const is substituted into every use at compile time, so changing it requires rebuilding
    ''' every caller in the assembly. Because it is a Long, comparing it with an Integer length
    ''' widens the Integer instead of narrowing the constant.
    ''' </summary>
    Private Const MAX_FIO As Long = 39
    ''' <summary>
    ''' This array is declared without bounds, so it is Nothing until an array is assigned, and
    ''' reading its Length or looping over it before then throws NullReferenceException. After an
    ''' array is assigned, each element is still Nothing until it is filled.
    ''' </summary>
    Private msgDel() As System.Windows.Forms.CheckBox
    ''' <summary>
    ''' This flag is Public, so code outside the form can read or reset it after the window closes.
    ''' A Boolean field starts as False, so a newly created form reports no change until something
    ''' sets it.
    ''' </summary>
    Public isModify As Boolean
End Class
