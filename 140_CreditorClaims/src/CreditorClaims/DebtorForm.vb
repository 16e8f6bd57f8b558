' Declares the fields of a COM-visible Windows Forms debtor editor. These are the designer-created
' controls laid out on tab pages for organisation details, physical-person details, previous
' names, addresses and phones, plus the form's private state and two user32 imports. Every control
' is declared Friend WithEvents, so Handles clauses can bind to its events, and assigning a new
' instance moves those handlers to it. The Win32 imports and the close-command and menu-flag
' constants allow the Close item on the window's system menu to be grayed or re-enabled.
Imports System.Runtime.InteropServices
Imports log4net
Imports System.ComponentModel
Imports GALRIRIX.Interop.Datamart
Imports OBVEVO.Data
Imports OBVEVO.Data.CS
Imports OBVEVO.Common
Imports OBVEVO.Common.Checker
Imports OBVEVO.Domain.Seek
Imports OBVEVO.[Domain]
Imports OBVEVO.Domain.Reports
Imports OBVEVO.Domain.Reports.Presenters
Imports OBVEVO.Interop.Excel
Imports OBVEVO.NameDeclension.Forms.Controls
Imports OBVEVO.UIBase

Namespace CreditorClaims
<ComVisible(True)>
Partial Public Class DebtorForm
    Inherits System.Windows.Forms.Form
    Implements OBVEVO.WebForms.Interfaces.BrowsersExternal.Debtors.IExternalDebtor

    ''' <summary>
    ''' Previous-name entry uses a fixed set of five PreviousFioPanel controls, numbered 1 to 5,
    ''' inside one panel on this tab, rather than creating panels at run time.
    ''' </summary>
    Friend WithEvents tabPreviousNames As System.Windows.Forms.TabPage
    Friend WithEvents panelPreviousNamesFields As System.Windows.Forms.Panel
    Friend WithEvents ctlPreviousFIO5 As PreviousFioPanel
    Friend WithEvents ctlPreviousFIO4 As PreviousFioPanel
    Friend WithEvents ctlPreviousFIO3 As PreviousFioPanel
    Friend WithEvents ctlPreviousFIO2 As PreviousFioPanel
    Friend WithEvents ctlPreviousFIO1 As PreviousFioPanel
    ''' <summary>
    ''' Panel, label and text box that show a formulation example next to the previous-name fields.
    ''' </summary>
    Friend WithEvents panelFormulationExample As System.Windows.Forms.Panel
    Friend WithEvents txtFormulationExample As System.Windows.Forms.TextBox
    Friend WithEvents lblFormulationExample As System.Windows.Forms.Label
    Friend WithEvents tabPropsPhysical As System.Windows.Forms.TabPage
    ''' <summary>
    ''' Hosts a DebtorBrowserControl from ManagerProcedureForms on its own tab page.
    ''' </summary>
    Friend WithEvents UcPhysicalProps1 As ManagerProcedureForms.DebtorBrowserControl
    Friend WithEvents tabPropsGeneralPhysical As System.Windows.Forms.TabPage
    ''' <summary>
    ''' SNILS and date of birth use MaskedTextBox, so their input is held to whatever Mask the
    ''' control is given, while INN, OGRN and place of birth are free text boxes.
    ''' </summary>
    Friend WithEvents mtbPhysicalSNILS As System.Windows.Forms.MaskedTextBox
    Friend WithEvents tbPhysicalPlaceBirth As System.Windows.Forms.TextBox
    Friend WithEvents mtbPhysicalDateBirth As System.Windows.Forms.MaskedTextBox
    Friend WithEvents tbPhysicalOGRN As System.Windows.Forms.TextBox
    Friend WithEvents tbPhysicalINN As System.Windows.Forms.TextBox
    Friend WithEvents lblPhysicalPlaceBirth As System.Windows.Forms.Label
    Friend WithEvents lblPhysicalDateBirth As System.Windows.Forms.Label
    Friend WithEvents lblPhysicalOGRN As System.Windows.Forms.Label
    Friend WithEvents lblPhysicalSNILS As System.Windows.Forms.Label
    Friend WithEvents lblPhysicalINN As System.Windows.Forms.Label
    Friend WithEvents rbPhysicalMan As System.Windows.Forms.RadioButton
    Friend WithEvents lblPhysicalSex As System.Windows.Forms.Label
    Friend WithEvents lblPhysicalLastName As System.Windows.Forms.Label
    Friend WithEvents lblPhysicalFirstName As System.Windows.Forms.Label
    Friend WithEvents lblPhysicalMiddleName As System.Windows.Forms.Label
    ''' <summary>
    ''' A DatePicker is declared alongside mtbPhysicalDateBirth, giving two controls for the same
    ''' birth date.
    ''' </summary>
    Friend WithEvents dpPhysicalDateBirth As DatePicker
    Friend WithEvents tabAccount As System.Windows.Forms.TabPage
    ''' <summary>
    ''' Three column headers declared for a list view.
    ''' </summary>
    Friend WithEvents ColumnHeader1 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader2 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader3 As System.Windows.Forms.ColumnHeader
    ''' <summary>
    ''' Address tab with two sets of fields, the second set suffixed with 2, plus a copy check box
    ''' and two copy-full-address links.
    ''' </summary>
    Friend WithEvents tabAddress As System.Windows.Forms.TabPage
    Friend WithEvents GroupBox3 As System.Windows.Forms.GroupBox
    Friend WithEvents lnkCopyFullRealAddress As System.Windows.Forms.LinkLabel
    Friend WithEvents chbCopy As System.Windows.Forms.CheckBox
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents lnkCopyFullRegAddress As System.Windows.Forms.LinkLabel
    Friend WithEvents ctlPhonePicker As PhonePicker
    ''' <summary>
    ''' TabControl whose pages hold the groups of fields declared here.
    ''' </summary>
    Friend WithEvents tabProps As System.Windows.Forms.TabControl
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents tbBirthPlace As System.Windows.Forms.TextBox
    Friend WithEvents Label25 As System.Windows.Forms.Label
    Friend WithEvents previousBirthDate As System.Windows.Forms.Label
    Friend WithEvents Label21 As System.Windows.Forms.Label
    ''' <summary>
    ''' A second birth-date pair: a masked text box and a DatePicker, with a label for a previous
    ''' birth date.
    ''' </summary>
    Friend WithEvents dpBirthDate2 As DatePicker
    Friend WithEvents mtbBirthDate1 As System.Windows.Forms.MaskedTextBox
    Friend WithEvents txtAddress As System.Windows.Forms.TextBox
    Friend WithEvents lblAddress As System.Windows.Forms.Label
    Friend WithEvents txtCity As System.Windows.Forms.TextBox
    Friend WithEvents lblCity As System.Windows.Forms.Label
    Friend WithEvents cmbRegion As System.Windows.Forms.ComboBox
    Friend WithEvents lblRegion As System.Windows.Forms.Label
    Friend WithEvents txtIndex As System.Windows.Forms.TextBox
    Friend WithEvents lblIndex As System.Windows.Forms.Label
    Friend WithEvents txtAddress2 As System.Windows.Forms.TextBox
    Friend WithEvents lblAddress2 As System.Windows.Forms.Label
    Friend WithEvents txtCity2 As System.Windows.Forms.TextBox
    Friend WithEvents lblCity2 As System.Windows.Forms.Label
    Friend WithEvents cmbRegion2 As System.Windows.Forms.ComboBox
    Friend WithEvents lblRegion2 As System.Windows.Forms.Label
    Friend WithEvents txtIndex2 As System.Windows.Forms.TextBox
    Friend WithEvents lblIndex2 As System.Windows.Forms.Label
    ''' <summary>
    ''' PassportLinkLabel for a previous passport.
    ''' </summary>
    Friend WithEvents lnkPreviousPassport As PassportLinkLabel
    ''' <summary>
    ''' Organisation tab: registry codes (INN, KPP, OGRN, OKPO, OKVED), PFR and FSS registration
    ''' numbers, and the EGRUL exclusion date and number.
    ''' </summary>
    Friend WithEvents tabPropsGeneral As System.Windows.Forms.TabPage
    Friend WithEvents txtRegPFR As System.Windows.Forms.TextBox
    Friend WithEvents txtRegFSS As System.Windows.Forms.TextBox
    Friend WithEvents txtTerritoryFactor As System.Windows.Forms.TextBox
    Friend WithEvents mtbEGRULExclusionDate As System.Windows.Forms.MaskedTextBox
    Friend WithEvents txtEGRULExclusionNumber As System.Windows.Forms.TextBox
    Friend WithEvents txtFullName As System.Windows.Forms.TextBox
    Friend WithEvents txtOkpo As System.Windows.Forms.TextBox
    Friend WithEvents txtOkved As System.Windows.Forms.TextBox
    Friend WithEvents txtOgrn As System.Windows.Forms.TextBox
    Friend WithEvents txtActivity As System.Windows.Forms.TextBox
    Friend WithEvents txtKPP As System.Windows.Forms.TextBox
    Friend WithEvents txtINN As System.Windows.Forms.TextBox
    Friend WithEvents txtName As System.Windows.Forms.TextBox
    Friend WithEvents txtEmployer As System.Windows.Forms.TextBox
    Friend WithEvents Label19 As System.Windows.Forms.Label
    Friend WithEvents Label20 As System.Windows.Forms.Label
    ''' <summary>
    ''' BuilderIconButton placed with cmbCategory for changing the debtor category.
    ''' </summary>
    Friend WithEvents btnChangeCategory As BuilderIconButton
    Friend WithEvents Label16 As System.Windows.Forms.Label
    Friend WithEvents llDeptorWorker As System.Windows.Forms.LinkLabel
    Friend WithEvents DatePicker1 As DatePicker
    Friend WithEvents Label14 As System.Windows.Forms.Label
    ''' <summary>
    ''' UCObjectPicker used to pick the IFNS record.
    ''' </summary>
    Friend WithEvents linkIFNS As UCObjectPicker
    Friend WithEvents cmbCategory As System.Windows.Forms.ComboBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents label10 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label18 As System.Windows.Forms.Label
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents cbSecurityLevels As System.Windows.Forms.ComboBox
    Friend WithEvents Label15 As System.Windows.Forms.Label
    ''' <summary>
    ''' Radio buttons for choosing between rbTypeFizlico and rbTypeUrlico.
    ''' </summary>
    Friend WithEvents rbTypeFizlico As System.Windows.Forms.RadioButton
    Friend WithEvents txtManagerMiddleName As System.Windows.Forms.TextBox
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents txtManagerLastName As System.Windows.Forms.TextBox
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents txtManagerFirstName As System.Windows.Forms.TextBox
    Friend WithEvents rbTypeUrlico As System.Windows.Forms.RadioButton
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents lblMName As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents lblName As System.Windows.Forms.Label
    Friend WithEvents Label17 As System.Windows.Forms.Label
    ''' <summary>
    ''' Tooltip component used for the copy-data hints.
    ''' </summary>
    Friend WithEvents tipCopyData As System.Windows.Forms.ToolTip
    Friend WithEvents Label22 As System.Windows.Forms.Label
    ''' <summary>
    ''' Panel grouping the death-date picker.
    ''' </summary>
    Friend WithEvents pnlDeceasedInfo As System.Windows.Forms.Panel
    Friend WithEvents Label23 As System.Windows.Forms.Label
    Friend WithEvents dpDeathDate As DatePicker
    ''' <summary>
    ''' The five leading spaces are part of the constant, so any comparison against a button's Text
    ''' must include them.
    ''' </summary>
    Private Const _assignButtonText As String = "     Назначить"

#Region "-:Поля:-"
    ''' <summary>
    ''' Hint text shown in the bank search field.
    ''' </summary>
    Private Const _bankSearchHint As String = "Введите наименование банка или номер счета"
    Private _flagFirst As Boolean
    ''' <summary>
    ''' Typed DeptorDS dataset held for the debtor being edited.
    ''' </summary>
    Private _debtorDataSet As DeptorDS
    Private _flagSecond As Boolean
    ''' <summary>
    ''' Income records of a physical person, Nothing until something assigns the list.
    ''' </summary>
    Private _physicIncomes As List(Of OBVEVO.Domain.Debtor.PhysicIncomes)
    ''' <summary>
    ''' Declared as a ListViewItemComparer, the type used to order ListView items.
    ''' </summary>
    Private _debtorTabController As ListViewItemComparer
    ''' <summary>
    ''' ReadOnly fields can be set only in their declaration or a constructor, so the project group
    ''' and the starting tab name stay fixed for the form's lifetime.
    ''' </summary>
    Private ReadOnly _projectGroup As GARTARO.Domain.ProjectGroup
    Private ReadOnly _initialTabName As String
    ''' <summary>
    ''' 61536 is 0xF060, the Win32 SC_CLOSE command identifier of the system menu's Close item.
    ''' </summary>
    Private Const _scCloseCommand As Integer = 61536
    ''' <summary>
    ''' Zero is also the value of MF_BYCOMMAND, so passing only _mfGrayed or _mfEnabled still makes
    ''' EnableMenuItem read the item argument as a command ID such as _scCloseCommand rather than as
    ''' a position.
    ''' </summary>
    Private Const _mfEnabled As Integer = 0
    Private Const _mfGrayed As Integer = 1

    ''' <summary>
    ''' With bRevert False this returns a handle to the window's own copy of the system menu for
    ''' changes; with True it resets the menu to the default and returns zero.
    ''' </summary>
    <DllImport("user32", EntryPoint:="GetSystemMenu")> Private Shared Function GetSystemMenu(ByVal hWnd As IntPtr, ByVal bRevert As Boolean) As IntPtr
    End Function

    ''' <summary>
    ''' Returns the item's previous state (MF_ENABLED or MF_GRAYED bits), or -1 when the menu has no
    ''' item with that ID.
    ''' </summary>
    <DllImport("user32", EntryPoint:="EnableMenuItem")> Private Shared Function EnableMenuItem(ByVal hMenu As IntPtr, ByVal uIDEnableItem As Integer, ByVal uEnable As Integer) As Integer
    End Function
#End Region

End Class
End Namespace
