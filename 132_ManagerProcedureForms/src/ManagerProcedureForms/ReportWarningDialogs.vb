' Shared helpers that show warnings or ask for confirmation before manager financial reports are
' built. Each dialog is gated by flags in Settings.Instance. The saldo warning also depends on the
' current procedure type, and the transaction check depends on account records up to the report
' date. Only ConfirmUnconfirmedTransactions returns an answer, and it writes the user's "don't
' show again" choice back to the settings.
Imports OBVEVO.Common
Imports OBVEVO.Data

Namespace ManagerProcedureForms

  Public Class ReportWarningDialogs

    Public Shared Sub ShowInitialSaldoWarning(Optional ByVal onByConfig As Boolean = True, Optional ByVal owner As System.Windows.Forms.IWin32Window = Nothing)
      ' Reads the current procedure from the main controller; the CType fails if the controller
      ' instance is not a MainController.
      Dim ProcedureType As DBCommon.ManagerProcedureType = DBCommon.GetProcedureType(CType(OBVEVO.UIBase.AMABaseController.Instance, MainController).AMAState.ProcedureID, Nothing)

      Select Case ProcedureType
        Case DBCommon.ManagerProcedureType.ExternalManagement, DBCommon.ManagerProcedureType.ExternalManagementNew
          Return

        Case Else
          ' The dialog appears only when AShowInitialSaldo is False and
          ' ShowWarningAboutInitialSaldo is True.
          If Not (OBVEVO.Common.Settings.Instance.AShowInitialSaldo Or Not OBVEVO.Common.Settings.Instance.ShowWarningAboutInitialSaldo) Then

            Using aDialog As New TransferWarningForm(WarningKind.Saldo, onByConfig)

              aDialog.ShowDialog(owner)
            End Using
          End If
      End Select
    End Sub

    Public Shared Sub ShowTransferSumsWarning(Optional ByVal owner As System.Windows.Forms.IWin32Window = Nothing)

      If Settings.Instance.ShowWarningAboutTransferSumsInManagerFinReport Then
        Using aDialog As New TransferWarningForm(WarningKind.Transfer, True)

          aDialog.ShowDialog(owner)
        End Using
      End If

    End Sub

    ''' <summary>
    ''' Returns True when the check is switched off, when nothing unconfirmed is found or when the
    ''' user answers Yes.
    ''' </summary>
    Public Shared Function ConfirmUnconfirmedTransactions(ManagementProcedureId As Guid, ReportDateTime As Date, Optional ByVal owner As System.Windows.Forms.IWin32Window = Nothing) As Boolean

      If Not Settings.Instance.ShowWarningAboutUnconfirmedTransactionsInManagerFinReport Then Return True

      Dim transactions = BO.AccountTransactionBO.GetAll(ManagementProcedureId, Guid.Empty, True, Nothing)

      ' Only in-report rows paid on or before ReportDateTime count, time included. Type 1 checks
      ' income confirmation, types 2 and 3 check outcome confirmation, and other types are never
      ' matched.
      Dim transaction = transactions.AccountingAll.FirstOrDefault(Function(t) t.inreport AndAlso t.payment_date <= ReportDateTime _
                                                                    AndAlso ((t.transaction_type = 1 AndAlso Not t.income_is_confirmed) _
                                                                      OrElse (t.transaction_type = 2 AndAlso Not t.outcome_is_confirmed) _
                                                                      OrElse (t.transaction_type = 3 AndAlso Not t.outcome_is_confirmed)))

      If transaction Is Nothing Then Return True

      Using aDialog As New Global.GARTARO.Data.CS.CustomMessageBox.FormMessageWithCheckBox( _
          "У вас есть неподтвержденные записи расходов в разделе Движение средств, которые не отобразятся в отчете об использовании ДС." + System.Environment.NewLine + _
          "Вы уверены, что хотите сформировать отчет?", Nothing, MessageBoxIcon.Question, MessageBoxButtons.YesNo, 450)

        Dim result As DialogResult = aDialog.ShowDialog(owner)

        ' The setting is updated from the checkbox whatever the answer, so ticking it also turns
        ' off later checks.
        Settings.Instance.ShowWarningAboutUnconfirmedTransactionsInManagerFinReport = Not aDialog.DontShowAgain

        Return (result = DialogResult.Yes)

      End Using

    End Function

    Public Enum WarningKind As Integer
      Transfer = 0
      Saldo = 1
    End Enum

  End Class
End Namespace
