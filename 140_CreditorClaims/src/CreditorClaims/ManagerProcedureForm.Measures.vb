' Manages a procedure's appeals and its measures through modal dialogs, and in enterprise mode
' gates adding, editing and deleting with a permission check on the project group. Measures are
' kept in two lists. _measures holds measures stored as JSON in the measure column of the first
' ManagerProcedure row. _otherMeasures is rebuilt from outgoing mail and its incoming replies, and
' every entry has ИзДелопроизводства set. MeasureBindings feeds the list control: SortMeasures
' rebuilds _measures from it and writes the JSON back, LoadMeasures reads the JSON and refills
' both lists, and RenumberMeasures runs after every change to number the measures and push the
' bindings into _measureList.
Imports GARTARO.Common.CS.AppCommands
Imports GARTARO.UserPermission
Imports OBVEVO.Common
Imports OBVEVO.WebForms.Interfaces

Namespace ManagerProcedureForms
Partial Public Class ManagerProcedureForm
    Inherits System.Windows.Forms.Form

#Region "ОБЕСПЕЧИТЕЛЬНЫЕ МЕРЫ"

    '''<summary>
    '''Удалить 
    '''</summary>
    Private Sub DeleteAppealAt(ByVal appealIndex As Integer)

        '==Проверка наличия прав для удаления дочернего функционального элемента
        Try
            ' The Delete right is checked only in enterprise mode. A denied right and an exception
            ' thrown by the check both end with the same warning and no removal.
            If Common.g_IsEnterprise AndAlso
                Not PermissionChecker.IsOperationAvailable(WorkspaceState.CurrentUser, Me._projectGroup, CommonEmployer.Delete) Then

                Alert.Warning(Me, PermissionChecker.NotEnoughEmplAccessLevel)
                Exit Sub
            End If

        Catch ex As Exception
            _log.ErrorFormat("Ошибка при проверке уровня доступа: {0}", ex)
            Alert.Warning(Me, PermissionChecker.NotEnoughEmplAccessLevel)
            Exit Sub
        End Try
        '==/Проверка наличия прав для удаления дочернего функционального элемента

        If Not appealIndex = -1 Then
            ' An index of -1 means nothing is selected, so the list is left unchanged.
            _appeals.RemoveAt(appealIndex)
            RefreshAppealsList()
        End If
    End Sub


    '''<summary>
    '''Редактировать 
    '''</summary>
    Private Sub EditAppealAt(ByVal appealIndex As Integer)
        ' A -1 index skips the whole edit, including the permission check.
        If Not appealIndex = -1 Then

            '==Проверка наличия прав для изменения дочернего функционального элемента
            Dim ИзменениеЗапрещено As Boolean = False

            Try
                ' A missing Update right does not stop the edit, unlike delete. It only sets
                ' ИзменениеЗапрещено, which both dialogs receive as their first argument, and an
                ' exception in the check sets it as well.
                If Common.g_IsEnterprise AndAlso Not PermissionChecker.IsOperationAvailable(WorkspaceState.CurrentUser, Me._projectGroup, CommonEmployer.Update) Then

                    ИзменениеЗапрещено = True
                End If

            Catch ex As Exception
                _log.ErrorFormat("Ошибка при проверке уровня доступа: {0}", ex)
                ИзменениеЗапрещено = True
            End Try
            '==/Проверка наличия прав для изменения дочернего функционального элемента

            If CanMove OrElse IsReadOnlyMode OrElse UseBrowserHistoryEditor Then

                ' The arbitration dialog is chosen when CanMove, IsReadOnlyMode or
                ' UseBrowserHistoryEditor is set, and AppealEditForm otherwise. Either way, on OK
                ' the dialog's result replaces the appeal at the same index before the list is
                ' redrawn.
                Dim frmArbitration As New ArbitrationAppealForm(ИзменениеЗапрещено, _appeals(appealIndex))

                If frmArbitration.ShowDialog(Me) = DialogResult.OK Then
                    _appeals(appealIndex) = frmArbitration.Appeal
                    frmArbitration.Close()
                    RefreshAppealsList()
                End If
            Else

                Dim Form As New AppealEditForm(ИзменениеЗапрещено, _appeals(appealIndex))

                If Form.ShowDialog(Me) = DialogResult.OK Then
                    _appeals(appealIndex) = Form.CurrentAppeal
                    Form.Close()

                    RefreshAppealsList()
                End If

            End If

        End If
    End Sub

    ''' <summary>
    ''' Requires the Create right. The dialog gets Nothing as its measure, the slot EditMeasure
    ''' fills with the measure being edited, and False where EditMeasure passes its
    ''' ИзменениеЗапрещено flag.
    ''' </summary>
    Private Sub AddMeasure()
        '==Проверка наличия прав для создания дочернего функционального элемента
        Try
            If Common.g_IsEnterprise AndAlso
                Not PermissionChecker.IsOperationAvailable(WorkspaceState.CurrentUser, Me._projectGroup, CommonEmployer.Create) Then

                Alert.Warning(Me, PermissionChecker.NotEnoughEmplAccessLevel)
                Exit Sub
            End If

        Catch ex As Exception
            _log.ErrorFormat("Ошибка при проверке уровня доступа: {0}", ex)
            Alert.Warning(Me, PermissionChecker.NotEnoughEmplAccessLevel)
            Exit Sub
        End Try
        '==/Проверка наличия прав для создания дочернего функционального элемента

        Dim letterNotify As Boolean = False
        Dim Form As New PropertyMeasureForm(_procedureId, letterNotify, Nothing)

        If Form.ShowDialog(Me) = DialogResult.OK Then
            ' SortMeasures must run before RenumberMeasures. In state 2 RenumberMeasures reloads
            ' from the JSON that SortMeasures writes, and in other states it reads the _measures
            ' that SortMeasures rebuilds, so in the reverse order the new measure would be lost.
            MeasureBindings.Add(Form._measureInfo)
            SortMeasures()
            Form.Close()
            RenumberMeasures()
        End If


    End Sub

    '''<summary>
    '''Редактировать 
    '''</summary>
    Private Sub EditMeasure(ByVal measure As OBVEVO.Domain.Procedures.MeasureInfo)
        ' Mail-derived measures are skipped here, so no dialog opens for them.
        If Not measure.ИзДелопроизводства Then

            '==Проверка наличия прав для изменения дочернего функционального элемента
            Dim ИзменениеЗапрещено As Boolean = False

            Try
                If Common.g_IsEnterprise AndAlso Not PermissionChecker.IsOperationAvailable(WorkspaceState.CurrentUser, Me._projectGroup, CommonEmployer.Update) Then

                    ИзменениеЗапрещено = True

                End If

            Catch ex As Exception
                _log.ErrorFormat("Ошибка при проверке уровня доступа: {0}", ex)
                ИзменениеЗапрещено = True
            End Try
            '==/Проверка наличия прав для изменения дочернего функционального элемента

            Dim Form As New PropertyMeasureForm(_procedureId, ИзменениеЗапрещено, measure)

            ' Nothing is copied back from the dialog. The re-sort reads measure as it sits
            ' in MeasureBindings.
            If Form.ShowDialog(Me) = DialogResult.OK Then

                ' Same sort-then-renumber order as in AddMeasure, so the edited values reach the
                ' JSON before the list is rebuilt.
                Me.SortMeasures()

                Me.RenumberMeasures()
            End If
        End If
    End Sub

    '''<summary>
    '''Удалить 
    '''</summary>
    Private Sub DeleteMeasure(ByVal measure As OBVEVO.Domain.Procedures.MeasureInfo)
        'Проверка наличия прав для удаления дочернего функционального элемента
        Try
            ' The Delete check runs before the ИзДелопроизводства test. A user without the right
            ' gets the warning even for a mail-derived measure, which this method would never
            ' remove.
            If Common.g_IsEnterprise AndAlso
                Not PermissionChecker.IsOperationAvailable(WorkspaceState.CurrentUser, Me._projectGroup, CommonEmployer.Delete) Then

                Alert.Warning(Me, PermissionChecker.NotEnoughEmplAccessLevel)
                Exit Sub
            End If

        Catch ex As Exception
            _log.ErrorFormat("Ошибка при проверке уровня доступа: {0}", ex)
            Alert.Warning(Me, PermissionChecker.NotEnoughEmplAccessLevel)
            Exit Sub
        End Try
        'Проверка наличия прав для удаления дочернего функционального элемента

        If Not measure.ИзДелопроизводства Then
            ' Answering No leaves the bindings and the JSON unchanged.
            If Alert.YesNo(Me, "Удалить меру?") Then

                ' Removing from the bindings is enough, because SortMeasures rebuilds _measures
                ' and the JSON from them.
                Me.MeasureBindings.Remove(measure)

                Me.SortMeasures()
                Me.RenumberMeasures()
            End If
        End If

    End Sub

    ''' <summary>
    ''' Casts every binding to MeasureInfo and keeps only those without ИзДелопроизводства, so
    ''' mail-derived measures never enter the stored JSON.
    ''' </summary>
    Private Sub SortMeasures()
        _measures.Clear()
        For i As Integer = 0 To Me.MeasureBindings.Count - 1
            If Not CType(Me.MeasureBindings(i), OBVEVO.Domain.Procedures.MeasureInfo).ИзДелопроизводства Then Me._measures.Add(CType(Me.MeasureBindings(i), OBVEVO.Domain.Procedures.MeasureInfo))
        Next

        ' Stored measures are ordered by ВидМеры, and ties are broken by ДатаПринятойМеры.
        Me._measures = _measures.OrderBy(Function(it) it.ВидМеры).ThenBy(Function(it) it.ДатаПринятойМеры).ToList

        ' Only the in-memory dataset row changes here. Within this file, the row is saved to the
        ' database only by RenumberMeasures, and only when _procedureState is 2.
        Me._managerProcedureData.ManagerProcedure(0).measure = New System.Web.Script.Serialization.JavaScriptSerializer().Serialize(ConvertMeasures(Me._measures))
    End Sub




    '''<summary>
    '''Редактировать 
    '''</summary>
    Private Sub OpenMeasureDialog(ByVal mailOutId As Guid)
        ' Opens the outgoing mail for this procedure and only renumbers afterwards. In state 2
        ' that reloads the mail-derived measures, while in other states the current lists are
        ' reused unchanged.
        Dim Form As New MailRegistryForms.MailOutForm(Me.ManProcId, mailOutId, WorkspaceState.CurrentUser.Id, Nothing, False, False, Nothing, 0)
        If Form.ShowDialog(Me) = DialogResult.OK Then
            RenumberMeasures()
        End If
    End Sub


    '''<summary>
    '''Новый 
    '''</summary>
    Private Sub AddDefaultMeasure(ByVal mailOutId As Guid)
        '==Проверка наличия прав для создания дочернего функционального элемента
        Try
            ' Same Create check as AddMeasure.
            If Common.g_IsEnterprise AndAlso
                Not PermissionChecker.IsOperationAvailable(WorkspaceState.CurrentUser, Me._projectGroup, CommonEmployer.Create) Then

                Alert.Warning(Me, PermissionChecker.NotEnoughEmplAccessLevel)
                Exit Sub
            End If

        Catch ex As Exception
            _log.ErrorFormat("Ошибка при проверке уровня доступа: {0}", ex)
            Alert.Warning(Me, PermissionChecker.NotEnoughEmplAccessLevel)
            Exit Sub
        End Try
        '==/Проверка наличия прав для создания дочернего функционального элемента

        Dim Form As New MailRegistryForms.MailInPropsForm(Me.ManProcId, Guid.Empty, WorkspaceState.CurrentUser.Id, mailOutId, False)
        If Form.ShowDialog(Me) = DialogResult.OK Then
            ' Reloading from the stored JSON runs LoadOtherMeasures again, so a newly saved reply
            ' shows up in the mail-derived measures.
            LoadMeasures(Me._managerProcedureData.ManagerProcedure(0).measure)
            RenumberMeasures()
        End If
    End Sub

    '''<summary>
    '''Редактировать 
    '''</summary>
    Private Sub EditMeasureById(ByVal mailInId As Guid)
        ' Opens an existing incoming mail by id, with no outgoing link, then reloads and renumbers
        ' the same way as AddDefaultMeasure.
        Dim Form As New MailRegistryForms.MailInPropsForm(Me.ManProcId, mailInId, WorkspaceState.CurrentUser.Id, Nothing, False)
        If Form.ShowDialog(Me) = DialogResult.OK Then
            LoadMeasures(Me._managerProcedureData.ManagerProcedure(0).measure)
            RenumberMeasures()
        End If
    End Sub

    Private Sub RenumberMeasures()
        ' In state 2 both lists are rebuilt from the JSON and the mail tables, the stored measures
        ' are serialized again, and the dataset is saved through ManagerProcedureBO.Update. In any
        ' other state the lists already in memory are used.
        If _procedureState = 2 Then
            Dim ProcRow As OBVEVO.Data.ManagerProcedureDS.ManagerProcedureRow = _managerProcedureData.ManagerProcedure(0)
            ' LoadMeasures also fills MeasureBindings, which the loop below reads before the
            ' bindings are cleared again.
            LoadMeasures(ProcRow.measure)
            _measures.Clear()
            For i As Integer = 0 To Me.MeasureBindings.Count - 1
                If Not CType(Me.MeasureBindings(i), OBVEVO.Domain.Procedures.MeasureInfo).ИзДелопроизводства Then Me._measures.Add(CType(Me.MeasureBindings(i), OBVEVO.Domain.Procedures.MeasureInfo))
            Next
            ProcRow.measure = New System.Web.Script.Serialization.JavaScriptSerializer().Serialize(ConvertMeasures(Me._measures))
            OBVEVO.Data.BO.ManagerProcedureBO.Update(_managerProcedureData, Nothing)
        End If

        ' The bindings are refilled from scratch. Stored measures come first and are numbered from
        ' 1, and mail-derived measures continue the count after them.
        MeasureBindings.Clear()
        Me._measures = _measures.OrderBy(Function(it) it.ВидМеры).ThenBy(Function(it) it.ДатаПринятойМеры).ToList

        ' With three stored measures and two mail-derived ones, the stored measures get 1, 2, 3
        ' and the mail-derived ones get 4 and 5.
        Dim number As Integer = 1
        For Each measure As OBVEVO.Domain.Procedures.MeasureInfo In _measures
            measure.Номер = number
            number += 1
        Next
        ' Stored and mail-derived measures go into the bindings through different methods,
        ' AddMeasureRecord and AddMeasureRow.
        _measures.ForEach(AddressOf Me.AddMeasureRecord)

        For Each measure As OBVEVO.Domain.Procedures.MeasureInfo In _otherMeasures
            measure.Номер = number
            number += 1
        Next
        _otherMeasures.ForEach(AddressOf Me.AddMeasureRow)

        ' The control receives the rebuilt bindings and then lays itself out again.
        _measureList.UpdateMeasureList(MeasureBindings)
        _measureList.UpdateLayout()
    End Sub


    ''' <summary>
    ''' Обновить списки мер
    ''' </summary>
    ''' <param name="JsonMeasureInfoList"></param>
    Private Sub LoadMeasures(ByVal JsonMeasureInfoList As String)

        Try
            ' A Nothing or empty string gives an empty list, so no deserialization is attempted.
            If JsonMeasureInfoList Is Nothing Or String.IsNullOrEmpty(JsonMeasureInfoList) Then
                _measures = New List(Of OBVEVO.Domain.Procedures.MeasureInfo)
            Else
                ' Deserialized with Json.NET. Malformed text throws and is rewrapped as
                ' BOException below.
                _measures = Newtonsoft.Json.JsonConvert.DeserializeObject(Of List(Of OBVEVO.Domain.Procedures.MeasureInfo))(JsonMeasureInfoList)
            End If

            ' The stored count is passed so mail-derived numbering starts right after it: with
            ' four stored measures, the first mail measure is numbered 5.
            LoadOtherMeasures(_measures.Count)

            MeasureBindings.Clear()
            Me._measures = _measures.OrderBy(Function(it) it.ВидМеры).ThenBy(Function(it) it.ДатаПринятойМеры).ToList

            For i As Integer = 0 To Me._measures.Count - 1
                ' Numbers follow the sorted position and overwrite any Номер read from the JSON.
                Me._measures(i).Номер = i + 1
            Next

            ' Adds rows through the Forward variants, not through the methods RenumberMeasures
            ' uses.
            Me._measures.ForEach(AddressOf Me.ForwardAddMeasureRecord)
            Me._otherMeasures.ForEach(AddressOf Me.ForwardAddMeasureRow)
        Catch ex As Exception
            ' Any failure, including the database reads in LoadOtherMeasures, surfaces as
            ' BOException with the original exception as its inner exception.
            Throw New OBVEVO.Data.BOException("Ошибка при получении мер по обеспечению сохранности", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Builds one "Иные меры" measure for each outgoing mail in the period and attaches its
    ''' replies. The procedure row is read again from the database by ManProcId, not taken from
    ''' _managerProcedureData.
    ''' </summary>
    Private Sub LoadOtherMeasures(ByVal lastNumber As Integer)
        Me._otherMeasures.Clear()

        Dim ProcedureRow As OBVEVO.Data.ManagerProcedureDS.ManagerProcedureRow = OBVEVO.Data.BO.ManagerProcedureBO.GetByManProcId(Me.ManProcId).ManagerProcedure(0)

        'вот с этой даты получаем факсы. 
        Dim ДатаСобрания As Date
        ' The period starts at proc_start_resolute when it is set, and at procedure_start
        ' otherwise.
        If ProcedureRow.Isproc_start_resoluteNull Then
            ДатаСобрания = ProcedureRow.procedure_start
        Else
            ДатаСобрания = ProcedureRow.proc_start_resolute
        End If

        ' Outgoing mail is selected by send date from the start date up to now. Incoming mail is
        ' fetched with the include-report argument True.
        Dim MailOutTable As OBVEVO.Data.MailOutDS = OBVEVO.Data.BO.MailOutBO.GetByManProcIdAndSendDatesPeriod(Me.ManProcId, ДатаСобрания, Date.Now)
        Dim MailIns As OBVEVO.Data.MailDS = OBVEVO.Data.BO.Mail.MailInBO.GetByManProcIdAndIncludeReport(Me.ManProcId, True)

        If MailOutTable.MailOut.Count > 0 Then
            ' Dated mail comes first in ascending send_date order, and undated mail follows in the
            ' order the table returned it.
            Dim MailOutsList As List(Of OBVEVO.Data.MailOutDS.MailOutRow) = MailOutTable.MailOut.ToList()

            Dim МаилаиСДатой As List(Of OBVEVO.Data.MailOutDS.MailOutRow) = (From fa As OBVEVO.Data.MailOutDS.MailOutRow In MailOutsList _
                                                                                                             Where fa.Issend_dateNull = False _
                                                                                                             Order By fa.send_date Select fa).ToList()
            МаилаиСДатой.AddRange((From fa As OBVEVO.Data.MailOutDS.MailOutRow In MailOutsList Where fa.Issend_dateNull Select fa).ToList())

            For Each Maila As OBVEVO.Data.MailOutDS.MailOutRow In МаилаиСДатой
                Dim NewMeasure As New OBVEVO.Domain.Procedures.MeasureInfo

                ' Numbers continue from the stored count, although LoadMeasures and
                ' RenumberMeasures can overwrite them later.
                lastNumber += 1
                NewMeasure.Номер = lastNumber
                NewMeasure.ВидМеры = "Иные меры"
                NewMeasure.ИзДелопроизводства = True

                Dim SendDateStr As String = String.Empty
                If Not Maila.Issend_dateNull Then
                    SendDateStr = String.Format(" от {0}", Maila.send_date.ToShortDateString)
                End If

                ' The date suffix " от …" is added only when a send date exists.
                NewMeasure.ДанныеОбИсходящем = String.Format("Исходящее № {0}{1}", Maila.mail_number, SendDateStr)

                NewMeasure.IDИсходящего = Maila.mail_id

                If Not Maila.IssenderNull Then
                    NewMeasure.НаименованиеПолучателя = Maila.sender
                End If


                ' An undated mail leaves ДатаПринятойМеры empty and uses the trimmed report text
                ' alone. A dated mail prefixes that text with its short send date.
                If Maila.Issend_dateNull Then
                    NewMeasure.ДатаПринятойМеры = Nothing
                    NewMeasure.ПринятаяМера = Maila.report_string.Trim
                Else
                    NewMeasure.ДатаПринятойМеры = Maila.send_date
                    NewMeasure.ПринятаяМера = String.Format("{0} {1}", Maila.send_date.ToShortDateString, Maila.report_string.Trim)
                End If

                'ответы на письма
                Dim mailInsCurrent As List(Of OBVEVO.Data.MailDS.MailInRow) =
                    MailIns.MailIn.Where(Function(itt) itt.Issend_mail_idNull = False AndAlso itt.send_mail_id = Maila.mail_id).ToList


                ' Replies are incoming rows whose send_mail_id equals this mail's mail_id.
                ' Входящие is created only when at least one such reply exists.
                If mailInsCurrent.Count > 0 Then
                    NewMeasure.Входящие = New List(Of OBVEVO.Domain.Procedures.MeasureMailReply)

                    ' Replies use the same ordering rule: dated ones by receipt_date, then undated
                    ' ones.
                    Dim marilsCurrrentSorted As List(Of OBVEVO.Data.MailDS.MailInRow) = (From fa As OBVEVO.Data.MailDS.MailInRow In mailInsCurrent Where fa.Isreceipt_dateNull = False Order By fa.receipt_date Select fa).ToList()
                    marilsCurrrentSorted.AddRange((From fa As OBVEVO.Data.MailDS.MailInRow In mailInsCurrent Where fa.Isreceipt_dateNull Select fa).ToList())

                    For Each Fax As OBVEVO.Data.MailDS.MailInRow In marilsCurrrentSorted
                        ' Before each reply, if Результат already holds text, "; " and a line
                        ' break are appended.
                        If Not String.IsNullOrEmpty(NewMeasure.Результат) Then
                            NewMeasure.Результат &= "; "
                            NewMeasure.Результат &= vbNewLine
                        End If
                        ' Only replies with include_report set add text to Результат or a
                        ' MeasureMailReply.
                        If Fax.include_report Then

                            Dim isp As String
                            ' isp is the responder name in the nominative case. It defaults to the
                            ' reply's sender. Request type 13 uses the debtor: the declined full
                            ' name for a physical person, the declined fullname otherwise. Request
                            ' type 11 uses the debtor name plus the manager's declined name when
                            ' one exists.
                            If Maila.Istype_requestNull Then
                                isp = GARTARO.NameDeclension.Core.DeclensionUtils.GetTextToPadezh(Fax.sender, OBVEVO.Domain.Declension.Padezh.Nominative)
                            ElseIf CInt(Maila.type_request) = 13 Then
                                Dim DebtorRow As OBVEVO.Data.DeptorDS.DeptorRow = OBVEVO.Data.BO.DeptorBO.GetById(ProcedureRow.deptor_id).Deptor(0)
                                If OBVEVO.Data.BO.DeptorBO.IsPhysical(DebtorRow) Then
                                    Dim ПонФИОЗапрос As String = GARTARO.NameDeclension.Core.DeclensionUtils.GetFullName(OBVEVO.Data.BO.DebtorDeclension.GetNameDeclension(DebtorRow), OBVEVO.Domain.Declension.Padezh.Nominative)
                                    isp = ПонФИОЗапрос
                                Else
                                    isp = GARTARO.NameDeclension.Core.DeclensionUtils.GetTextToPadezh(DebtorRow.fullname, OBVEVO.Domain.Declension.Padezh.Nominative)
                                End If
                            ElseIf CInt(Maila.type_request) = 11 Then
                                Dim DebtorRow As OBVEVO.Data.DeptorDS.DeptorRow = OBVEVO.Data.BO.DeptorBO.GetById(ProcedureRow.deptor_id).Deptor(0)
                                Dim ИмяУправляющего As String = OBVEVO.Data.BO.DeptorBO.GetDebtorManagerFullName(DebtorRow)
                                isp = DebtorRow.name

                                If Not ИмяУправляющего.Equals(String.Empty) Then
                                    'склоняем имя управляющего
                                    isp = String.Format("{0}, {1}", isp, GARTARO.NameDeclension.Core.MorpherDeclension.ExclusionWordsName.GetFIOToPadezh(ИмяУправляющего, OBVEVO.Domain.Declension.Padezh.Nominative, CUInt(New Slepov.Russian.Morpher.Склонятель().Проанализировать(ИмяУправляющего).РодЧисло)))
                                End If
                            Else
                                isp = GARTARO.NameDeclension.Core.DeclensionUtils.GetTextToPadezh(Fax.sender, OBVEVO.Domain.Declension.Padezh.Nominative)
                            End If
                            ' An undated reply adds its trimmed report text, or "Получен ответ от"
                            ' followed by isp when it has no report.
                            If Fax.Isreceipt_dateNull Then
                                If Not Fax.Isreport_stringNull Then
                                    NewMeasure.Результат &= String.Format("{0}", Fax.report_string.Trim)
                                Else
                                    NewMeasure.Результат &= String.Format("Получен ответ от {0}", isp)
                                End If
                            Else
                                If Not Fax.Isreport_stringNull Then
                                    Dim МойотчетТекст As String
                                    ' For a report longer than one character, a leading date in
                                    ' dd.dd.dddd digit form is stripped before the receipt date is
                                    ' prefixed.
                                    If Fax.report_string.Length > 1 Then
                                        Dim ШаблонДаты As New System.Text.RegularExpressions.Regex("^\d\d\.\d\d\.\d\d\d\d")
                                        Dim Текст As String = Fax.report_string
                                        Dim Совпадение As System.Text.RegularExpressions.Match = ШаблонДаты.Match(Fax.report_string)
                                        If Совпадение.Success Then
                                            Текст = ШаблонДаты.Replace(Текст, "").Trim
                                        End If
                                        МойотчетТекст = Текст
                                    Else
                                        МойотчетТекст = Fax.report_string
                                    End If
                                    NewMeasure.Результат &= String.Format("{0} {1}", Fax.receipt_date.ToShortDateString, МойотчетТекст.Trim)
                                Else
                                    ' A dated reply without report text gets the receipt date
                                    ' followed by "получен ответ от" and isp.
                                    NewMeasure.Результат &= String.Format("{0} получен ответ от {1}", Fax.receipt_date.ToShortDateString, isp)
                                End If
                            End If

                            Dim FaxRecDateStr As String = String.Empty
                            If Not Fax.Isreceipt_dateNull Then
                                FaxRecDateStr = String.Format(" от {0}", Fax.receipt_date.ToShortDateString)
                            End If

                            ' Each included reply is also recorded as a link with its incoming id,
                            ' and its number plus receipt date when one exists.
                            Dim MeasureMailReply As New OBVEVO.Domain.Procedures.MeasureMailReply

                            MeasureMailReply.IDВходящего = Fax.mail_id
                            MeasureMailReply.ДанныеОВходящем = String.Format("Входящее № {0}{1}", Fax.mail_number, FaxRecDateStr)

                            NewMeasure.Входящие.Add(MeasureMailReply)
                        End If
                    Next
                End If


                ' The measure is added whether or not it has any replies.
                Me._otherMeasures.Add(NewMeasure)
            Next
        End If
    End Sub


#End Region


End Class

End Namespace
