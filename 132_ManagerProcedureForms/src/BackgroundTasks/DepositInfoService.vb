Imports OBVEVO.Data
Imports OBVEVO.Data.BO
Imports ManagerProcedureForms

Namespace BackgroundTasks
''' <summary>
''' Opens the deposit details dialog for a debtor procedure, saves the result and can then open the
''' procedure document linked to it.
''' </summary>
Public Class DepositInfoService

   ''' <summary>
   ''' Ввод и сохранение сведений о депозитах процедуры должника.
   ''' </summary>
   ''' <param name="manProcId">ID Процедуры должника в таблице ManagerProcedure в LORDATEC </param>
   ''' <param name="owner">Ссылка на родительскую форму(как правило)</param>
   Public Shared Function ShowDepositInfo(manProcId As Guid, Optional owner As IWin32Window = Nothing) _
       As OBVEVO.Domain.ManagerProcedure.InfoAboutDeposit


      ' The procedure row is looked up by its ID in the ManagerProcedure table; the dialog is
      ' never shown without it.
      Dim manProcTable = OBVEVO.Data.BO.ManagerProcedureBO.GetByManProcId(manProcId)

      If manProcTable.ManagerProcedure.Count = 0 Then
         Throw New InvalidOperationException(
             String.Format(
                  "Форма сведений о депозитах не будет открыта так как не найдена процедура {0} в базе данных LORDATEC.",
                  manProcId))

      End If

      Dim manProcRow = manProcTable.ManagerProcedure(0)
      Dim infoAboutDeposit As OBVEVO.Domain.ManagerProcedure.InfoAboutDeposit = Nothing

      ' Deposit details are stored as JSON text in info_about_deposit. A null or empty column
      ' passes Nothing on, so EditDepositInfo fills in the defaults.
      If Not manProcRow.Isinfo_about_depositNull AndAlso Not String.IsNullOrEmpty(manProcRow.info_about_deposit) Then
         infoAboutDeposit = Newtonsoft.Json.JsonConvert.DeserializeObject(Of OBVEVO.Domain.ManagerProcedure.InfoAboutDeposit)(manProcRow.info_about_deposit)
      End If

      ' The procedure_id of the same row is passed on because ShowActionDocument picks the
      ' document class by procedure type.
      Return EditDepositInfo(manProcId, manProcTable.ManagerProcedure(0).procedure_id, infoAboutDeposit, owner)
   End Function

   ''' <summary>
   ''' Ввод и сохранение сведений о депозитах процедуры должника.
   ''' </summary>
   ''' <param name="manProcId">ID Процедуры должника в таблице ManagerProcedure в LORDATEC </param>
   ''' <param name="owner">Ссылка на родительскую форму(как правило)</param>
   Public Shared Function EditDepositInfo(manProcId As Guid, procedureId As Guid, infoAboutDeposit As OBVEVO.Domain.ManagerProcedure.InfoAboutDeposit, Optional owner As IWin32Window = Nothing) _
       As OBVEVO.Domain.ManagerProcedure.InfoAboutDeposit

      ' A procedure with no saved details opens the form with transfer in favour of the manager
      ' set and 25000 as the amount transferred to the deposit.
      If infoAboutDeposit Is Nothing Then
         infoAboutDeposit = New OBVEVO.Domain.ManagerProcedure.InfoAboutDeposit
         infoAboutDeposit.TransferInFavorOfAU = True
         infoAboutDeposit.TransferredToDeposit = 25000
      End If

      'Устанавливаем по умолчанию отметку согласия на сохранения в таблице ActionDocument
      Dim storeInActionDoc As Boolean = False
      Dim result As OBVEVO.Domain.ManagerProcedure.InfoAboutDeposit = Nothing

      'Ввод данных и сохранение сведений о депозитах
      Using frmDeposit = New DepositInfoForm(infoAboutDeposit)

         ' Details are saved only when the dialog returns OK. On any other result nothing is
         ' written and the function returns Nothing.
         If frmDeposit.ShowDialog(owner) = DialogResult.OK Then
            result = frmDeposit._infoAboutDeposit

            OBVEVO.Data.BO.ManagerProcedureBO.UpdateInfoAboutDeposit(manProcId, Newtonsoft.Json.JsonConvert.SerializeObject(result), Nothing)

            storeInActionDoc = frmDeposit._docRequested
         End If
      End Using


      ' The document form is opened only after the deposit form has been disposed. The two dialogs
      ' are never open together, and the details are already saved by then.
      If result IsNot Nothing AndAlso storeInActionDoc Then
         ShowActionDocument(manProcId, procedureId, owner)
      End If


      Return result

   End Function

   ''' <summary>
   '''  Открытие документа процедуры для заполнения
   ''' </summary>
   ''' <param name="manProcId">ID Процедуры должника в таблице ManagerProcedure в LORDATEC </param>
   ''' <param name="owner">Ссылка на родительскую форму(как правило)</param>
   Public Shared Sub ShowActionDocument(manProcId As Guid, procedureId As Guid, Optional owner As IWin32Window = Nothing)

      ' There are two document classes. The first is used for a procedure whose type is the
      ' unconfirmed one, and the second for every other type.
      Dim newClasDocumentNeedToFill = New Guid("{0000297A-0000-0000-0000-000000000000}")
      Dim deftypeAUFinansForNotConfirmedProcedure As Guid = DBCommon.GetGuid(DBCommon.ManagerProcedureType.DebtRestructuring)
      If Not procedureId.Equals(deftypeAUFinansForNotConfirmedProcedure) Then
         newClasDocumentNeedToFill = New Guid("{00002931-0000-0000-0000-000000000000}")
      End If
      Dim fadoc = ActionDocumentBO.GetByDocumentAndProcedure(procedureId, newClasDocumentNeedToFill)
      If fadoc.ActionDocument.Count = 0 Then
         Return
      End If

      Using frm = New ActionEditForm(manProcId, fadoc.ActionDocument.Item(0).action_id,
      newClasDocumentNeedToFill, owner, True, Nothing, Nothing, "")
         frm.ShowDialog(owner)
      End Using
   End Sub


End Class
End Namespace
