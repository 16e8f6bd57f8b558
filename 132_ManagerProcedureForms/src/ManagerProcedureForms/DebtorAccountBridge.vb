' Links the debtor-account views to the host application. It opens the contact editor and turns
' the saved contact into a bank model, sends statistics and analytics events through the main
' controller, and tells whether a procedure is one of three physical-person types. Every member
' reaches global state through AMABaseController.Instance cast to MainController, so that
' controller must exist first.
Imports OBVEVO.Data
Imports OBVEVO.Data.DBCommon
Imports OBVEVO.Domain.Bank
Imports OBVEVO.Domain.Procedures
Imports OBVEVO.UIBase
Imports OBVEVO.Analytics
Imports GARTARO.Data.CS.Debtor.Model
Imports Interop.Datamart


Namespace ManagerProcedureForms
    Public Class DebtorAccountBridge
        Implements GARTARO.Data.CS.Debtor.Model.IDebtorAccountBridge
#Region " IDebtorAccountBridge "

        Public Function OpenBankContactProps(banksonDoc As Guid) As BankInfo Implements GARTARO.Data.CS.Debtor.Model.IDebtorAccountBridge.OpenBankContactProps

            Using frm As New ContactEditForm(banksonDoc)
            If frm.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
                ' Only the first contact row in the form's cache is used. A dialog closed without
                ' OK, or an empty cache, gives Nothing.
                Dim contactRow As ContactDS.ContactRow = frm.ContactCache.Contact.FirstOrDefault
                If contactRow IsNot Nothing Then
                    Return DebtorAccountHelper.ConstructBankModel(contactRow)
                End If
            End If
            End Using
            Return Nothing

        End Function
        ''' <summary> Отправка статистики в datamart </summary>
        Public Sub SendDatamartStatistics(dMKM As DMStatisticSections) Implements GARTARO.Data.CS.Debtor.Model.IDebtorAccountBridge.SendDatamartStatistics
            CType(AMABaseController.Instance, MainController).DoSendStatisticToDatamart(dMKM, Nothing)
        End Sub
        Public Sub SendGoogleAnalitics(v As String) Implements GARTARO.Data.CS.Debtor.Model.IDebtorAccountBridge.SendGoogleAnalitics

            ' Null or empty action names are dropped before any lookup, so no event is sent for
            ' them.
            If String.IsNullOrEmpty(v) Then Return

            ' The event label is the short name of the procedure open in the workspace, not one
            ' passed in.
            Dim procName = DBCommon.GetShortCurrentProcedureName(GetProcedureType(CType(AMABaseController.Instance, MainController).AMAState.ProcedureID, Nothing))
            GoogleAnalytics.Instance().SendAction("Счета", v, procName)
        End Sub

        Private _procedureIsPhysical? As Boolean = Nothing 'Процедура в отношении физического лица
        Public Function GetProcedureIsPhysical(ManProcID As Guid) As Boolean Implements GARTARO.Data.CS.Debtor.Model.IDebtorAccountBridge.GetProcedureIsPhysical

            ' The answer is computed on the first call and reused by every later call on this
            ' instance, whatever ManProcID is passed then.
            If Not _procedureIsPhysical.HasValue Then
                Dim mpRow = (BO.ManagerProcedureBO.GetByManProcId(ManProcID).ManagerProcedure.FirstOrDefault)
                ' True only when the procedure id matches one of the three listed procedure types.
                _procedureIsPhysical = (ProcedureType.Умерший_должник.GetGuid() = mpRow.procedure_id OrElse ProcedureType.Реализация_Имущества.GetGuid() = mpRow.procedure_id OrElse ProcedureType.Реструктуризация_Долгов.GetGuid() = mpRow.procedure_id)
            End If
            Return _procedureIsPhysical.Value
        End Function
#End Region


    End Class
End Namespace
