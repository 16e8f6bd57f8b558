Namespace ManagerProcedureForms
Partial Class AccountTransactionForm
    Inherits System.Windows.Forms.Form

    Friend WithEvents tbNotes As TextBox
    Friend WithEvents lblSubcategory As Label
    Friend WithEvents lblCategory As Label
    Friend WithEvents lblDebtorAccountTarget As Label
    Friend WithEvents tbSubcategory As TextBox
    Friend WithEvents dpTransactionDate As OBVEVO.Common.DatePicker
    Friend WithEvents lblDocNum As Label
    Friend WithEvents tbDocNum As TextBox
    Friend WithEvents lblDocType As Label
    Friend WithEvents tbDocType As TextBox
    Friend WithEvents pvAccountSource As OBVEVO.Common.PointValidate
    Friend WithEvents pvAccountTarget As OBVEVO.Common.PointValidate
    Friend WithEvents listDebit As OBVEVO.UIBase.Lookup.ListLookup.UCListLookup
    Friend WithEvents dpPaymentDate As OBVEVO.Common.DatePicker
    Friend WithEvents lblPaymentDate As Label
    Friend WithEvents tbPayer As TextBox
    Friend WithEvents tbPaymentBasing As TextBox
    Friend WithEvents gbBasing As GroupBox
    Friend WithEvents linkPayer As LinkLabel
    Friend WithEvents lblPayer As Label
    Friend WithEvents btnMoreAccountTransaction As Button
    Friend WithEvents cmbCurClaimsQueue As ComboBox
    Friend WithEvents linkOpenClaim As LinkLabel
    Friend WithEvents cbOutcomeOnProcedure As CheckBox
    Friend WithEvents cbOpenFormDialogCreateClaimCur As CheckBox
    Friend WithEvents lblHelpOutcomeOnProcedure As Label
    Friend WithEvents lblFullNameClaimQuque As Label
    Friend WithEvents cbIsConfirmed As CheckBox
    Friend WithEvents pvCurClaim As OBVEVO.Common.PointValidate
    Friend WithEvents linkCalCulationOfAmount As LinkLabel
    Friend WithEvents ttCurClaimInfo As ToolTip
    Friend WithEvents tabAttacedFiles As TabPage
    Friend WithEvents pnlFileList As Panel
    Friend WithEvents pnlControls As Panel
    Friend WithEvents pnlPreview As Panel
    Friend WithEvents lblAdd As Label
    Friend WithEvents lblDelete As Label
    Friend WithEvents lblPrintFile As Label
    Friend WithEvents lblOpenAttachFolder As Label
    Friend WithEvents lbAttachedFiles As ListBox
    Friend WithEvents lblWarningAboutActualData As Label
    Friend WithEvents cmbDebtorAccountTarget As ComboBox
    Friend WithEvents cmbDebtorAccountSource As ComboBox
    Friend WithEvents lblDebtorAccountSource As Label
    Friend WithEvents cbAutoBasing As CheckBox
    Friend WithEvents cmbCategory As OBVEVO.UIBase.Lookup.FilterableLookup.UCFilterableCombobox
    Friend WithEvents elCategory As System.Windows.Forms.Integration.ElementHost
    Friend WithEvents mtbPaymentDate As MaskedTextBox
    Friend WithEvents mtbTransactionDate As MaskedTextBox
    Friend WithEvents tlpMain As TableLayoutPanel
    Friend WithEvents tlpButtons As TableLayoutPanel
    Friend WithEvents tlpClaimInfo As TableLayoutPanel
    Friend WithEvents lblCurClaimsQueue As Label
    Friend WithEvents tlpNotes As TableLayoutPanel
    Friend WithEvents lblNotes As Label
    Friend WithEvents tlpAccountInfo As TableLayoutPanel
    Friend WithEvents lblAccountSourceText As Label
End Class
End Namespace
