' Defines part of a Windows Forms form that declares its controls, integer codes for two
' directions and four search modes, and the per-form working state, including two clsPlatd
' references. The constructor builds the designer's controls first and then groups the four tSimKP
' and tKP text boxes into arrays, so code can address them by index. Dispose releases the
' designer's component container before the base form cleans up.
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class frmPlatDoc
    Inherits System.Windows.Forms.Form

    'Является обязательной для конструктора форм Windows Forms
    Private components As System.ComponentModel.IContainer

    Friend WithEvents tKP3 As System.Windows.Forms.TextBox
    Friend WithEvents tKP2 As System.Windows.Forms.TextBox
    Friend WithEvents ToolTipP As System.Windows.Forms.ToolTip
    Friend WithEvents lboxFind As System.Windows.Forms.ListBox
    Friend WithEvents cmdErr As System.Windows.Forms.Button
    Friend WithEvents tF22 As System.Windows.Forms.TextBox
    Friend WithEvents lb22 As System.Windows.Forms.Label
    Friend WithEvents btnAddr As System.Windows.Forms.Button
    Friend WithEvents Label2 As System.Windows.Forms.Label

    Private Const C_Prev As Short = 1
    Private Const C_Next As Short = 2

    Private tmpObj As clsPlatd
    Private SaveToObj As clsPlatd
    Private mIsNew As Boolean
    Private err_list As String
    Private iNavigator As Integer
    Private frNalogHeight As Integer = 0
    Private isSetuping As Boolean

    Private idRunFunc As Short = 0

    Private Const C_FIND_RSCH As Short = 1
    Private Const C_FIND_INN As Short = 2
    Private Const C_FIND_NAME As Short = 3
    Private Const C_FIND_BIC As Short = 4

    ''' <summary>
    ''' Both arrays start with one element rather than Nothing, so their Length is 1 until other
    ''' code replaces them.
    ''' </summary>
    Private find_list As String() = {""}
    Private listRSHB As String() = {""}

    Private tSimKP As TextBox()
    Private tKP As TextBox()

    Public Sub New()
        InitializeComponent()
        ' This must follow InitializeComponent, which creates the controls; otherwise both arrays
        ' would hold Nothing. Index 0 maps to control 1, so tKP(3) is tKP4.
        tSimKP = {tSimKP1, tSimKP2, tSimKP3, tSimKP4}
        tKP = {tKP1, tKP2, tKP3, tKP4}
    End Sub

    'Форма переопределяет dispose для очистки списка компонентов.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' The container is released only on an explicit dispose, and only when it exists.
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub
End Class
