' Holds the two file-name prefixes that _docName chooses between: the first for debtors that
' DeptorBO.IsPhysical accepts, the second for all others.
Imports GARTARO.Data.CS
Imports GARTARO.Data.CS.Documents.HtmlToDocument
Imports GARTARO.Data.CS.Documents.HtmlToDocument.Base
Imports OBVEVO

Namespace ManagerProcedureForms
Partial Public Class CreditorsNotificationForm

#Region "implementaion members"

#Region "fields"

    Private NotificationExportFileName As String = "Уведомление_кредиторов_о_введении_"

    Private NotificationNoProcedureExportFileName As String = "Уведомление_кредиторов_"

#End Region

#End Region


End Class
End Namespace
