Namespace CreditorClaims
Partial Class AccountTransactionForm
    Inherits System.Windows.Forms.Form

    Friend WithEvents tbNotes As System.Windows.Forms.TextBox
    Friend WithEvents lblSubcategory As System.Windows.Forms.Label
    Friend WithEvents lblCategory As System.Windows.Forms.Label
    Friend WithEvents lblDebtorAccountTarget As System.Windows.Forms.Label
    Friend WithEvents tbSubcategory As System.Windows.Forms.TextBox
    Friend WithEvents dpTransactionDate As OBVEVO.Common.DatePicker
    Friend WithEvents lblDocNum As System.Windows.Forms.Label
    Friend WithEvents tbDocNum As System.Windows.Forms.TextBox
    Friend WithEvents lblDocType As System.Windows.Forms.Label
    Friend WithEvents tbDocType As System.Windows.Forms.TextBox
    Friend WithEvents pvAccountSource As OBVEVO.Common.PointValidate
    Friend WithEvents pvAccountTarget As OBVEVO.Common.PointValidate
    Friend WithEvents listDebit As OBVEVO.UIBase.Lookup.ListLookup.UCListLookup
    Friend WithEvents dpPaymentDate As OBVEVO.Common.DatePicker
    Friend WithEvents lblPaymentDate As System.Windows.Forms.Label
    Friend WithEvents tbPayer As System.Windows.Forms.TextBox
    Friend WithEvents tbPaymentBasing As System.Windows.Forms.TextBox
    Friend WithEvents gbBasing As System.Windows.Forms.GroupBox
    Friend WithEvents linkPayer As System.Windows.Forms.LinkLabel
    Friend WithEvents lblPayer As System.Windows.Forms.Label
    Friend WithEvents btnMoreAccountTransaction As System.Windows.Forms.Button
    Friend WithEvents cmbCurClaimsQueue As System.Windows.Forms.ComboBox
    Friend WithEvents linkOpenClaim As System.Windows.Forms.LinkLabel
    Friend WithEvents cbOutcomeOnProcedure As System.Windows.Forms.CheckBox
    Friend WithEvents cbOpenFormDialogCreateClaimCur As System.Windows.Forms.CheckBox
    Friend WithEvents lblHelpOutcomeOnProcedure As System.Windows.Forms.Label
    Friend WithEvents lblFullNameClaimQuque As System.Windows.Forms.Label
    Friend WithEvents cbIsConfirmed As System.Windows.Forms.CheckBox
    Friend WithEvents pvCurClaim As OBVEVO.Common.PointValidate
    Friend WithEvents linkCalCulationOfAmount As System.Windows.Forms.LinkLabel
    Friend WithEvents ttCurClaimInfo As System.Windows.Forms.ToolTip
    Friend WithEvents tabAttacedFiles As System.Windows.Forms.TabPage
    Friend WithEvents pnlFileList As System.Windows.Forms.Panel
    Friend WithEvents pnlControls As System.Windows.Forms.Panel
    Friend WithEvents pnlPreview As System.Windows.Forms.Panel
    Friend WithEvents lblAdd As System.Windows.Forms.Label
    Friend WithEvents lblDelete As System.Windows.Forms.Label
    Friend WithEvents lblPrintFile As System.Windows.Forms.Label
    Friend WithEvents lblOpenAttachFolder As System.Windows.Forms.Label
    Friend WithEvents lbAttachedFiles As System.Windows.Forms.ListBox
    Friend WithEvents lblWarningAboutActualData As System.Windows.Forms.Label
    Friend WithEvents cmbDebtorAccountTarget As System.Windows.Forms.ComboBox
    Friend WithEvents cmbDebtorAccountSource As System.Windows.Forms.ComboBox
    Friend WithEvents lblDebtorAccountSource As System.Windows.Forms.Label
    Friend WithEvents cbAutoBasing As System.Windows.Forms.CheckBox
    Friend WithEvents cmbCategory As OBVEVO.UIBase.Lookup.FilterableLookup.UCFilterableCombobox
    Friend WithEvents elCategory As System.Windows.Forms.Integration.ElementHost
    Friend WithEvents mtbPaymentDate As System.Windows.Forms.MaskedTextBox
    Friend WithEvents mtbTransactionDate As System.Windows.Forms.MaskedTextBox
    Friend WithEvents tlpMain As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents tlpButtons As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents tlpClaimInfo As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents lblCurClaimsQueue As System.Windows.Forms.Label
    Friend WithEvents tlpNotes As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents lblNotes As System.Windows.Forms.Label
    Friend WithEvents tlpAccountInfo As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents lblAccountSourceText As Label
End Class
End Namespace
