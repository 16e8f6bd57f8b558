Namespace CreditorClaims
Partial Class AccountTransactionForm
    Inherits System.Windows.Forms.Form

    Friend WithEvents tlpTransactionInfo As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents tlpBasing As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents tlpTransactionSource As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents tlpSubcategory As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents tlpTabPropsGeneral As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents tlpMortgagedProperty As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents cbMortgagedProperty As CheckBox
    Friend WithEvents pbMortgagedProperty As PictureBox
    Friend WithEvents lblMortgagedPropertyText As Label
    Friend WithEvents linkMortgagedProperty As LinkLabel
    Friend WithEvents ttHelp As ToolTip
    Friend WithEvents pbConfirmedHelp As PictureBox
    Friend WithEvents tlpConfirmed As TableLayoutPanel
    Friend WithEvents cbReportShown As CheckBox
    Friend WithEvents pbAttachedFile As PictureBox
End Class
End Namespace
