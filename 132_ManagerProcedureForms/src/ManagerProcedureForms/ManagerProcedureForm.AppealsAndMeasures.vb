' Runs the appeals panel and the measures tab of the procedure form. Appeals are kept in _appeals
' and edited through modal dialogs. Measures come from two sources that are merged into
' MeasureBindings: user-entered measures live in _measureItems and are stored as JSON in the
' measure column of the first ManagerProcedure row, while read-only measures are generated into
' _mailMeasures from outgoing letters and their replies. When Common.g_IsProPlus is set, each
' create, edit or delete first checks permissions, then opens a dialog and refreshes the lists on
' OK. UpdateFields redraws the list, numbering user measures first and letter measures after them.
Imports System.Text.RegularExpressions
Imports OBVEVO.Data
Imports OBVEVO.Data.BO
Imports OBVEVO.Data.BO.Mail
Imports OBVEVO.UIBase
Imports OBVEVO.Common
Imports OBVEVO.Domain.Declension
Imports GARTARO.NameDeclension.Core
Imports OBVEVO.Domain
Imports OBVEVO.Domain.Procedures
Imports OBVEVO.WebForms.Interfaces
Imports GARTARO.UserPermission
Imports GARTARO.Common.CS.AppCommands
Imports log4net

Namespace ManagerProcedureForms
  Partial Public Class ManagerProcedureForm
    Inherits Form
    Implements IManagerProcedurePropsExternal, IManagerProcedureForm

    ' Меры по обеспечению сохранности
    ' Отслеживание апелляций

    Const _procReadinessIndex As Integer = 2

#Region "Панель апелляций"

    ' Удаление апелляции
    Private Sub RemoveAppeal(ByVal index As Integer)
      ' Проверка уровня доступа
      Try
        ' The check runs only when Common.g_IsProPlus is set; if it throws, the error is logged
        ' and removal continues as if it were permitted.
        If Common.g_IsProPlus AndAlso
            Not PermissionChecker.IsOperationAvailable(WorkspaceState.CurrentUser, _projectGroup, CommonEmployer.Delete) Then

          Alert.Warning(Me, PermissionChecker.NotEnoughEmplAccessLevel)
          Exit Sub

        End If
      Catch ex As Exception
        _log.ErrorFormat("Ошибка при проверке уровня доступа: {0}", ex)
      End Try

      ' An index of -1 exits here with no change, but only after the permission check above has
      ' already run.
      If index = -1 Then Exit Sub
      _appeals.RemoveAt(index)
      RefreshAppealsList()
    End Sub

    ' Создание апелляции
    Private Sub AddAppeal()
      ' Проверка уровня доступа
      Try
        ' Adding needs Create permission; without it a warning is shown and no dialog opens.
        If Common.g_IsProPlus AndAlso
            Not PermissionChecker.IsOperationAvailable(WorkspaceState.CurrentUser, _projectGroup, CommonEmployer.Create) Then

          Alert.Warning(Me, PermissionChecker.NotEnoughEmplAccessLevel)
          Exit Sub

        End If
      Catch ex As Exception
        _log.ErrorFormat("Ошибка при проверке уровня доступа: {0}", ex)
      End Try

      Dim iReadonly As Boolean = False
      ' Recovery, sanation and bankruptcy modes use ArbitrationAppealForm, read through its Appeal
      ' property; any other mode uses AppealEditForm and its CurrentAppeal. A new appeal is passed
      ' as Nothing and always opens editable.
      If IsRecoveryMode OrElse IsSanationMode OrElse IsBankruptcyMode Then
        Dim defForm As New ArbitrationAppealForm(iReadonly, Nothing)
        If defForm.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
          ' Only an OK result appends the appeal; cancelling leaves _appeals unchanged.
          _appeals.Add(defForm.Appeal)
          defForm.Close()
          RefreshAppealsList()
        End If
      Else
        Dim frm5 As New AppealEditForm(iReadonly, Nothing)
        If frm5.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
          _appeals.Add(frm5.CurrentAppeal)
          frm5.Close()
          RefreshAppealsList()
        End If
      End If
    End Sub

    ' Изменение апелляции
    Private Sub EditAppeal(ByVal index As Integer)
      If index = -1 Then Exit Sub
      Dim iReadonly As Boolean = False
      Try
        ' Lacking Update permission does not block editing; the dialog opens read-only instead,
        ' unlike add and delete, which stop with a warning.
        If Common.g_IsProPlus AndAlso
            Not PermissionChecker.IsOperationAvailable(WorkspaceState.CurrentUser, _projectGroup, CommonEmployer.Update) Then

          iReadonly = True
        End If
      Catch ex As Exception
        _log.ErrorFormat("Ошибка при проверке уровня доступа: {0}", ex)
      End Try

      If IsRecoveryMode OrElse IsSanationMode OrElse IsBankruptcyMode Then
        Dim defForm As New ArbitrationAppealForm(iReadonly, _appeals(index))
        If defForm.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
          ' The result replaces the item at the same index, so the appeal keeps its place in the
          ' list.
          _appeals(index) = defForm.Appeal
          defForm.Close()
          RefreshAppealsList()
        End If
      Else
        Dim frm5 As New AppealEditForm(iReadonly, _appeals(index))
        If frm5.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
          _appeals(index) = frm5.CurrentAppeal
          frm5.Close()
          RefreshAppealsList()
        End If
      End If
    End Sub

#End Region


#Region "Вкладка -Меры-"

    ' Создание. Показать диалог создания мер
    Private Sub ShowFormMeasureInfoToCreate()
      ' Проверка уровня доступа
      Try
        If Common.g_IsProPlus AndAlso
            Not PermissionChecker.IsOperationAvailable(WorkspaceState.CurrentUser, _projectGroup, CommonEmployer.Create) Then

          Alert.Warning(Me, PermissionChecker.NotEnoughEmplAccessLevel)
          Exit Sub

        End If
      Catch ex As Exception
        _log.ErrorFormat("Ошибка при проверке уровня доступа: {0}", ex)
      End Try

      Dim onReadOnly As Boolean = False
      ' Passing Nothing as the last argument opens the dialog for a new measure of the current
      ' procedure type.
      Dim measureForm As New PropertyMeasureForm(_procedureTypeId, onReadOnly, Nothing)
      If measureForm.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
        ' The new measure goes into MeasureBindings first; RefreshMeasureList then copies the
        ' bindings into _measureItems, which must happen before UpdateFields clears and rebuilds
        ' MeasureBindings.
        MeasureBindings.Add(measureForm._measureInfo)
        RefreshMeasureList()

        measureForm.Close()
        Call UpdateFields()
      End If
    End Sub

    ' Изменение
    Private Sub ucFed_SelectItem(measure As MeasureInfo)
      ' Measures generated from correspondence cannot be opened for editing; they are rebuilt from
      ' mail records on every load.
      If measure.ИзДелопроизводства Then
        Exit Sub
      End If
      Dim onReadOnly As Boolean = False
      Try
        If Common.g_IsProPlus AndAlso
            Not PermissionChecker.IsOperationAvailable(WorkspaceState.CurrentUser, _projectGroup, CommonEmployer.Update) Then

          onReadOnly = True
        End If
      Catch ex As Exception
        _log.ErrorFormat("Ошибка при проверке уровня доступа: {0}", ex)
      End Try
      ' The existing MeasureInfo is passed in and is not added again on OK; RefreshMeasureList
      ' picks it up again from MeasureBindings.
      Dim onByConfig2 As New PropertyMeasureForm(_procedureTypeId, onReadOnly, measure)
      If onByConfig2.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
        RefreshMeasureList()
        Call UpdateFields()
      End If
    End Sub

    ' Удаление меры
    Private Sub ucFed_DeleteItem(measure As MeasureInfo)
      ' Проверка уровня доступа
      Try
        ' Delete permission is checked before the correspondence flag, so a user without rights
        ' sees the warning even for a generated measure.
        If Common.g_IsProPlus AndAlso
            Not PermissionChecker.IsOperationAvailable(WorkspaceState.CurrentUser, _projectGroup, CommonEmployer.Delete) Then

          Alert.Warning(Me, PermissionChecker.NotEnoughEmplAccessLevel)
          Exit Sub

        End If
      Catch ex As Exception
        _log.ErrorFormat("Ошибка при проверке уровня доступа: {0}", ex)
      End Try

      If measure.ИзДелопроизводства Then
        Exit Sub
      End If
      ' The measure is removed only after the user confirms.
      If Alert.YesNo(Me, "Удалить меру?") Then
        MeasureBindings.Remove(measure)
        Call RefreshMeasureList()
        Call UpdateFields()
      End If
    End Sub

    ' Обновление полей по мерам
    Private Sub RefreshMeasureList()
      ' Rebuilds _measureItems from MeasureBindings and drops generated letter measures, so only
      ' user-entered ones are serialized.
      _measureItems.Clear()

      For i As Integer = 0 To MeasureBindings.Count - 1
        If Not DirectCast(MeasureBindings(i), MeasureInfo).ИзДелопроизводства Then
          _measureItems.Add(DirectCast(MeasureBindings(i), MeasureInfo))
        End If
      Next

      ' The order is by kind, then by date. The same order is used in UpdateFields and
      ' LoadFromString, so numbering stays consistent.
      _measureItems = _measureItems.OrderBy(Function(obj) obj.ВидМеры).ThenBy(Function(obj) obj.ДатаПринятойМеры).ToList
      ' Only the in-memory row changes here; UpdateFields writes it to the database when _formMode
      ' equals _procReadinessIndex.
      _procedureDataSet.ManagerProcedure(0).measure = (New System.Web.Script.Serialization.JavaScriptSerializer).Serialize(ToDataMeasureInfos(_measureItems))
    End Sub

    ' Открытие дополнительного окна к мерам
    Private Sub OpenMeasure(measureid As Guid)
      ' Opens the outgoing-letter dialog for the letter behind a generated measure; on OK the
      ' measure list is redrawn.
      Dim IO As New MailOutProps.MailOutPropsForm(ManProcId, measureid, WorkspaceState.CurrentUser.Id, Nothing, False, False, Nothing, 0)
      If IO.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
        Call UpdateFields()
      End If
    End Sub

    ''' <summary>
    ''' Opens a new incoming-letter dialog (Guid.Empty) linked to the outgoing letter mmr, so that a
    ''' reply can be registered against a generated measure; this needs Create permission.
    ''' </summary>
    Private Sub ShowFormEfimerOnProcStep(mmr As Guid)
      ' Проверка уровня доступа
      Try
        If Common.g_IsProPlus AndAlso
            Not PermissionChecker.IsOperationAvailable(WorkspaceState.CurrentUser, _projectGroup, CommonEmployer.Create) Then

          Alert.Warning(Me, PermissionChecker.NotEnoughEmplAccessLevel)
          Exit Sub

        End If
      Catch ex As Exception
        _log.ErrorFormat("Ошибка при проверке уровня доступа: {0}", ex)
      End Try

      Dim wndEMR As New MailRegistryForms.MailInPropsForm(ManProcId, Guid.Empty, WorkspaceState.CurrentUser.Id, mmr, False)
      If wndEMR.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
        ' LoadFromString regenerates _mailMeasures from the mail records, so the new reply appears
        ' in the measure's result before UpdateFields redraws.
        LoadFromString(_procedureDataSet.ManagerProcedure(0).measure)
        Call UpdateFields()
      End If
    End Sub

    Private Sub OpenFormEfimerOnProcStep(measureid As Guid)
      ' Opens an existing incoming letter by its id.
      Dim wndEMR As New MailRegistryForms.MailInPropsForm(ManProcId, measureid, WorkspaceState.CurrentUser.Id, Nothing, False)
      If wndEMR.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
        Call UpdateFields()
      End If
    End Sub

    ''' <summary>
    ''' Works in two phases. When _formMode equals _procReadinessIndex (2), it reloads the stored
    ''' JSON, which also regenerates the letter measures, re-serializes the user measures and saves
    ''' the dataset through ManagerProcedureBO.Update. It then rebuilds MeasureBindings from
    ''' _measureItems and _mailMeasures with one running number.
    ''' </summary>
    Private Sub UpdateFields()
      If _formMode = _procReadinessIndex Then
        Dim row = _procedureDataSet.ManagerProcedure(0)
        LoadFromString(row.measure)
        ' LoadFromString has just refilled the bindings, so this copy keeps only non-generated
        ' measures for saving.
        _measureItems.Clear()
        For i As Integer = 0 To MeasureBindings.Count - 1
          If Not DirectCast(MeasureBindings(i), MeasureInfo).ИзДелопроизводства Then
            _measureItems.Add(DirectCast(MeasureBindings(i), MeasureInfo))
          End If
        Next

        row.measure = (New System.Web.Script.Serialization.JavaScriptSerializer).Serialize(ToDataMeasureInfos(_measureItems))
        ManagerProcedureBO.Update(_procedureDataSet, Nothing)
      End If

      ' Clearing must come after the copy above, because once the bindings are empty _measureItems
      ' is the only source of user measures.
      MeasureBindings.Clear()
      _measureItems = _measureItems.OrderBy(Function(obj) obj.ВидМеры).ThenBy(Function(obj) obj.ДатаПринятойМеры).ToList

      ' For example, two user measures and three letters give 1 and 2 to the sorted user measures,
      ' then 3, 4 and 5 to the letters in send-date order.
      Dim iNumber As Integer = 1
      For Each m In _measureItems
        m.Номер = iNumber
        iNumber += 1
      Next

      _measureItems.ForEach(AddressOf ForwardAddMeasureItem)

      ' Letter numbers are reassigned here even outside readiness mode, where _mailMeasures keeps
      ' whatever the last LoadFromString built.
      For Each m In _mailMeasures
        m.Номер = iNumber
        iNumber += 1
      Next

      _mailMeasures.ForEach(AddressOf ForwardAddMeasureEntry)
      _measureList.UpdateMeasureList(MeasureBindings)
      _measureList.UpdateLayout()
    End Sub

    ''' <summary>
    ''' Fills _measureItems from JSON and _mailMeasures from the mail records, numbers the user
    ''' measures from 1, then pushes both sets into the bindings through the forwarding handlers.
    ''' </summary>
    Private Sub LoadFromString(ByVal jsonstring As String)
      Try
        ' Nothing or an empty string gives an empty list, so a procedure with no saved measures
        ' still shows its letter measures.
        If jsonstring Is Nothing Or String.IsNullOrEmpty(jsonstring) Then
          _measureItems = New List(Of MeasureInfo)
        Else
          _measureItems = (New System.Web.Script.Serialization.JavaScriptSerializer).Deserialize(Of List(Of MeasureInfo))(jsonstring)
        End If

        ' Passing the count makes the letter measures start numbering right after the user
        ' measures.
        LoadAllMeasures(_measureItems.Count)
        MeasureBindings.Clear()
        _measureItems = _measureItems.OrderBy(Function(obj) obj.ВидМеры).ThenBy(Function(obj) obj.ДатаПринятойМеры).ToList

        For i As Integer = 0 To _measureItems.Count - 1
          _measureItems(i).Номер = i + 1
        Next

        _measureItems.ForEach(AddressOf ForwardAddMeasureRecord)
        _mailMeasures.ForEach(AddressOf ForwardAddMeasureRow)
      Catch ex As Exception
        ' Any failure, including malformed JSON or a data access error, is rethrown as BOException
        ' with the original as the inner exception.
        Throw New BOException("Ошибка при получении мер по обеспечению сохранности", ex)
      End Try
    End Sub

    ''' <summary>
    ''' Builds one read-only measure for each outgoing letter sent between the start of the
    ''' procedure and now, with its replies. savedCount is the number already used by saved
    ''' measures, so these measures continue the numbering. With 3 saved measures, the letters get
    ''' 4, 5, and so on.
    ''' </summary>
    Private Sub LoadAllMeasures(savedCount As Integer)
      _mailMeasures.Clear()
      Dim selReporter = ManagerProcedureBO.GetByManProcId(ManProcId)
      Dim proc As ManagerProcedureDS.ManagerProcedureRow = selReporter.ManagerProcedure(0)
      ' The resolution start date takes precedence; procedure_start is used only when it is null.
      Dim procStartDate As DateTime = If(proc.Isproc_start_resoluteNull, proc.procedure_start, proc.proc_start_resolute)
      Dim outPackages = DirectCast(MailOutBO.GetByManProcIdAndSendDatesPeriod(ManProcId, procStartDate, DateTime.Now), MailOutDS)

      Dim inFromReest = MailInBO.GetByManProcIdAndIncludeReport(ManProcId, True)

      If outPackages.MailOut.Count > 0 Then
        Dim lstPackages As List(Of MailOutDS.MailOutRow) = outPackages.MailOut.ToList
        ' Letters with a send date come first in ascending order; undated ones follow in their
        ' query order.
        Dim lstPackagesWithSendDate As List(Of MailOutDS.MailOutRow) = lstPackages.Where(Function(mailo As MailOutDS.MailOutRow) (Not mailo.Issend_dateNull)).OrderBy(Function(mailo As MailOutDS.MailOutRow) mailo.send_date).ToList
        lstPackagesWithSendDate.AddRange(lstPackages.Where(Function(mailo As MailOutDS.MailOutRow) (mailo.Issend_dateNull)).ToList)

        For Each pack In lstPackagesWithSendDate
          Dim measure As New MeasureInfo
          savedCount += 1
          measure.Номер = savedCount
          measure.ВидМеры = "Иные меры"
          ' Because this flag is set, edit, delete and serialization all skip these measures.
          measure.ИзДелопроизводства = True

          Dim ds1 = String.Empty
          If Not pack.Issend_dateNull Then
            ds1 = String.Format(" от {0}", pack.send_date.ToShortDateString)
          End If
          measure.ДанныеОбИсходящем = String.Format("Исходящее № {0}{1}", pack.mail_number, ds1)
          measure.IDИсходящего = pack.mail_id

          If Not pack.IssenderNull Then
            measure.НаименованиеПолучателя = pack.sender
          End If

          ' An undated letter has no measure date and shows only its trimmed report text; a dated
          ' one puts the short send date in front of that text.
          If pack.Issend_dateNull Then
            measure.ДатаПринятойМеры = Nothing
            measure.ПринятаяМера = pack.report_string.Trim
          Else
            measure.ДатаПринятойМеры = pack.send_date
            measure.ПринятаяМера = String.Format("{0} {1}", pack.send_date.ToShortDateString, pack.report_string.Trim)
          End If

          Dim outMailId As Guid = pack.mail_id
          ' Replies are the incoming records whose out_mail_id matches this letter.
          Dim lstIncomes = inFromReest.MailIn.Where(Function(mailin As MailDS.MailInRow) mailin.out_mail_id = outMailId).ToList
          If lstIncomes.Count > 0 Then
            ' The list is created whenever any reply exists, even if none passes the
            ' include_report check below, so it can stay empty.
            measure.Входящие = New List(Of MeasureMailReply)

            ' Replies use the same ordering as letters: dated ones ascending, undated ones last.
            Dim lstAnswerInc As List(Of MailDS.MailInRow) = lstIncomes.Where(Function(mailin As MailDS.MailInRow) (Not mailin.Isreceipt_dateNull)).OrderBy(Function(mailin As MailDS.MailInRow) mailin.receipt_date).ToList
            lstAnswerInc.AddRange(lstIncomes.Where(Function(mailin As MailDS.MailInRow) mailin.Isreceipt_dateNull).ToList)
            For Each incM As MailDS.MailInRow In lstAnswerInc
              ' Once Результат has text, "; " and a line break are appended before the next
              ' reply's text.
              If Not String.IsNullOrEmpty(measure.Результат) Then
                measure.Результат &= "; "
                measure.Результат &= vbNewLine
              End If


              If incM.include_report() = True Then
                Dim sIsf As String
                ' The sender is named in the genitive case as follows. With no request type, it is
                ' the reply's sender. With type 13, it is the debtor: the declined personal full
                ' name for a physical person, otherwise the declined fullname. With type 11, it is
                ' the debtor's name plus, when present, the manager's full name in the genitive,
                ' with gender taken from morphological analysis. Any other type uses the reply's
                ' sender.
                If pack.Istype_requestNull Then
                  sIsf = DeclensionUtils.GetTextToPadezh(incM.sender, Padezh.Genitive)
                ElseIf CInt(pack.type_request) = 13 Then

                  Dim debtRow As DeptorDS.DeptorRow = DeptorBO.GetById(proc.deptor_id).Deptor(0)
                  If DeptorBO.IsPhysical(debtRow) Then
                    sIsf = DeclensionUtils.GetFullName(DebtorDeclension.GetNameDeclension(debtRow, Nothing, Nothing), Padezh.Genitive)
                  Else
                    sIsf = DeclensionUtils.GetTextToPadezh(debtRow.fullname, Padezh.Genitive)
                  End If
                ElseIf CInt(pack.type_request) = 11 Then
                  Dim debtRow As DeptorDS.DeptorRow = DeptorBO.GetById(proc.deptor_id).Deptor(0)
                  Dim strMN = DeptorBO.GetDebtorManagerFullName(debtRow)
                  sIsf = debtRow.name
                  If Not strMN.Equals(String.Empty) Then
                    sIsf &= ", " & GARTARO.NameDeclension.Core.MorpherDeclension.ExclusionWordsName.GetFIOToPadezh(strMN, Padezh.Genitive, CInt(New Slepov.Russian.Morpher.Склонятель().Проанализировать(strMN).РодЧисло) <> 0)
                  End If
                Else
                  sIsf = DeclensionUtils.GetTextToPadezh(incM.sender, Padezh.Genitive)
                End If

                If incM.Isreceipt_dateNull Then
                  If Not incM.Isreport_stringNull Then
                    measure.Результат &= String.Format("{0}", incM.report_string.Trim)
                  Else
                    measure.Результат &= String.Format("Получен ответ от {0}", sIsf)
                  End If
                Else
                  If Not incM.Isreport_stringNull Then
                    Dim reesterResString = incM.report_string
                    If (reesterResString.Length > 1) Then
                      ' If a report string starts with a date in dd.mm.yyyy form, that date is
                      ' stripped and the receipt date is put in front instead, so only one date
                      ' shows. Strings of one character or less skip this check.
                      Dim regex As New Regex("^\d\d\.\d\d\.\d\d\d\d")
                      Dim match As Match = regex.Match(incM.report_string)
                      If (match.Success) Then
                        reesterResString = regex.Replace(reesterResString, "").Trim
                      End If
                    End If
                    measure.Результат &= String.Format("{0} {1}", incM.receipt_date.ToShortDateString(), reesterResString.Trim)
                  Else
                    measure.Результат &= String.Format("{0} получен ответ от {1}", incM.receipt_date.ToShortDateString(), sIsf)
                  End If
                End If
                Dim ds = String.Empty
                If Not incM.Isreceipt_dateNull Then
                  ds = String.Format(" от {0}", incM.receipt_date.ToShortDateString)
                End If

                ' Each included reply is linked to the measure by its id, with a label showing its
                ' number and, if present, its receipt date.
                measure.Входящие.Add(New MeasureMailReply With {.IDВходящего = incM.mail_id, .ДанныеОВходящем = String.Format("Входящее № {0}{1}", incM.mail_number, ds)})
              End If
            Next
          End If
          _mailMeasures.Add(measure)
        Next
      End If
    End Sub

    ''' <summary>
    ''' Passes the case number to the arbitration interop helper, which opens the page for that
    ''' case.
    ''' </summary>
    Public Sub OpenKadArbitr(caseNumber As String) Implements IManagerProcedurePropsExternal.OpenKadArbitr, IManagerProcedureForm.OpenKadArbitr
      OBVEVO.Interop.Arbitr.OpenPageOfActOnArbitr(caseNumber)
    End Sub

#End Region

  End Class
End Namespace
