' Builds the text and HTML fragments that report templates insert about creditors, their claims,
' the debtor's written-off property and receivables, and procedure dates. Most methods read the
' current procedure, item-list and debtor-debt data held by the generator (ManagerProcedureCache,
' ItemListCache, DeptorsDebtCache), or load rows through business-object calls, and return a
' string. Row 0 of the procedure data is treated as the current procedure throughout.
' GetInfoForDebtorDebt passes each JSON column of a debtor-debt row to its own parser (claim
' letter, lawsuit, enforcement, bankruptcy, assignment) and joins the non-empty results with line
' breaks. GetCreditorClaims combines the manager's contact, the creditor's contact and the
' creditor's claim rows into one paragraph per claim, with wording chosen by queue and by
' DocumentID.
Option Strict On

Imports System.Data.SqlClient
Imports System.Text
Imports OBVEVO.Common
Imports OBVEVO.Domain
Imports OBVEVO.Data
Imports System.Text.RegularExpressions
Imports System.Web.Script.Serialization
Imports Newtonsoft.Json
Imports Newtonsoft


Partial Public MustInherit Class BaseGenerator


#Region "Const values"

    ''' <summary>
    ''' Read-only, so it can only be assigned in an initializer or constructor; GetCreditorClaims
    ''' converts it to a long to choose how each claim paragraph ends.
    ''' </summary>
    Public ReadOnly DocumentID As Guid
    ''' <summary>
    ''' Debtor whose builder status GetCreditorClaims checks when wording queue 3 claims.
    ''' </summary>
    Public DeptorID As Guid

#End Region

#Region "Private methods"
    ''' <summary>
    ''' Resolves the FULLADDRESS parameter of the contact on procedure row 0. The flag passed to
    ''' GetContactParam is True only when documentId equals the GUID that Util.ConvertLongToGuid
    ''' builds from 10005, so that one document gets the other variant. Returns an empty string when
    ''' there is no procedure row or its contact_id is null.
    ''' </summary>
    Protected Function GetJudgeAddress(ByVal documentId As Guid) As String
        If ManagerProcedureCache.ManagerProcedure.Count > 0 Then
            With ManagerProcedureCache.ManagerProcedure(0)
                If Not .Iscontact_idNull Then
                    Return GetContactParam(.contact_id, "FULLADDRESS", documentId = (Util.ConvertLongToGuid(10005)))
                End If
            End With
        End If
        Return String.Empty
    End Function

    ''' <summary>
    ''' Same lookup as GetJudgeAddress, but for the REGIONJUDGES parameter and with the flag always
    ''' False.
    ''' </summary>
    Protected Function GetJudgeRegion() As String
        If ManagerProcedureCache.ManagerProcedure.Count > 0 Then
            With ManagerProcedureCache.ManagerProcedure(0)
                If Not .Iscontact_idNull Then
                    Return GetContactParam(.contact_id, "REGIONJUDGES", False)
                End If
            End With
        End If
        Return String.Empty
    End Function

    ''' <summary>
    ''' Loads the contact and returns an empty string if no row is found. The name is lastname, then
    ''' firstname, then middlename, with empty parts skipped: lastname L, firstname F and an empty
    ''' middlename give "L F". With name_only the plain name is returned and with_addr_lbl is
    ''' ignored.
    ''' </summary>
    Public Shared Function GetCreditorName(ByVal contact_id As Guid, Optional with_addr_lbl As Boolean = True, Optional name_only As Boolean = False) As String
        Dim result As New StringBuilder
        Dim ds As ContactDS = Data.BO.ContactBO.GetById(contact_id, Nothing, Nothing)
        If ds.Contact.Count = 0 Then Return String.Empty
        With ds.Contact(0)
            Dim name1 As String = DBCommon.StringDBValue(ds.Contact(0), "lastname", DBCommon.DBTypeEnum.String)
            Dim name2 As String = DBCommon.StringDBValue(ds.Contact(0), "firstname", DBCommon.DBTypeEnum.String)
            Dim name3 As String = DBCommon.StringDBValue(ds.Contact(0), "middlename", DBCommon.DBTypeEnum.String)
            Dim name As String = name1
            If Not String.IsNullOrEmpty(name2) Then
                name = String.Format("{0} {1}", name, name2)
            End If
            If Not String.IsNullOrEmpty(name3) Then
                name = String.Format("{0} {1}", name, name3)
            End If
            If name_only Then Return name

            ' With with_addr_lbl the result is "<b>name</b><br/>(адрес: address)"; without it, it
            ' is "<b>name</b>,<br/>address" with no brackets.
            result.Append("<b>").Append(name).Append("</b>")
            If with_addr_lbl Then
                result.Append("<br/>(адрес: ")
            Else
                result.Append(",<br/>")
            End If
            ' The address is composed in short form from the contact's postcode, region, city and
            ' address fields.
            result.Append(StringUtils.Address(.post_index, .region1, .city, .a_address, StringUtils.AddressForm.Short))
            If with_addr_lbl Then result.Append(")")

            Return result.ToString
        End With
    End Function

    ''' <summary>
    ''' Builds the HTML body rows of a write-off table: first matching item-list rows, then matching
    ''' debtor-debt rows, then a total row. With indexes procedure row 0 directly, so at least one
    ''' procedure row must be cached.
    ''' </summary>
    Protected Friend Function GetItemListWriteOff(bydate As Date) As String
        Dim result As New StringBuilder
        Dim Itog As Double = 0
        With ManagerProcedureCache.ManagerProcedure(0)
            Dim number As Integer = 1
            'Списание объявленное за сегодня
            Dim price_balance As Double
            'Ограничиваем списание объявленное за сегодня началом процедуры
            Dim minDate As Date
            'Unit of currency
            Dim UOC As Integer = 1000
            ' Amounts are shown in thousands with three decimals when the thousands setting is on,
            ' otherwise in units with two decimals; for example, 12345 becomes 12.345 in the first
            ' case and 12345.00 in the second.
            Dim TextFormat As String = "{0:0.000}"
            If Not Settings.Instance.AIsUnitThousand Then
                UOC = 1
                TextFormat = "{0:0.00}"
            End If
            ' The lower bound is the proc_start_resolute date when it is set, otherwise
            ' procedure_start; write-offs dated earlier are left out.
            If .Isproc_start_resoluteNull Then
                minDate = .procedure_start
            Else
                minDate = .proc_start_resolute
            End If
            'для объявленных по опеленной даты
            For Each item As ItemListDS.ItemListRow In ItemListCache.ItemList
                ' A row is listed only if it has a write-off date, that date's day is not after
                ' bydate and not before minDate, and it is flagged as written off.
                If item.Iswrite_off_dateNull Then Continue For
                If item.write_off_date.Date > bydate.Date Then Continue For
                If item.write_off_date.Date < minDate Then Continue For
                If Not item.is_write_off Then Continue For
                ' The row number is shared by both loops, so with two items the first debtor-debt
                ' row is numbered 3.
                result.Append("<tr align=""center""><td>" & number & "</td>")
                result.Append("<td align=""left"">" & item.name & "</td>")
                price_balance = item.price_permanent / UOC
                result.Append("<td align=""right"">" & String.Format(TextFormat, price_balance) & "</td></tr>")
                Itog += price_balance
                number += 1
            Next

            'для не объявленных по опеленной даты
            For Each item As DeptorsDebtDS.DeptorsDebtRow In DeptorsDebtCache.DeptorsDebt
                If item.IsWriteDateNull Then Continue For
                If item.WriteDate.Date > bydate.Date Then Continue For
                If item.WriteDate.Date < minDate Then Continue For
                If Not item.IsWriteOff Then Continue For
                result.Append("<tr align=""center""><td>" & number & "</td>")
                result.Append("<td align=""left"">" & item.DebitorName & "</td>")
                price_balance = item.Summ / UOC
                result.Append("<td align=""right"">" & String.Format(TextFormat, price_balance) & "</td></tr>")
                Itog += price_balance
                number += 1
            Next

            'ITOGO
            result.Append("<tr align=""center""><td align=""left"" colspan=""2""><b>Итого:</b></td>")
            result.Append("<td align=""right""><b>" + String.Format(TextFormat, CDbl(Itog)) + "</b></td></tr>")
        End With
        Return result.ToString
    End Function


    ''' <summary>
    ''' Получение претензий кредитора
    ''' </summary>
    ''' <param name="contactId"></param>
    ''' <returns></returns>
    Public Function GetCreditorClaims(ByVal contactId As Guid) As String
        Dim result As New StringBuilder
        Dim dsManagerProcedure = Data.BO.ManagerProcedureBO.GetByManProcId(ManProcID)
        ' The manager title is lowercased because it is inserted in the middle of a sentence.
        Dim procedure_template As String = ProcedureManagerTitle.ToLower

        Dim dsContactManager As ContactDS = Data.BO.ContactBO.GetById(dsManagerProcedure.ManagerProcedure(0).contact_id, Nothing, Nothing)
        ' The manager's lastname fills the addressee slot of each sentence; it stays empty if the
        ' manager contact is not found.
        Dim lastname_in As String = String.Empty
        If dsContactManager.Contact.Count > 0 Then
            lastname_in = dsContactManager.Contact(0).lastname
        End If

        Dim ds As ContactDS = Data.BO.ContactBO.GetById(contactId, Nothing, Nothing)

        ' Sentence ending for the "received the claim" line: a plain period by default, or a
        ' phrase about supporting documents for the listed document ids.
        Dim claim_5 As String = "."
        Select Case Util.ConvertGuidToLong(DocumentID)
            Case 10550, 10551, 10597, 10598, 10599, 10600
                claim_5 = " с документами, подтверждающими обоснованность этих требований."
        End Select

        If ds.Contact.Count > 0 Then
            Dim contact As ContactDS.ContactRow = ds.Contact(0)

            Dim cred_template As String = String.Empty 'вначале шаблона
            Dim cred_template2 As String = String.Empty 'для 2го пункта
            ' A person is named by full name, with the verb ending chosen by sex (True gives the
            ' masculine form with no suffix), and a genitive form is used for the second line. An
            ' organisation's name is read from lastname and takes the neuter verb with no
            ' declension.
            If contact.type_id = DBCommon.GetGuid(DBCommon.ContactType.Person) Then
                cred_template = String.Format("{0} направил{1}", StringUtils.FullName(contact.firstname, contact.middlename, contact.lastname), IIf(contact.sex, "", "а"))
                cred_template2 = Global.GARTARO.NameDeclension.Core.MorpherDeclension.ExclusionWordsName.GetFIOToPadezh(StringUtils.FullName(contact.firstname, contact.middlename, contact.lastname), Domain.Declension.Padezh.Genitive, Not contact.sex)
            Else
                cred_template = String.Format("{0} направило", contact.lastname)
                cred_template2 = contact.lastname
            End If
            ' Nothing is appended when the procedure has no rows, so the result is then empty.
            If dsManagerProcedure.ManagerProcedure.Count > 0 Then
                Dim claims As New CreditorRegistryDS
                Data.BO.CreditorClaimBO.GetAllClaimsByCreditorID(ManProcID, contactId, claims)
                ' Each claim that is not skipped becomes one paragraph. When the creditor has no
                ' claims at all, a single template paragraph with blanks is written instead.
                If claims.CreditorClaim.Count > 0 Then
                    For Each claim In claims.CreditorClaim
                        ' Skipped queues: 50 always; 3, 10, 43 and 44 when the part is 3; and 11
                        ' to 15, which are printed elsewhere.
                        If claim._queue = 50 Then Continue For 'не выводим требования текстом
                        If (claim._queue = 3 OrElse claim._queue = 10 OrElse claim._queue = 43 OrElse claim._queue = 44) AndAlso claim._part = 3 Then Continue For 'не выводим, если текстом уже выведены по 3-й части за 3-ю, 10-ю, 43-ю, 44-ю
                        If claim._queue = 11 Then Continue For '11-ю очередь выводим ниже текстом строк, не входящих в реестр
                        If claim._queue = 12 Then Continue For '12-ю очередь выводим ниже текстом строк, не входящих в реестр
                        If claim._queue = 13 Then Continue For '13-ю очередь выводим ниже текстом строк, не входящих в реестр
                        If claim._queue = 14 Then Continue For '14-ю очередь выводим ниже текстом строк, не входящих в реестр
                        If claim._queue = 15 Then Continue For '15-ю очередь выводим ниже текстом строк, не входящих в реестр

                        Dim queue_as_text As String = String.Empty
                        'формат вывода для отдельных очередей 41-44, если включены в реестр требований
                        Dim is_resolute = Not claim.Is_queueNull AndAlso (claim._queue = 41 OrElse claim._queue = 42 OrElse claim._queue = 43 OrElse claim._queue = 44)
                        ' Ordinal text is set only for queues 1, 2, 3 and 10; any other queue
                        ' leaves it empty.
                        Select Case claim._queue
                            Case 1
                                queue_as_text = "в первую"
                            Case 2
                                queue_as_text = "во вторую"
                            Case 3
                                'признак строителя требований ДДУ
                                If Data.BO.DeptorBO.IsBuilder(Me.DeptorID, Nothing) Then
                                    queue_as_text = "в четвёртую"
                                Else
                                    queue_as_text = "в третью"
                                End If
                            Case 10
                                queue_as_text = "в третью"
                        End Select

                        ' Paragraphs are separated by CrLf, and none is placed before the first
                        ' one.
                        If result.Length > 0 Then
                            result.Append(ControlChars.CrLf)
                        End If

                        ' An underscore date template is printed when the receipt date is null.
                        Dim receipt_date As String = "__.__.____"
                        If Not claim.Isreceipt_dateNull Then
                            receipt_date = claim.receipt_date.ToShortDateString()
                        End If

                        Dim claim_name As String
                        claim_name = claim.claim
                        ' If the claim text contains a dd.mm.yyyy-shaped date, the year
                        ' abbreviation " г." is appended, so a basis ending with a date reads
                        ' naturally.
                        If Regex.IsMatch(claim_name, "[0-3][0-9].[0-1][0-9].\d{4}") Then
                            claim_name = claim_name + " г."
                        End If

                        ' Chooses one of the three Russian forms of "rouble" to agree with the
                        ' claim sum.
                        Dim claim_sum As String = StringUtils.GetNumEnding(claim.claim_sum, "рубль", "рубля", "рублей")

                        ' A blank basis is replaced by an underscore line so the sentence stays
                        ' complete.
                        If String.IsNullOrWhiteSpace(claim_name) Then claim_name = "_______________________"
                        If Not is_resolute Then     'не резолютивная часть
                            'вывод обычной очереди
                            result.AppendFormat("{0} в {1} требование о включении {2} очередь", cred_template, lastname_in, queue_as_text)
                            result.AppendFormat(" реестра требований кредиторов должника задолженности в размере {0} {1}.", Util.FormatCurrency(claim.claim_sum), claim_sum)
                        Else        'резолютивная часть
                            result.AppendFormat("{0} в {1} заявление об удовлетворении требования в размере {2} {3} за счет имущества должника, оставшегося после удовлетворения требований кредиторов, включенных в реестр.", cred_template, lastname_in, Util.FormatCurrency(claim.claim_sum), claim_sum)
                        End If
                        ' Both sentence forms go on to give the basis and commitment type, then a
                        ' second line stating when the manager received the claim, with the
                        ' creditor name in the genitive.
                        result.AppendFormat(" Основанием возникновения задолженности является {0}, вид обязательства: {1}.", claim_name, claim.commitment)
                        result.Append(ControlChars.CrLf)
                        result.AppendFormat("{0} г. {1} получил вышеуказанное требование кредитора {2}{3}", receipt_date, procedure_template, cred_template2, claim_5)
                    Next
                Else
                    ' Template paragraph used when the creditor has no claim rows; it has the same
                    ' shape as a real claim, with blanks for the queue, sum, basis and date.
                    result.AppendFormat("{0} в {1} требование о включении в ____________ очередь", cred_template, lastname_in)
                    result.Append(" реестра требований кредиторов должника задолженности в размере ____________ рублей.")
                    result.Append(" Основанием возникновения задолженности является ___________________, вид обязательства: ________________.")
                    result.Append(ControlChars.CrLf)

                    result.AppendFormat("__.__.____ г. {0} получил вышеуказанное требование кредитора {1}{2}", procedure_template, cred_template2, claim_5)

                End If
            End If

        End If

        Return result.ToString

    End Function


    ''' <summary>
    ''' получить сумму требования кредитора
    ''' требование 3й очереди на дату проведения собрания
    ''' </summary>
    ''' <param name="contact_id"></param>
    ''' <returns></returns>
    Public Function GetCreditorDemand(ByVal contact_id As Guid) As Double
        ' Uses the cached procedure's assembly_date as the cutoff when it is set, otherwise
        ' Util.MinDate. The result is the creditor's total queue 3 claim sum up to that date minus
        ' the total paid, with both calls given the same extra arguments 4 and 0, so it can be
        ' negative if payments exceed claims.
        Dim ds As ManagerProcedureDS = ManagerProcedureCache
        Dim bydate As Date = TimeProvider.Now
        If ds.ManagerProcedure.Count > 0 AndAlso Not ds.ManagerProcedure(0).Isassembly_dateNull Then
            bydate = ds.ManagerProcedure(0).assembly_date
        Else
            bydate = Util.MinDate
        End If
        Return Data.BO.CreditorClaimBO.GetTotalClaimSumByCreditor(ManProcID, contact_id, 3, bydate, 4, 0) _
               - Data.BO.CreditorClaimHistoryBO.GetTotalPaidSumByCreditorID(ManProcID, contact_id, 3, bydate, 4, 0)
    End Function

    ''' <summary>
    ''' Counts item-list rows that are on the balance but not available, and returns the count as
    ''' text.
    ''' </summary>
    Protected Function GetRemainsListCount() As String
        Dim count As Integer = 0
        For Each oRow As ItemListDS.ItemListRow In ItemListCache.ItemList
            If oRow.at_balance And Not oRow.is_available Then
                count = count + 1
            End If
        Next
        Return CStr(count)
    End Function

    ''' <summary>
    ''' Adds up price_balance over the same rows as GetRemainsListCount. CStr uses the current
    ''' culture's number format, with no rounding or unit scaling.
    ''' </summary>
    Protected Function GetRemainsListSum() As String
        Dim sum As Double = 0
        For Each oRow As ItemListDS.ItemListRow In ItemListCache.ItemList
            If oRow.at_balance And Not oRow.is_available Then
                sum = sum + oRow.price_balance
            End If
        Next
        Return CStr(sum)
    End Function

    ''' <summary>
    ''' Each section is added only when its column is non-null and non-empty and its parser returns
    ''' non-blank text. "&lt;br/&gt;" is inserted only when text already exists, so the result never
    ''' starts with a break.
    ''' </summary>
    Public Function GetInfoForDebtorDebt(debtorDebtRow As DeptorsDebtDS.DeptorsDebtRow, isThousand As Boolean) As String
        Dim info = String.Empty
        Dim debtRowInfo As String

        'Информация о претензии
        If Not debtorDebtRow.Isdebt_pretenzionNull AndAlso debtorDebtRow.debt_pretenzion <> String.Empty Then
            debtRowInfo = GetPretenzionInfo(debtorDebtRow.debt_pretenzion)

            If Not String.IsNullOrWhiteSpace(debtRowInfo) Then
                If Not String.IsNullOrWhiteSpace(info) Then info += "<br/>"
                info += debtRowInfo
            End If
        End If

        'Информация об Исковых заявлениях
        If Not debtorDebtRow.Isdebt_courtNull AndAlso debtorDebtRow.debt_court <> String.Empty Then
            debtRowInfo = GetDebtCourtInfo(debtorDebtRow.debt_court)

            If Not String.IsNullOrWhiteSpace(debtRowInfo) Then
                If Not String.IsNullOrWhiteSpace(info) Then info += "<br/>"
                info += debtRowInfo
            End If
        End If

        'Информация об Исполнительном производстве
        If Not debtorDebtRow.Isdebt_executive_documentsNull AndAlso debtorDebtRow.debt_executive_documents <> String.Empty Then
            debtRowInfo = GetExecutiveDocumentsInfo(debtorDebtRow.debt_executive_documents, debtorDebtRow)

            If Not String.IsNullOrWhiteSpace(debtRowInfo) Then
                If Not String.IsNullOrWhiteSpace(info) Then info += "<br/>"
                info += debtRowInfo
            End If
        End If

        'Информация о Банкротстве дебитора
        If Not debtorDebtRow.Isdebtor_bankruptcyNull AndAlso debtorDebtRow.debtor_bankruptcy <> String.Empty Then
            debtRowInfo = GetDebitorBankruptcyInfo(debtorDebtRow.debtor_bankruptcy)

            If Not String.IsNullOrWhiteSpace(debtRowInfo) Then
                If Not String.IsNullOrWhiteSpace(info) Then info += "<br/>"
                info += debtRowInfo
            End If
        End If

        'Информация о Договоре цессии
        If Not debtorDebtRow.Isdebt_saleNull AndAlso debtorDebtRow.debt_sale <> String.Empty Then
            debtRowInfo = GetDebtSaleInfo(debtorDebtRow.debt_sale)

            If Not String.IsNullOrWhiteSpace(debtRowInfo) Then
                If Not String.IsNullOrWhiteSpace(info) Then info += "<br/>"
                info += debtRowInfo
            End If
        End If

        'Информация о дебиторке
        If Not debtorDebtRow.Isdeduct_jsonNull AndAlso Not String.IsNullOrEmpty(debtorDebtRow.deduct_json) Then
            ' The deduction JSON is parsed by DebtDeductModel.GetDebtDeduct. Each deduction is
            ' shown as an amount with group separators and two decimals, followed by its notes if
            ' any. Entries are separated by ";<br/>" and the last ends with ".", so two entries of
            ' 1500 and 200 end as "...руб;<br/>...руб.". The separators follow the current
            ' culture.
            Dim deductModel As Domain.DebtorDebt.DebtDeductModel = Domain.DebtorDebt.DebtDeductModel.GetDebtDeduct(debtorDebtRow.deduct_json)
            If deductModel.DeductList.Any Then
                If Not String.IsNullOrWhiteSpace(info) Then info += "<br/>"
                info += "<b>Списано:</b><br/>"
                Dim cnt As Integer = 1
                For Each deduct As Domain.DebtorDebt.DeductInfo In deductModel.DeductList
                    info += String.Format("{0:#,0.00} {1}", deduct.Amount, "руб")
                    If Not String.IsNullOrEmpty(deduct.Notes) Then
                        info += String.Format(", {0}", deduct.Notes)
                    End If
                    If cnt = deductModel.DeductList.Count Then
                        info += "."
                    Else
                        info += ";<br/>"
                    End If
                    cnt += 1
                Next
            End If
        End If

        'Информация о комментарии
        If Not debtorDebtRow.IscommentNull AndAlso Not String.IsNullOrWhiteSpace(debtorDebtRow.comment) Then
            If Not String.IsNullOrWhiteSpace(info) Then info += "<br/>"
            info += debtorDebtRow.comment
        End If

        ' The combined text is passed through BreakLongWords before it is returned.
        Return BreakLongWords(info)
    End Function

    Public Function GetPretenzionInfo(ByVal pretenzionData As String) As String
        Dim info = String.Empty
        Dim serial As New System.Web.Script.Serialization.JavaScriptSerializer()
        ' The JSON is deserialized with JavaScriptSerializer; malformed JSON makes Deserialize
        ' throw.
        Dim jss As Global.GARTARO.Domain.DebtorDebt.DebtPretenzionInfoData = serial.Deserialize(Of Global.GARTARO.Domain.DebtorDebt.DebtPretenzionInfoData)(pretenzionData)

        ' The sent sentence ends with the date plus " г." when SendDate is given, otherwise with a
        ' plain period.
        If jss.IsSend Then
            info += "Направлена претензия"
            If Not String.IsNullOrEmpty(jss.SendDate) Then
                info += " " + jss.SendDate & " г."
            Else
                info += "."
            End If
        End If

        ' The two checks cover both cases, so exactly one "answer received" phrase is added,
        ' optionally followed by the confirmed sum.
        If jss.IsAnswerReceived Then
            If Not String.IsNullOrEmpty(jss.AnswerReceivedDate) Then
                info += " " + jss.AnswerReceivedDate & " г. получен ответ."
            End If

            If String.IsNullOrEmpty(jss.AnswerReceivedDate) Then
                info += " Получен ответ."
            End If

            If Not String.IsNullOrEmpty(jss.ApprovedSumm) Then
                info += " Дебитор подтвердил задолженность на сумму " & jss.ApprovedSumm & " рублей."
            End If
        Else
            ' The "no answer yet" sentence is added whenever no answer is flagged, even if no
            ' claim letter was marked as sent; the space is added only after earlier text.
            If Not String.IsNullOrEmpty(info) Then info += " "
            info += "До настоящего времени ответ дебитора не получен."
        End If

        Return info
    End Function

    ''' <summary>
    ''' Describes a lawsuit: whether it was sent (court and date optional), then the scheduled
    ''' hearing built from up to three optional parts.
    ''' </summary>
    Public Function GetDebtCourtInfo(ByVal courtData As String) As String
        Dim info = String.Empty
        Dim serial As New System.Web.Script.Serialization.JavaScriptSerializer()
        Dim jss As Global.GARTARO.Domain.DebtorDebt.DebtCourtData = serial.Deserialize(Of Global.GARTARO.Domain.DebtorDebt.DebtCourtData)(courtData)

        If jss.IsSend Then
            info += "Исковое заявление направлено"
            If Not String.IsNullOrEmpty(jss.CourtTitle) Then
                info += " в " & jss.CourtTitle
            End If
            If Not String.IsNullOrEmpty(jss.SendDate) Then
                info += " " & jss.SendDate & " г."
            Else
                info += "."
            End If
        End If

        If jss.IsCourtHearingScheduled Then
            ' The case part, date part and time part are each Nothing when their field is empty.
            ' The lead-in "Назначено судебное заседание" is written once, by the date part or else
            ' the time part, only when the case part is missing.
            Dim familyPart = If(Not String.IsNullOrEmpty(jss.CaseNumber), "По делу № " & jss.CaseNumber & " назначено судебное заседание", Nothing)
            Dim datePart = If(Not String.IsNullOrEmpty(jss.CourtHearingDate), "на " & jss.CourtHearingDate & " г.", Nothing)
            Dim timePart = If(Not String.IsNullOrEmpty(jss.CourtHearingTime), "в " & jss.CourtHearingTime.TrimEnd, Nothing)

            If familyPart IsNot Nothing Then
                If Not String.IsNullOrEmpty(info) Then info += " "
                info += familyPart
            End If

            If datePart IsNot Nothing Then
                If Not String.IsNullOrEmpty(info) Then info += " "

                If IsNothing(familyPart) Then
                    info += "Назначено судебное заседание "
                End If

                info += datePart
            End If

            If timePart IsNot Nothing Then
                If Not String.IsNullOrEmpty(info) Then info += " "

                If IsNothing(familyPart) AndAlso IsNothing(datePart) Then
                    info += "Назначено судебное заседание "
                End If

                info += timePart
            End If

            ' A closing period is needed only when the text would not already end with one: case
            ' number without date, or any time part. For case A1 and date D with no time, the
            ' result is "По делу № A1 назначено судебное заседание на D г." with no extra period.
            If (familyPart IsNot Nothing AndAlso datePart Is Nothing) OrElse
                timePart IsNot Nothing Then
                info += "."
            End If
        End If

        Return info
    End Function

    ''' <summary>
    ''' Up to three stages (writ received, proceedings opened, proceedings ended) are joined by
    ''' "&lt;br/&gt;". The unpaid balance sentence is always appended afterwards, whichever flags
    ''' are set.
    ''' </summary>
    Public Function GetExecutiveDocumentsInfo(ByVal executiveDocumentsData As String, ByVal debtRow As DeptorsDebtDS.DeptorsDebtRow) As String
        Dim info = String.Empty
        Dim serial As New System.Web.Script.Serialization.JavaScriptSerializer()
        Dim jss As Global.GARTARO.Domain.DebtorDebt.DebtExecutiveDocumentsData = serial.Deserialize(Of Global.GARTARO.Domain.DebtorDebt.DebtExecutiveDocumentsData)(executiveDocumentsData)

        If jss.IsExecutiveListReceived Then 'получен исполнительный лист 
            info += "Получен исполнительный лист"
            If Not String.IsNullOrEmpty(jss.DocSeries) Then
                info += " " & jss.DocSeries
            End If
            If Not String.IsNullOrEmpty(jss.DocNumber) Then
                info += " " & jss.DocNumber
            End If
            If Not String.IsNullOrEmpty(jss.DocDate) Then
                info += " от " & jss.DocDate & " г."
            End If
            If Not String.IsNullOrEmpty(jss.ExecutiveListSum) Then
                info += " на сумму " & jss.ExecutiveListSum & " рублей"
            End If
            info += "."
        End If

        If jss.IsEnforcementProceedingsInitiated Then 'по которому возбуждено исполнительное производство
            If Not String.IsNullOrEmpty(info) Then info += "<br/>"
            ' When the opening date is known, this line starts with that date; the verb follows
            ' it.
            If Not String.IsNullOrEmpty(jss.DateOfInitiationOfEnforcementProceedings) Then
                info += " " & jss.DateOfInitiationOfEnforcementProceedings & " г."
            End If
            info += " возбуждено исполнительное производство"
            If Not String.IsNullOrEmpty(jss.NumberOfEnforcementProceedings) Then
                info += " № " & jss.NumberOfEnforcementProceedings
            End If
            info += "."
        End If

        If jss.IsEnforcementProceedingsCompleted Then 'котрое окончено 
            If Not String.IsNullOrEmpty(info) Then info += "<br/>"
            info += "Постановлением судебного пристава-исполнителя"
            If Not String.IsNullOrEmpty(jss.DateOfCompletionOfTheEnforcementProceedings) Then
                info += " " & jss.DateOfCompletionOfTheEnforcementProceedings & " г."
            End If
            ' The closing ground is EndReason, or an underscore blank when it is empty; no period
            ' is added here because the balance sentence follows.
            info += " исполнительное производство окончено на основании"
            If Not String.IsNullOrEmpty(jss.EndReason) Then
                info += " " & jss.EndReason
            Else
                info += " ___________________________"
            End If
        End If
        ' The balance comes from DeptorDebtsBO.GetCurrentSumm for this row and is formatted with
        ' the default Double conversion.
        Dim sum As Double = Data.BO.DeptorDebtsBO.GetCurrentSumm(debtRow)
        info = String.Format("{0}, сумма непогашенной задолженности {1} рублей.", info, sum)
        Return info
    End Function

    Public Function GetDebitorBankruptcyInfo(ByVal bankruptcyData As String) As String
        Dim info = String.Empty
        Dim serial As New System.Web.Script.Serialization.JavaScriptSerializer()
        Dim jss As Global.GARTARO.Domain.DebtorDebt.DebitorBankruptcyData = serial.Deserialize(Of Global.GARTARO.Domain.DebtorDebt.DebitorBankruptcyData)(bankruptcyData)

        ' BankruptStatus is a string holding the numeric value of the enum, because CStr of an
        ' enum member yields its number. A value that matches no listed status adds no sentence.
        Select Case jss.BankruptStatus
            Case CStr(BankruptProcessStatus.Observation)
                info += "В отношении дебитора введена процедура Наблюдения."
            Case CStr(BankruptProcessStatus.ConcursProgress)
                info += "В отношении дебитора введена процедура Конкурсного производства."
            Case CStr(BankruptProcessStatus.ExternalManagement)
                info += "В отношении дебитора введена процедура Внешнего управления."
            Case CStr(BankruptProcessStatus.FinancialRecovery)
                info += "В отношении дебитора введена процедура Финансового оздоровления."
        End Select

        ' The registry-request sentence starts with a space and is prefixed by its date when one
        ' is given.
        If jss.IsIncludeInRegistrySend Then
            If Not String.IsNullOrEmpty(jss.IncludeInRegistrySendDate) Then
                info += " " & jss.IncludeInRegistrySendDate & " г."
            End If
            info += " направлено требование о включении в реестр требований кредиторов."
        End If

        Return info
    End Function

    Public Function GetDebtSaleInfo(ByVal debtSaleData As String) As String
        Dim info = String.Empty
        Dim serial As New System.Web.Script.Serialization.JavaScriptSerializer()
        Dim jss As Global.GARTARO.Domain.DebtorDebt.DebtSaleData = serial.Deserialize(Of Global.GARTARO.Domain.DebtorDebt.DebtSaleData)(debtSaleData)

        ' Produces text only when IsSold is set. The document number, date and price are each
        ' added only when present, and the sentence always ends with a period.
        If jss.IsSold Then
            info += "Заключен договор уступки прав требования"
            If Not String.IsNullOrEmpty(jss.SoldDocNum) Then
                info += " № " & jss.SoldDocNum
            End If
            If Not String.IsNullOrEmpty(jss.SoldDate) Then
                info += " от " & jss.SoldDate & " г."
            End If
            If Not String.IsNullOrEmpty(jss.SoldSum) Then
                info += ", стоимость продажи составила  " & jss.SoldSum & " рублей"
            End If
            info += "."
        End If

        Return info
    End Function

    ''' <summary>
    ''' получение доп инфы об изменении вознаграждения и срокаДействия
    ''' </summary>
    ''' <param name="info"></param>
    ''' <param name="managerProcedureTeamRow"></param>
    ''' <returns></returns>
    Private Shared Function GetAdditionalContractInfoRemuneration(ByVal info As Domain.Procedures.AdditionalContractInfo, ByVal managerProcedureTeamRow As ManagerProcedureTeamDS.ManagerProcedureTeamRow) As String
        ' The remuneration change is noted only when the stored amount and the new Amount are both
        ' non-zero, they differ, and DateStart is given. CDec throws if Amount is not numeric.
        Dim additionalInfo As String = String.Empty 'строка вывода
        Dim changeRemuneupation As String = String.Empty 'размер вознаграждения
        Dim changeDateFinish As String = String.Empty 'срок действия

        Dim remunerationOld As Decimal = 0
        If Not managerProcedureTeamRow.IsamountNull Then remunerationOld = managerProcedureTeamRow.amount
        Dim remunerationNew As Decimal = 0
        If Not String.IsNullOrEmpty(info.Amount) Then remunerationNew = CDec(info.Amount)

        If remunerationOld <> 0 And remunerationNew <> 0 And remunerationOld <> remunerationNew Then
            If Not String.IsNullOrEmpty(info.DateStart) Then 'если дата старта не указана - значит измененный договор еще не был внесен в систему
                changeRemuneupation = "c " & info.DateStart & " изменен размер вознаграждения"
            End If
        End If

        Dim dateFinishNew As Date = Nothing
        ' An unparsable or missing DateFinish leaves the default date, which compares equal to
        ' Nothing, so no extension text is added.
        If Not String.IsNullOrEmpty(info.DateFinish) Then Date.TryParse(info.DateFinish, dateFinishNew)

        If dateFinishNew <> Nothing Then 'если дата окончания не указана - значит договор уже бессрочный и не может быть изменение по сроку
            changeDateFinish = "срок действия договора продлен до " & info.DateFinish
        End If

        ' The result is empty when neither change applies; otherwise it is a bracketed note with a
        ' leading space, for example " (c S изменен размер вознаграждения, срок действия договора
        ' продлен до F)", or just one of the two parts.
        If Not String.IsNullOrEmpty(changeRemuneupation) Or Not String.IsNullOrEmpty(changeDateFinish) Then
            additionalInfo = " ("
            If Not String.IsNullOrEmpty(changeRemuneupation) Then additionalInfo += changeRemuneupation
            ' Single-line If…Else: the finish text gets a comma only when a remuneration part
            ' precedes it; otherwise it is appended as is, possibly empty.
            If Not String.IsNullOrEmpty(changeRemuneupation) And Not String.IsNullOrEmpty(changeDateFinish) Then additionalInfo += ", " & changeDateFinish Else additionalInfo += changeDateFinish
            additionalInfo += ")"
        End If

        Return additionalInfo
    End Function

    ''' <summary>
    ''' Formats a short procedure date chosen by the key: start, finish or continuation. A null
    ''' continuation date gives "-". An unknown key, or CheckData returning nothing or no rows,
    ''' gives an empty string.
    ''' </summary>
    Protected Function GetDateProcedureN(opt As String) As String
        Dim ds As ManagerProcedureDS = CheckData()
        If ds IsNot Nothing AndAlso ds.ManagerProcedure.Count > 0 Then
            Select Case opt
                Case "PROCEDUREN_START"
                    Return OBVEVO.Common.Util.GetDate(ds.ManagerProcedure(0).procedure_start, Util.DateFormat.Short)
                Case "PROCEDUREN_FINISH"
                    Return OBVEVO.Common.Util.GetDate(ds.ManagerProcedure(0).procedure_finish, Util.DateFormat.Short)
                Case "PROCEDUREN_CONTINUE"
                    If Not ds.ManagerProcedure(0).Isprocedure_continueNull Then
                        Return OBVEVO.Common.Util.GetDate(ds.ManagerProcedure(0).procedure_continue, Util.DateFormat.Short)
                    End If
                    Return "-"
            End Select
        End If
        Return String.Empty
    End Function

#End Region

End Class
