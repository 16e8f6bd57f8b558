' Handles the archive toolbar and the parameter grid for this part of the form. A toolbar click
' passes the button's Tag string to ExecuteCommand. ExecuteCommand checks the command with
' IsCommandEnabled, which reads eArchSelected, the archive-grid selection count that
' UpdateToolBarState refreshes through CountSelectedRows. EditParameterValue picks a dialog by the
' current parameter row's dataname and writes the result back into the grid cell and into shared
' generation state. BuildTransferDescription turns a deal's executions into Russian sentence text,
' and ValidateTransferInput stops a transfer that has no document name.
Imports OBVEVO.Common
Imports System.Text
Imports OBVEVO.UIBase
Imports OBVEVO
Imports OBVEVO.Domain.Deals
Imports OBVEVO.Subsidiary.Data
Imports OBVEVO.Data
Imports Slepov.Russian.Morpher
Imports OBVEVO.Domain.Declension
Imports OBVEVO.Documents
Imports GARTARO.Data.CS.ProcedureContinueReason
Imports GARTARO.Data.CS.ProcedureContinueReason.Interface
Imports GARTARO.NameDeclension.Core
Imports OBVEVO.Reports
Imports OBVEVO.Domain.Debtor
Imports OBVEVO.Data.BO
Imports OBVEVO.RecipientsSerialization
Imports Interop.Datamart

Namespace CreditorClaims
Partial Public Class ActionDocumentForm
    Inherits Form

    ''' <summary>
    ''' Number of selected archive-grid rows as of the last UpdateToolBarState call. Only that
    ''' method writes it, so IsCommandEnabled judges commands by that snapshot, not by the live
    ''' selection.
    ''' </summary>
    Private eArchSelected As Integer

#Region " INIT "

   'Формулировка

#End Region

#Region " HANDLERS "
   ''' <summary>
   ''' The result depends only on documentName: null or empty shows a warning and returns False, and
   ''' any other value returns True.
   ''' </summary>
   Private Function ValidateTransferInput(ownerType As Integer, firstValue As String, secondValue As String, documentName As String, _
                            skipCheck As Boolean) As Boolean
      ' When ownerType is 2 and checks are not skipped, the placeholder "Выбрать…" (matched
      ' case-insensitively) or the underscore line counts as empty. ToLower is called here, so
      ' both values must be non-null on this branch.
      If ownerType = 2 AndAlso Not skipCheck Then
         If firstValue.ToLower = "Выбрать…".ToLower OrElse firstValue = "________________" Then firstValue = String.Empty
         If secondValue.ToLower = "Выбрать…".ToLower Then secondValue = String.Empty
      End If

      If String.IsNullOrEmpty(documentName) Then
         Alert.Warning(Me, "Перенос документов без названия невозможен.")
         Return False
      End If

      Return True
   End Function

   ''' <summary>
   ''' Each item in deal.Исполнение adds one clause, and an empty collection gives an empty string.
   ''' With numbered True, each clause starts a "&lt;br/&gt;n." line. Otherwise clauses are joined
   ''' with ", и". Example, not numbered, with an incoming cash item of 1000 followed by an outgoing
   ''' one: " получил от X денежные средства в размере 1000 рублей., и передал Y денежные средства
   ''' ...".
   ''' </summary>
   Private Function BuildTransferDescription(ByVal deal As Сделки, ByVal numbered As Boolean) As String
      Dim sb As New StringBuilder
      Dim iExec As Integer = 0
      ' The analyzer decides whether the counterparty name is a personal full name. If it returns
      ' Nothing, FIO stays False and the name is used unchanged. FIOGender is True when РодЧисло
      ' is non-zero.
      Dim wc As IСклоняемое = (New Склонятель).Проанализировать(deal.Контрагент.Наименование)
      Dim FIO As Boolean = False
      Dim FIOGender As Boolean = False
      If wc IsNot Nothing Then
         FIO = wc.ЯвляетсяФИО
         FIOGender = wc.РодЧисло <> 0
      End If
      ' The dative form goes after "передал" and the nominative form after "получил от". IIf
      ' evaluates both arguments, so GetFIOToPadezh runs even when FIO is False, and its result is
      ' then discarded.
      Dim contragentTo_ As String = CStr(IIf(FIO, MorpherDeclension.ExclusionWordsName.GetFIOToPadezh(deal.Контрагент.Наименование, Padezh.Dative, FIOGender), deal.Контрагент.Наименование))
      Dim contragentOt_ As String = CStr(IIf(FIO, MorpherDeclension.ExclusionWordsName.GetFIOToPadezh(deal.Контрагент.Наименование, Padezh.Nominative, FIOGender), deal.Контрагент.Наименование))

      For Each d As Исполнение In deal.Исполнение
         iExec += 1
         ' The separator goes in only once the builder holds text. Every branch below appends at
         ' least one clause, so the separator comes before every item except the first.
         If Not String.IsNullOrEmpty(sb.ToString()) AndAlso Not numbered Then sb.Append(", и")
         If numbered Then sb.Append("<br/>" & iExec.ToString() & ".")
         ' Cash items take their amount from the execution's own Сумма. Property items further
         ' down quote the contract's Сумма instead.
         If d.Тип = "Денежные средства" Then
            If d.Приходящие Then
               sb.Append(" получил от " & contragentOt_)
            Else
               sb.Append(" передал " & contragentTo_)
            End If
            sb.Append(" денежные средства в размере " & d.Сумма & " рублей.")
         Else
            If d.Приходящие Then
               ' Real estate, vehicles and securities get the "в собственность" wording. Every
               ' other non-cash type gets the plain verb.
               If d.Тип = "Недвижимое имущество" Or d.Тип = "Транспортные средства" Or d.Тип = "Ценные бумаги" Then
                  sb.Append(" получил в собственность от " & contragentOt_)
               Else
                  sb.Append(" получил от " & contragentOt_)
               End If
            Else
               If d.Тип = "Недвижимое имущество" Or d.Тип = "Транспортные средства" Or d.Тип = "Ценные бумаги" Then
                  sb.Append(" передал в собственность " & contragentTo_)
               Else
                  sb.Append(" передал " & contragentTo_)
               End If
            End If
            ' Detail fields are added only when non-empty. Only the first field has no leading
            ' comma, so if Вид_имущества is empty the list after the colon begins with ", ".
            If d.Тип = "Недвижимое имущество" Then
               sb.Append(" следующее недвижимое имущество: ")
               If Not String.IsNullOrEmpty(d.Дополнительные_поля.Вид_имущества) Then
                  sb.Append(d.Дополнительные_поля.Вид_имущества)
               End If
               If Not String.IsNullOrEmpty(d.Дополнительные_поля.Наименование) Then
                  sb.Append(", " & d.Дополнительные_поля.Наименование)
               End If
               If Not String.IsNullOrEmpty(d.Дополнительные_поля.Площадь) Then
                  sb.Append(", площадью " & d.Дополнительные_поля.Площадь & " кв.м")
               End If
               If Not String.IsNullOrEmpty(d.Дополнительные_поля.Адрес) Then
                  sb.Append(", расположенное по адресу: " & d.Дополнительные_поля.Адрес)
               End If
               If Not String.IsNullOrEmpty(d.Дополнительные_поля.Кадастровый_номер) Then
                  sb.Append(", кадастровый номер: " & d.Дополнительные_поля.Кадастровый_номер)
               End If
               ' The price is deal.Договор.Сумма, so each property item of the same deal shows the
               ' same contract total.
               sb.Append(", по цене " & deal.Договор.Сумма & " рублей")
            ElseIf d.Тип = "Транспортные средства" Then
               sb.Append(" следующее транспортное средство: ")
               If Not String.IsNullOrEmpty(d.Дополнительные_поля.Вид_имущества) Then
                  sb.Append(d.Дополнительные_поля.Вид_имущества)
               End If
               If Not String.IsNullOrEmpty(d.Дополнительные_поля.Наименование) Then
                  sb.Append(", " & d.Дополнительные_поля.Наименование)
               End If
               If Not String.IsNullOrEmpty(d.Дополнительные_поля.Год_выпуска) Then
                  sb.Append(", " & d.Дополнительные_поля.Год_выпуска & " г. в.")
               End If
               If Not String.IsNullOrEmpty(d.Дополнительные_поля.VIN) Then
                  sb.Append(", VIN " & d.Дополнительные_поля.VIN)
               End If
               sb.Append(", по цене " & deal.Договор.Сумма & " рублей")
            ElseIf d.Тип = "Ценные бумаги" Then
               sb.Append(" следующие ценные бумаги: ")
               If Not String.IsNullOrEmpty(d.Дополнительные_поля.Вид_имущества) Then
                  sb.Append(d.Дополнительные_поля.Вид_имущества)
               End If
               If Not String.IsNullOrEmpty(d.Дополнительные_поля.Эмитент) Then
                  sb.Append(" " & d.Дополнительные_поля.Эмитент)
               End If
               If Not String.IsNullOrEmpty(d.Дополнительные_поля.Количество) Then
                  sb.Append(", в количестве " & d.Дополнительные_поля.Количество)
               End If
               sb.Append(", по цене " & deal.Договор.Сумма & " рублей")
            Else
               If Not String.IsNullOrEmpty(d.Дополнительные_поля.Краткое_наименование) Then
                  sb.Append(" " & d.Дополнительные_поля.Краткое_наименование)
               End If
            End If
         End If
      Next
      Return sb.ToString()
   End Function

   ''' <summary>
   ''' Each button's Tag must be a command name string, matching the cases in IsCommandEnabled and
   ''' ExecuteCommand.
   ''' </summary>
   Private Sub OnToolBarButtonClick(sender As Object, e As System.Windows.Forms.ToolBarButtonClickEventArgs) Handles ctlToolBar.ButtonClick
      ExecuteCommand(CStr(e.Button.Tag))
   End Sub

#End Region

#Region " PARAM GRID "

   ''' <summary>
   ''' OpenDocument and RenameDocument need exactly one selected row. DeleteDocument, CreateMailOut
   ''' and CopyDocument need at least one. Every other command, including unknown ones, is enabled.
   ''' </summary>
   Private Function IsCommandEnabled(ByVal command As String) As Boolean
      Dim anySelected As Boolean = eArchSelected > 0
      Dim oneSelected As Boolean = eArchSelected = 1
      Dim enabled As Boolean = True
      Select Case command
         Case "OpenDocument" : enabled = oneSelected
         Case "DeleteDocument" : enabled = anySelected
         Case "RenameDocument" : enabled = oneSelected
         Case "CreateMailOut" : enabled = anySelected
         Case "CopyDocument" : enabled = anySelected
      End Select
      Return enabled
   End Function

   ''' <summary>
   ''' Recounts the selection first, so each button's enabled state reflects the new count.
   ''' </summary>
   Private Sub UpdateToolBarState()
      eArchSelected = CountSelectedRows(ctlArchiveGrid)

      For Each TButton As ToolBarButton In ctlToolBar.Buttons
         TButton.Enabled = IsCommandEnabled(CStr(TButton.Tag))
      Next

   End Sub

#End Region

#Region " GRID "


   ''' <summary>
   ''' Counts rows through the form's BindingContext for the grid's data source, and returns 0 when
   ''' there is no source. An IsSelected call that throws counts that row as unselected. If nothing
   ''' is highlighted but a current row exists, the result is 1. Example: no highlighted rows,
   ''' cursor on row 3 gives 1, which enables OpenDocument.
   ''' </summary>
   Private Function CountSelectedRows(ByVal MyGrid As DataGrid) As Integer
      If MyGrid.DataSource Is Nothing Then Return 0

      Dim rowCount As Integer = Me.BindingContext(MyGrid.DataSource).Count
      Dim iSel As Integer = 0
      For i As Integer = 0 To rowCount - 1
         Try
            If MyGrid.IsSelected(i) Then
               iSel += 1
            End If
         Catch
         End Try
      Next
      If iSel = 0 AndAlso MyGrid.CurrentRowIndex >= 0 Then iSel = 1
      Return iSel
   End Function

#End Region

#Region " COMMANDS "

   ''' <summary>
   ''' Commands pass the same gate as the buttons. An unknown name passes the gate, because
   ''' IsCommandEnabled returns True for it, and then reaches the Case Else throw. Sort orders the
   ''' archive table by last_updated descending.
   ''' </summary>
   Private Sub ExecuteCommand(ByVal command As String)
      If Not IsCommandEnabled(command) Then Exit Sub
      Select Case command
         Case "ChangeParam" : EditParameterValue()
         Case "OpenDocument" : OpenArchiveDocument()
         Case "DeleteDocument" : DeleteSelectedArchives()
         Case "RenameDocument" : RenameArchiveDocument()
         Case "CreateMailOut" : MoveArchivesToRegistry()
         Case "CopyDocument" : CopyArchiveDocument()
         Case "Sort" : Global.ManagerProcedureForms.ActionEditForm.SortTable(ArchiveData.DocumentArchive, "[last_updated] DESC", False)
         Case "Refresh" : LoadArchive()
         Case Else : Throw New NotSupportedException("Unknown command")
      End Select
   End Sub


   ''' <summary>
   ''' Acts on the grid's current row, and does nothing when there is none. The row's Index is
   ''' reused to fetch the matching DataRows entry. Its dataname selects which dialog runs.
   ''' </summary>
   Private Sub EditParameterValue()
      Dim i As Integer = 0
      Dim v As Xceed.Grid.CellRow
      If ctlParamGrid.Grid.CurrentRow Is Nothing Then
         Exit Sub
      End If

      i = CType(ctlParamGrid.Grid.CurrentRow, Xceed.Grid.DataRow).Index
      v = CType(ctlParamGrid.Grid.DataRows(i), Xceed.Grid.CellRow)
      Dim sdataname As String = v.Cells("dataname").Value.ToString()

      ' Recipients are edited only when the current item's document is found. A document whose
      ' custom flag is set and non-null also sends a statistic event. The dialog gets the shared
      ' mailOutList, and only an OK result stores the dialog's list and refreshes the summary
      ' cell. The dialog is disposed either way.
      If sdataname = "report_recipient" Then
         Dim ds As OBVEVO.Data.DocumentDS = DocumentBO.GetById(_state.StateT.CurrentItemT.Id)
         Dim docrow As OBVEVO.Data.DocumentDS.DocumentRow
         If ds.Document.Count > 0 Then
            docrow = ds.Document(0)
            Dim extend = docrow.extend
            If Not docrow.IscustomNull() AndAlso docrow.custom Then
               DirectCast(AMABaseController.Instance, MainController).DoSendStatisticToDatamart(DMStatisticSections.OpenDocTreeNode, Nothing)
            End If

            Dim RecipientForm As New RecipientsForm(_managerProcedureId)
            RecipientForm._recipients = CType(_generationContext.mailOutList, RecipientsModel())
            If RecipientForm.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
               _generationContext.mailOutList = RecipientForm._recipients
               v.Cells("value").Value = RecipientsBuilder.GetRecipientsSummary(CType(_generationContext.mailOutList, IEnumerable(Of RecipientsModel)))
            End If
            RecipientForm.Dispose()
         Else
            Alert.Warning(Me, "Документ не найден")
         End If
      ElseIf sdataname = "procedure_continue_reason" Then
         ' The procedure type and the current reason and text seed the dialog. On OK, both state
         ' fields are replaced. The cell shows the placeholder "Выбрать…" when the reason is 0 or
         ' the formulation is empty. Otherwise it shows the selected count with a noun form chosen
         ' by GetNumEnding from three forms.
         Dim ocontinueReason As IContinueReasonFormInfo = ProcedureContinueReasonHelper.ShowProcedureContinueForm(DBCommon.GetProcedureType(_procedureId, Nothing), _continueReason, _continueReasonText, Me)
         If ocontinueReason.DialogResult = Windows.Forms.DialogResult.OK Then
            _continueReasonText = ocontinueReason.CustomText
            _continueReason = ocontinueReason.ContinueReason
            If CInt(ocontinueReason.ContinueReason) = 0 OrElse String.IsNullOrEmpty(ocontinueReason.FormulationText) Then
               ContinueReasonNote = "Выбрать…"
            Else
               ContinueReasonNote = String.Format("Выбрано: {0} {1}", ocontinueReason.SelectedReasonCount, StringUtils.GetNumEnding(ocontinueReason.SelectedReasonCount, New String() {"причина", "причины", "причин"}))
            End If
            v.Cells("value").Value = ContinueReasonNote
            DirectCast(AMABaseController.Instance, MainController).DoSendStatisticToDatamart(DMStatisticSections.SelectReasonToProcedureContinue, Nothing)
         End If
      ElseIf sdataname = "spouse.info" Then
         ' The cache is filled only when the dialog returns OK and a spouse was chosen. The dialog
         ' is disposed in both cases.
         Dim SpService As New SpouseSelectForm(_managerProcedureId)
         If SpService.ShowDialog(Me) = Windows.Forms.DialogResult.OK AndAlso SpService.SelectedSpouse IsNot Nothing Then
            Dim Sp As Spouse = SpService.SelectedSpouse
            ' Scans every cached property row and compares column 2 with each spouse key. A match
            ' gets its formatted value in column 5, and rows with other keys are left as they are.
            For Each prow As InternalDS.PropsRow In _generationContext.paramCache.Props.Rows
               If CStr(prow(2)) = "spouse.fullname" Then
                  prow(5) = SpouseFormatter.FormatFullName(Sp)
               End If
               If CStr(prow(2)) = "spouse.firstname_lastname" Then
                  prow(5) = SpouseFormatter.FormatFirstAndMiddleName(Sp)
               End If
               If CStr(prow(2)) = "spouse.fullname.rodpadezh" Then
                  prow(5) = SpouseFormatter.FormatFullNameGenitive(Sp)
               End If
               If CStr(prow(2)) = "spouse.fullname.tvorpadezh" Then
                  prow(5) = SpouseFormatter.FormatFullNameDative(Sp)
               End If
               If CStr(prow(2)) = "spouse.fullname.datpadezh" Then
                  prow(5) = SpouseFormatter.FormatFullNameAccusative(Sp)
               End If
               If CStr(prow(2)) = "spouse.lastname.shortname" Then
                  prow(5) = SpouseFormatter.FormatShortName(Sp)
               End If
               If CStr(prow(2)) = "spouse.lastname.shortname.datpadezh" Then
                  prow(5) = SpouseFormatter.FormatLastNameWithInitials(Sp)
               End If
               If CStr(prow(2)) = "spouse.inn" Then
                  prow(5) = SpouseFormatter.Inn(Sp)
               End If
               If CStr(prow(2)) = "spouse.address_reg" Then
                  prow(5) = SpouseFormatter.AddressText(Sp)
               End If
               If CStr(prow(2)) = "spouse.passport.series" Then
                  prow(5) = SpouseFormatter.PassportSeries(Sp)
               End If
               If CStr(prow(2)) = "spouse.passport.number" Then
                  prow(5) = SpouseFormatter.PassportNumber(Sp)
               End If
               If CStr(prow(2)) = "spouse.passport.given" Then
                  prow(5) = SpouseFormatter.PassportIssuer(Sp)
               End If
               If CStr(prow(2)) = "spouse.passport.given_code" Then
                  prow(5) = SpouseFormatter.PassportDepartmentCode(Sp)
               End If
               If CStr(prow(2)) = "spouse.passport.birthplace" Then
                  prow(5) = SpouseFormatter.BirthPlace(Sp)
               End If
               If CStr(prow(2)) = "spouse.passport.birthdate" Then
                  prow(5) = SpouseFormatter.BirthDate(Sp)
               End If
               If CStr(prow(2)) = "spouse.passport.full" Then
                  prow(5) = SpouseFormatter.PassportDescription(Sp)
               End If
               If CStr(prow(2)) = "spouse.marriage.date" Then
                  prow(5) = SpouseFormatter.MarriageDate(Sp)
               End If
               If CStr(prow(2)) = "spouse.marriage.series" Then
                  prow(5) = SpouseFormatter.MarriageCertificateSerial(Sp)
               End If
               If CStr(prow(2)) = "spouse.marriage.number" Then
                  prow(5) = SpouseFormatter.MarriageCertificateNumber(Sp)
               End If
               If CStr(prow(2)) = "spouse.marriage.given" Then
                  prow(5) = SpouseFormatter.MarriageCertificateIssuer(Sp)
               End If
               If CStr(prow(2)) = "spouse.marriage.full" Then
                  prow(5) = SpouseFormatter.MarriageCertificateDescription(Sp)
               End If
               If CStr(prow(2)) = "spouse.divorce.date" Then
                  prow(5) = SpouseFormatter.DivorceDate(Sp)
               End If
               If CStr(prow(2)) = "spouse.divorce.series" Then
                  prow(5) = SpouseFormatter.DivorceCertificateSerial(Sp)
               End If
               If CStr(prow(2)) = "spouse.divorce.number" Then
                  prow(5) = SpouseFormatter.DivorceCertificateNumber(Sp)
               End If
               If CStr(prow(2)) = "spouse.divorce.given" Then
                  prow(5) = SpouseFormatter.DivorceCertificateIssuer(Sp)
               End If
               If CStr(prow(2)) = "spouse.divorce.full" Then
                  prow(5) = SpouseFormatter.DivorceCertificateDescription(Sp)
               End If
               If prow.dataname = "spouse.marriage.contract" Then
                  prow.value = SpouseFormatter.ContractDescription(Sp)
               End If
               If CStr(prow(2)) = "spouse.snils" Then
                  prow(5) = SpouseFormatter.Snils(Sp)
               End If
            Next
            ' The grid cell itself shows only the full name. The other spouse fields exist only in
            ' the parameter cache.
            v.Cells("value").Value = SpouseFormatter.FormatFullName(Sp)
         End If
         SpService.Dispose()
      ElseIf sdataname = "data_from_request" Then
         ' Passes the row index so the mail parameters are refreshed for this row.
         RefreshMailParameters(i)
      Else
         ' Every other parameter goes through the generic dialog, seeded with the row index, the
         ' cell's current value and the grid.
         Dim Dialogs As New MasterDialogs(_generationContext, _generator, _managerProcedureId, _managerId, _procedureId, ObjectId, i, CStr(CType(ctlParamGrid.Grid.DataRows(i), Xceed.Grid.CellRow).Cells("value").Value), ctlParamGrid.Grid, False)
         If Dialogs.Dialog.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
            ' After an OK, the cells are validated before row i is read again. The bound check
            ' keeps that read from failing when the grid then has i or fewer rows.
            ValidateParamCells()
            If ctlParamGrid.Grid.DataRows.Count > i Then
               Dim d As Object = DirectCast(ctlParamGrid.Grid.DataRows(i), Xceed.Grid.CellRow).Cells("dataname").Value
               If d IsNot Nothing Then
                  Select Case d.ToString
                     ' An email edit sets _emailChanged. Either bank postal-address key sets
                     ' _isReportReady. Other keys change no flag.
                     Case "contact.email"
                        _emailChanged = True
                     Case "contact.bank.postal_address", "contact.bank.postal_address.4"
                        _isReportReady = True
                  End Select
               End If
            End If
         End If
      End If
   End Sub


#End Region

End Class
End Namespace
