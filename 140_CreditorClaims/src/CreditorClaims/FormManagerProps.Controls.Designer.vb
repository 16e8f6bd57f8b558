Namespace CreditorClaims
Partial Class FormManagerProps
    Inherits System.Windows.Forms.Form

    Friend WithEvents tabSign As System.Windows.Forms.TabPage
    Friend WithEvents tlpMain As TableLayoutPanel
    Friend WithEvents lnkOpen As LinkLabel
    Friend WithEvents tabDocumentsAM As TabPage
    Friend WithEvents UcDocumentScansTab1 As GARTARO.FileStore.Forms.UCDocumentScansTab
    Friend WithEvents ttPopupHelp As ToolTip
End Class

End Namespace
