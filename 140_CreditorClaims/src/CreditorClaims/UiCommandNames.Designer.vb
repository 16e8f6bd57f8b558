Namespace CreditorClaims
Public NotInheritable Class UiCommandNames
    Public Const OpenFilterDialogCommand As String = "OpenFormAccountSummaryFiltersDialog"
    Public Const HighlightFirstRowCommand As String = "HighlightFirstGridRow"
End Class
End Namespace
