Namespace ManagerProcedureForms
Partial Class AccountTransactionForm
    Inherits System.Windows.Forms.Form

    Friend WithEvents tlpTransactionInfo As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents tlpBasing As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents tlpTransactionSource As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents tlpSubcategory As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents tlpTabPropsGeneral As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents tlpMortgagedProperty As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents cbMortgagedProperty As System.Windows.Forms.CheckBox
    Friend WithEvents pbMortgagedProperty As System.Windows.Forms.PictureBox
    Friend WithEvents lblMortgagedPropertyText As System.Windows.Forms.Label
    Friend WithEvents linkMortgagedProperty As System.Windows.Forms.LinkLabel
    Friend WithEvents ttHelp As System.Windows.Forms.ToolTip
    Friend WithEvents pbConfirmedHelp As System.Windows.Forms.PictureBox
    Friend WithEvents tlpConfirmed As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents cbReportShown As System.Windows.Forms.CheckBox
    Friend WithEvents pbAttachedFile As System.Windows.Forms.PictureBox

End Class
End Namespace
