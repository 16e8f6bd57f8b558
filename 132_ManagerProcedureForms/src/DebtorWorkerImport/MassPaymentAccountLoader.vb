' Loads the account data used for mass payments in a debtor's procedure, and lets the user pick or
' create a single debtor account. BuildAccountModel runs two parameterised queries on the shared
' DB.g_Connection. The first lists the procedure's accounts with their transaction totals. The
' second lists the debtor's bank accounts. Each reader row is mapped field by field into an info
' object, and DB nulls are skipped. ShowAccountDialog opens the debtor account form and, through
' ToAccountInfo, turns the chosen account into a JSON string.
Imports Newtonsoft.Json
Imports OBVEVO.Data
Imports OBVEVO.Data.BO
Imports OBVEVO.Domain.MassPayment
Imports ManagerProcedureForms


Namespace DebtorWorkerImport

   Public Class MassPaymentAccountLoader

      Private Shared ReadOnly LOG As log4net.ILog = log4net.LogManager.GetLogger(GetType(MassPaymentAccountLoader))

      Private Shared Function GetQueryMassPaymentAccountGroups() As String
         Dim sqlCommand As String = "SELECT " _
                                    & "acc.account_id AS account_id, " _
                                    & "acc.account_name AS account_name, " _
                                    & "acc.account_group AS account_group, " _
                                    & "SUM(act.amount) AS account_sum " _
                                    & "FROM Account AS acc " _
                                    & "LEFT JOIN AccountTransaction AS act ON act.account_id = acc.account_id " _
                                    & "WHERE (acc.account_group = 1 OR acc.account_group = 2 OR acc.account_group IS NULL) " _
                                    & "AND acc.manproc_id = @manproc_id " _
                                    & "GROUP BY acc.account_id, acc.account_name, acc.account_group "

         Return sqlCommand
      End Function


      ''' <summary>
      ''' Returns the debtor's accounts of type 0 or 1, with the bank name taken from the linked
      ''' contact's lastname. The LEFT JOIN keeps accounts that have no contact; their bankname is
      ''' NULL, so BankName stays unset.
      ''' </summary>
      Private Shared Function GetQueryMassPaymentAccount() As String
         Dim sqlCommand As String = "SELECT " _
                                    & "c.lastname AS bankname, " _
                                    & "da.deptor_account_id AS debtor_account_id, " _
                                    & "da.account AS account_number, " _
                                    & "da.account_type AS account_type " _
                                    & "FROM DeptorAccount AS da " _
                                    & "LEFT JOIN Contact AS c ON c.contact_id = da.account_contact_id " _
                                    & "WHERE da.deptor_id = @debtor_id " _
                                    & "AND (da.account_type = 1 OR da.account_type = 0)"

         Return sqlCommand
      End Function


      ''' <summary>
      ''' Columns are matched by the alias names given in GetQueryMassPaymentAccountGroups, so
      ''' renaming an alias there silently leaves the matching property unset. A NULL column is
      ''' skipped, so a NULL account_group leaves GroupType at the enum's zero value.
      ''' </summary>
      Private Shared Function ConvertToMassPaymentAccountGroupInfo(reader As IDataReader) _
               As MassPaymentAccountGroupInfo

         Dim massPaymentAccountGroupInfo As New MassPaymentAccountGroupInfo

         For irc As Integer = 0 To reader.FieldCount - 1

            If reader.IsDBNull(irc) Then
               Continue For
            End If

            Dim fieldName As String = reader.GetName(irc)

            Select Case fieldName
               Case "account_id"
                  massPaymentAccountGroupInfo.Id = reader.GetGuid(irc)
               Case "account_name"
                  massPaymentAccountGroupInfo.Name = reader.GetString(irc)
               Case "account_group"
                  massPaymentAccountGroupInfo.GroupType =
                     CType(reader.GetInt32(irc), MassPaymentAccountGroupInfo.MassPaymentAccountGroupType)
               Case "account_sum"
                  massPaymentAccountGroupInfo.Sum = reader.GetDecimal(irc)
            End Select



         Next

         Return massPaymentAccountGroupInfo
      End Function

      Private Shared Function ConvertToMassPaymentAccountInfo(reader As IDataReader) _
               As MassPaymentAccountInfo

         Dim massPaymentAccountInfo As New MassPaymentAccountInfo

         For irc As Integer = 0 To reader.FieldCount - 1

            If reader.IsDBNull(irc) Then
               Continue For
            End If

            Dim fieldName As String = reader.GetName(irc)

            Select Case fieldName
               Case "bankname"
                  massPaymentAccountInfo.BankName = reader.GetString(irc)
               Case "debtor_account_id"
                  massPaymentAccountInfo.Id = reader.GetGuid(irc)
               Case "account_number"
                  massPaymentAccountInfo.AccountNumber = reader.GetString(irc)
               Case "account_type"
                  ' Type 1 marks the main account. The query only yields 0 or 1, so type 0 gives
                  ' False.
                  massPaymentAccountInfo.IsMain = reader.GetInt32(irc) = 1
            End Select
         Next

         Return massPaymentAccountInfo
      End Function

      Public Shared Function BuildAccountModel(manprocId As Guid, debtorId As Guid) _
               As MassPaymentAccountModel

         Dim massPaymentAccountModel = New MassPaymentAccountModel()

         With massPaymentAccountModel
            ' Groups with a nonzero GroupType come first, because sorting a Boolean in descending
            ' order puts True ahead of False. Then groups are ordered by GroupType and then by
            ' Name. For example, types 2 "B", 0 "A" and 1 "C" come out as 1 "C", 2 "B", 0 "A".
            .AccountGroups = LoadAccountGroups(manprocId, DB.g_Connection).OrderByDescending(
             Function(assport) assport.GroupType <> 0).ThenBy(
             Function(assport) assport.GroupType).ThenBy(
             Function(assport) assport.Name).ToList()
         End With

         ' The cast succeeds because LoadAccounts builds and returns a List in every path,
         ' including the empty list after a failure.
         massPaymentAccountModel.Accounts = CType(LoadAccounts(debtorId, DB.g_Connection), List(Of MassPaymentAccountInfo))
         Return massPaymentAccountModel

      End Function

      ''' <summary>
      ''' Any exception from building or running the query is logged and not rethrown. The method
      ''' then returns whatever rows were read before the failure, so to callers a failure looks
      ''' like a partial or empty result.
      ''' </summary>
      Public Shared Function LoadAccountGroups(manprocId As Guid, connection As IDbConnection) _
               As IEnumerable(Of MassPaymentAccountGroupInfo)

         Dim massPaymentAccountGroups As New List(Of MassPaymentAccountGroupInfo)

         Try

            Using command As IDbCommand = connection.CreateCommand

               command.CommandText = GetQueryMassPaymentAccountGroups()

               command.AddParameterWithValue("@manproc_id", manprocId, DbType.Guid)

               Using reader As IDataReader = command.ExecuteReader

                  While reader.Read
                     massPaymentAccountGroups.Add(ConvertToMassPaymentAccountGroupInfo(reader))
                  End While

               End Using

               Return massPaymentAccountGroups

            End Using

         Catch ex As Exception

            Dim s = "Произошла ошибка при получении учётных групп."
            LOG.Error(s, ex)

         End Try

         Return massPaymentAccountGroups


      End Function


      ''' <summary>
      ''' Follows the same pattern as LoadAccountGroups: errors are logged rather than thrown, and
      ''' the rows read so far are returned.
      ''' </summary>
      Public Shared Function LoadAccounts(debtorId As Guid, connection As IDbConnection) _
               As IEnumerable(Of MassPaymentAccountInfo)

         Dim massPaymentAccounts As New List(Of MassPaymentAccountInfo)

         Try
            Using command As IDbCommand = connection.CreateCommand

               command.CommandText = GetQueryMassPaymentAccount()
               command.AddParameterWithValue("@debtor_id", debtorId, DbType.Guid)

               Using reader As IDataReader = command.ExecuteReader

                  While reader.Read
                     massPaymentAccounts.Add(ConvertToMassPaymentAccountInfo(reader))
                  End While

               End Using

               Return massPaymentAccounts

            End Using

         Catch ex As Exception

            Dim s = "Произошла ошибка при получении списка счетов."
            LOG.Error(s, ex)

         End Try

         Return massPaymentAccounts


      End Function

      ''' <summary>
      ''' Returns an empty string when the dialog is cancelled or the chosen account has no usable
      ''' id. Otherwise it returns the JSON of a MassPaymentAccountInfo.
      ''' </summary>
      Public Shared Function ShowAccountDialog(manprocID As Guid, debtorId As Guid, bankAccount As Boolean) As String

         Dim dsDeptorAccount = DeptorAccountBO.GetByDeptorId(debtorId, Nothing)

         Dim bridge As New DebtorAccountBridge
         Dim massPaymentAccountInfo As String = String.Empty
         Using frm As New GARTARO.Data.CS.Debtor.Forms.FormDebtorAccount(LicenseManager2.CurrentLicense.license_id, WorkspaceState.MaxSupportDate,
                                                                     bridge, dsDeptorAccount,
                                                                     manprocID, debtorId,
                                                                     WorkspaceState.CurrentUser.Id, False, False, False)
            frm.FormSettings = New GARTARO.Data.CS.Debtor.Forms.FormDebtorAccount.FormFormDebtorAccountSetting(GARTARO.Data.CS.Debtor.Forms.FormDebtorAccount.FormSettingFlag.IsBlockPurpiseSelectionAll)

            ' NewRow only creates a detached row, so the dataset is not changed. The row just
            ' seeds the form with account type 1 for a bank account or 0 otherwise.
            Dim account As DeptorAccountDS.DeptorAccountRow = CType(dsDeptorAccount.DeptorAccount.NewRow(), DeptorAccountDS.DeptorAccountRow)
            account.account_type = If(bankAccount, 1, 0)
            frm.DebtorBankAccount = GARTARO.Data.CS.Debtor.Model.DebtorAccountHelper.GetDebtorBankAccount(account)

            If frm.ShowDialog() = DialogResult.OK Then
               Dim accountInfo As MassPaymentAccountInfo = ToAccountInfo(frm.DebtorBankAccount)
               If accountInfo IsNot Nothing Then
                  massPaymentAccountInfo = JsonConvert.SerializeObject(accountInfo)
               End If
            End If
         End Using

         Return massPaymentAccountInfo
      End Function

      ''' <summary>
      ''' Returns Nothing when the account id is empty or not a valid Guid. IsMain is set only when
      ''' BankAccountPurpose is 1.
      ''' </summary>
      Public Shared Function ToAccountInfo(debtorBankAccount As GARTARO.Domain.Debtor.BankAccount.DebtorBankAccount) As MassPaymentAccountInfo
         Dim debtorBankAccountId As Guid

         If String.IsNullOrEmpty(debtorBankAccount.DebtorBankAccountId) Then
            Return Nothing
         End If
         If Not Guid.TryParse(debtorBankAccount.DebtorBankAccountId, debtorBankAccountId) Then
            Return Nothing
         End If

         Return New MassPaymentAccountInfo With {
            .Id = debtorBankAccountId,
            .BankName = debtorBankAccount.BankName,
            .AccountNumber = debtorBankAccount.BankAccountNumber,
            .IsMain = (debtorBankAccount.BankAccountPurpose = 1)
            }
      End Function
   End Class
End Namespace
