Namespace CreditorClaims
Partial Class ClaimEditForm
    Inherits System.Windows.Forms.Form

    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents linkEditContact As System.Windows.Forms.LinkLabel
    Friend WithEvents cbCommitment As OBVEVO.UIBase.Lookup.ListLookup.UCListLookup
    Friend WithEvents ctlToolBar As System.Windows.Forms.ToolBar
    Friend WithEvents lblHistory As System.Windows.Forms.Label
    Friend WithEvents linkSetToday As System.Windows.Forms.LinkLabel
    Friend WithEvents linkSetManagerData As System.Windows.Forms.LinkLabel
    Friend WithEvents linkAccountTransaction As System.Windows.Forms.LinkLabel
    Friend WithEvents dgvHist As System.Windows.Forms.DataGridView
    Friend WithEvents linkMortgagedProperty As System.Windows.Forms.LinkLabel
    Friend WithEvents lblMortgagedPropertyText As Label
    Friend WithEvents cbMortgagedProperty As Windows.Forms.CheckBox
    Friend WithEvents pbMortgagedProperty As PictureBox
    Friend WithEvents ttHelp As ToolTip
    Friend WithEvents tlpMortgagedProperty As TableLayoutPanel
    Friend WithEvents paidDateCol As DataGridViewTextBoxColumn
    Friend WithEvents paidSumCol As DataGridViewTextBoxColumn
    Friend WithEvents restSumCol As DataGridViewTextBoxColumn
    Friend WithEvents accTransactionLinkCol As DataGridViewLinkColumn
    Friend WithEvents cbDontTakeInMassRepayment As Windows.Forms.CheckBox
    Friend WithEvents tlpDontTakeInMassRepayment As TableLayoutPanel
    Friend WithEvents pbDontTakeInMassRepayment As PictureBox
    Friend WithEvents lblClaimProcedure As Label
End Class
End Namespace
