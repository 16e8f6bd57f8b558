' Implements the debtor-account bridge by passing calls on to the host application. It opens a
' modal contact editor for bank details. It also sends statistics and analytics events through the
' singleton main controller and the shared Google Analytics instance.
Namespace CreditorClaims
    Public Class DebtorAccountBridge
        Implements GARTARO.Data.CS.Debtor.Model.IDebtorAccountBridge

        Public Function OpenBankContactProps(dificationId As Guid) As OBVEVO.Domain.Bank.BankInfo Implements GARTARO.Data.CS.Debtor.Model.IDebtorAccountBridge.OpenBankContactProps

            Using frmEditClientBank As New ContactEditForm(dificationId)

            ' Nothing is returned if the user cancels or the contact cache holds no row. Otherwise
            ' the first contact row is turned into the bank model. The Using block disposes the
            ' form on both paths.
            If frmEditClientBank.ShowDialog() = DialogResult.OK Then

                Dim contact As OBVEVO.Data.ContactDS.ContactRow = frmEditClientBank.ContactCache.Contact.FirstOrDefault

                If Not contact Is Nothing Then
                    Return GARTARO.Data.CS.Debtor.Model.DebtorAccountHelper.ConstructBankModel(contact)
                End If
            End If
            End Using
            Return Nothing
        End Function

        Public Sub SendDatamartStatistics(statistic As Interop.Datamart.DMStatisticSections) Implements GARTARO.Data.CS.Debtor.Model.IDebtorAccountBridge.SendDatamartStatistics
            CType(OBVEVO.UIBase.AMABaseController.Instance, MainController).DoSendStatisticToDatamart(statistic, Nothing)
        End Sub

        Public Sub SendGoogleAnalitics(label As String) Implements GARTARO.Data.CS.Debtor.Model.IDebtorAccountBridge.SendGoogleAnalitics
            ' A null or empty label sends nothing. Otherwise the short name of the current
            ' procedure type goes with the label under a fixed category.
            If Not String.IsNullOrEmpty(label) Then

                Dim manProcType = OBVEVO.Data.DBCommon.GetProcedureType(CType(OBVEVO.UIBase.AMABaseController.Instance, MainController).AMAState.ProcedureID, Nothing)
                Dim nameProcType As String = OBVEVO.Data.DBCommon.GetShortCurrentProcedureName(manProcType)

                OBVEVO.Analytics.GoogleAnalytics.Instance().SendAction("Счета", label, nameProcType)
            End If
        End Sub

    End Class
End Namespace
