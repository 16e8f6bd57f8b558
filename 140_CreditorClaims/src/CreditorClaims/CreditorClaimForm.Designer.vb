Namespace CreditorClaims
Partial Class CreditorClaimForm
    Inherits System.Windows.Forms.Form

    Friend WithEvents lblDay As System.Windows.Forms.Label
    Friend WithEvents cbReason As System.Windows.Forms.ComboBox
    Friend WithEvents txtCreditor_no As System.Windows.Forms.TextBox
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents txtNumberLine As System.Windows.Forms.TextBox
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents txtNumberLineNext As System.Windows.Forms.TextBox
    Friend WithEvents lblNumberLineNext As System.Windows.Forms.Label
    Friend WithEvents grpInclude As System.Windows.Forms.GroupBox
    Friend WithEvents linkEfrsbReceivingClaim As System.Windows.Forms.LinkLabel
    Friend WithEvents tbpCoOwners As System.Windows.Forms.TabPage
    Friend WithEvents lstCoOwners As System.Windows.Forms.ListBox
    Friend WithEvents ctlCoOwnersToolbar As System.Windows.Forms.ToolBar
    Friend WithEvents btnAddCoOwner As System.Windows.Forms.ToolBarButton
    Friend WithEvents btnDelCoOwner As System.Windows.Forms.ToolBarButton
    Friend WithEvents ToolBarButton5 As System.Windows.Forms.ToolBarButton
    Friend WithEvents tbpComment As System.Windows.Forms.TabPage
    Friend WithEvents txtComment As System.Windows.Forms.TextBox
    Friend WithEvents tbpCreditor As System.Windows.Forms.TabPage
    Friend WithEvents linkEditContact As System.Windows.Forms.LinkLabel
    Friend WithEvents UcCreditor1 As ManagerProcedureForms.CreditorBrowserControl
    Friend WithEvents pawnCommitmentElementHost As System.Windows.Forms.Integration.ElementHost
    Friend WithEvents btnAddCurrentCreditorClaim As System.Windows.Forms.Button
    Friend WithEvents lblDateIncludeReason As System.Windows.Forms.Label
    Friend WithEvents lblClaimProcedure As System.Windows.Forms.Label
    Friend WithEvents lblClaimSumKop As System.Windows.Forms.Label
    Friend WithEvents txtClaimSumKop As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents dtpClaimDocumentDate As OBVEVO.Common.DatePicker
    Friend WithEvents txtClaimDocumentNumber As System.Windows.Forms.TextBox
    Friend WithEvents lblClaimDocumentDate As System.Windows.Forms.Label
    Friend WithEvents lblClaimDocumentNumber As System.Windows.Forms.Label
    Friend WithEvents gbClaimReason As System.Windows.Forms.GroupBox
    Friend WithEvents btnPenaltiesForm As System.Windows.Forms.Button
    Friend WithEvents cmbClaimDocumentType As System.Windows.Forms.ComboBox
    Friend WithEvents lblCoOwnersHeading As System.Windows.Forms.Label
    Friend WithEvents lblMainCreditorName As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents lblReceiptDate As System.Windows.Forms.Label
    Friend WithEvents dtpReceiptDate As OBVEVO.Common.DatePicker
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents linkOpenReasonDoc As System.Windows.Forms.LinkLabel
    Friend WithEvents btnExtractFromEGRUL As System.Windows.Forms.Button
    Friend WithEvents chbClaimIsNotVote As System.Windows.Forms.CheckBox
    Friend WithEvents ToolTipForChbClaimIsNotVote As System.Windows.Forms.ToolTip
    Friend WithEvents dataGridInfoAboutCollateralObject As SingleClickDataGrid
    Friend WithEvents dateIncludeReason As OBVEVO.Common.DatePicker
    Friend WithEvents lblInfoAboutItemInfo As System.Windows.Forms.Label
    Friend WithEvents lblInfoAboutClaimPawn As System.Windows.Forms.Label
    Friend WithEvents DataGridView1 As System.Windows.Forms.DataGridView
    Friend WithEvents Column1 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Column2 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Column3 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Column4 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Column5 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Номер As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Наименование As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Группа As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Стоимость As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Описание As System.Windows.Forms.DataGridViewTextBoxColumn

End Class
End Namespace
