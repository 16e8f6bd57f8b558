' Builds the Russian-language body of an information request about a debtor: a list of items, one
' per line, each starting with a dash, naming what the addressee should report or copy.
' BuildInquiryText is the entry point. It maps a numeric request type to one of the text builders
' below, and uses the citizen flag and two optional flags to pick between variants. Many items
' name a period start that FormatYearsBefore works out from the optional procedure date, with a
' blank placeholder when no date is given. The class holds no state, and every member returns a
' new string.
Namespace CreditorClaims
''' <summary>
''' All members are Shared and no fields exist, so calls need no instance and can come in any order.
''' Output depends only on the arguments, plus the current culture for date formatting and, in
''' SalaryCertificateText, the system clock.
''' </summary>
Public Class InquiryTextBuilder

    ''' <summary>
    ''' Dispatches requestType to a builder and returns its text. The isCitizen flag switches the
    ''' variant for types 1, 33 and 7 and gates type 11. includeInsurerReports matters only for type
    ''' 33 with a citizen, and fullCompanyRecords only for type 11 with a non-citizen. Otherwise
    ''' both are ignored. A Nothing procedureDate never fails here; it turns into underscore
    ''' placeholders inside the text.
    ''' </summary>
    Public Shared Function BuildInquiryText(ByVal requestType As Integer, ByVal procedureDate As Date?, ByVal isCitizen As Boolean, Optional includeInsurerReports As Boolean = False, Optional fullCompanyRecords As Boolean = False) As String
        ' This initial value is the result for any requestType with no matching Case, and for type
        ' 11 when isCitizen is True. Callers get an empty string rather than an exception for
        ' unsupported combinations.
        Dim text As String = String.Empty
        ' Cases are listed out of numeric order, which is harmless because Select Case matches by
        ' value and takes the first match. A second Case with an already used number would never
        ' be reached.
        Select Case requestType
            Case 30
                text = ShareholderRegisterText(procedureDate)
            Case 20
                ' Fixed wording. procedureDate plays no part, so this item reads the same for
                ' every procedure.
                text = "- о заключенных договорах аренды имущества в отношении должника."
            Case 29
                text = DepositoryAccountText(procedureDate)
            Case 31
                text = "- информацию о БКИ, в котором хранится кредитная история должника."
            Case 24
                text = "- дополнительную (закрытую) часть кредитной истории субъекта кредитной истории – должника."
            Case 27
                text = ResidenceAddressText(procedureDate)
            Case 18
                text = "- информацию о заключенных договорах займа и договорах хранения вещей в отношении должника."
            Case 19
                text = EmploymentServiceText(procedureDate)
            Case 25
                ' Inline text whose period starts three years before the procedure date. With a
                ' procedure date on day 10 of month 4 in year Y, the text says the period starts
                ' on day 10 of month 4 in year Y−3, in short-date form.
                text = $"- о заключенных договорах страхования гражданской ответственности владельцев транспортных средств в отношении должника, либо об указании должника, в качестве лица допущенного к управлению транспортным средством за период, начиная с {FormatYearsBefore(procedureDate, -3)} г. по настоящее время."
            Case 26
                text = FirearmsText(procedureDate)
            Case 16
                ' Fixed wording with a cutoff date written into the literal itself. Unlike the
                ' other registry cases, it is not derived from procedureDate.
                text = "- о недвижимом имуществе, зарегистрированном за должником, а также информацию о недвижимом имуществе, зарегистрированном за должником и снятом с учета до «31» января 1998 года, с приложением копий документов, на основании которых совершались регистрационные действия."
            Case 17
                text = IntellectualPropertyText(procedureDate)
            Case 23
                text = AircraftText(procedureDate)
            Case 2
                text = VehiclesText(procedureDate)
            Case 8
                ' Inline, like Case 25, with the same three-year look-back. The only differences
                ' are the registry named and the wording about disposal of property.
                text = $"- информацию по учетам ГИМС МЧС России о наличии маломерных судов, зарегистрированных за должником, а также указать действия, которые осуществлялись по распоряжению принадлежащим должнику имуществом за период с {FormatYearsBefore(procedureDate, -3)} г. по настоящее время."
            Case 9
                text = SelfPropelledMachineryText(procedureDate)
            Case 15
                ' Civil-status items carry no period, so no date is passed.
                text = CivilStatusRecordsText()
            Case 1
                ' Citizens get the long list, which includes income periods built from a month
                ' name. Other debtors get the short list with company registration and founding
                ' documents.
                If isCitizen Then
                    text = TaxObjectsText(procedureDate)
                Else
                    text = TaxObjectsShortText(procedureDate)
                End If
            Case 33
                ' For citizens the list ends differently depending on includeInsurerReports.
                ' Non-citizens always get the capitalisation list, whose items match the optional
                ' extra block of the citizen variant.
                If isCitizen Then
                    text = PensionInsuranceText(procedureDate, includeInsurerReports)
                Else
                    text = PensionCapitalizationText(procedureDate)
                End If
            Case 10
                ' An offset of 0 makes FormatYearsBefore return the procedure date itself. The
                ' period therefore runs from the procedure date onward, not three years back.
                text = $"- о наличии у должника федерального или муниципального имущества, а также информацию об изъятии федерального и муниципального имущества у должника в период, начиная с {FormatYearsBefore(procedureDate, 0)} г. по настоящее время."
            Case 7
                ' Citizens get the list of open enforcement proceedings and arrests. Other debtors
                ' get the list of terminated proceedings and lifted arrests. Both end with the
                ' same item about proceedings opened on the debtor's own application.
                If isCitizen Then
                    text = EnforcementProceedingsText()
                Else
                    text = TerminatedEnforcementText()
                End If
            Case 21
                ' The salary certificate ignores procedureDate entirely. Its period start comes
                ' from the current system date, so the same call can give different text in a
                ' different calendar year.
                text = SalaryCertificateText()
            Case 14
                ' The period here is a literal blank line of underscores for manual filling. It is
                ' not filled from procedureDate, even when a date is available.
                text = "- сведения о правах должника на имевшиеся (имеющиеся) у него объекты недвижимости за период __________ в виде выписки из Единого государственного реестра недвижимости."
            Case 11
                ' There is no Else branch, so a citizen with type 11 falls through and keeps the
                ' empty initial text.
                If Not isCitizen Then
                    ' True selects CompanyRecordsFullText and False selects
                    ' CompanyRecordsShortText. Despite the names, the text chosen on False has
                    ' more items and ties more of its periods to the procedure date.
                    If fullCompanyRecords Then
                        text = CompanyRecordsFullText(procedureDate)
                    Else
                        text = CompanyRecordsShortText(procedureDate)
                    End If
                End If
        End Select
        ' Callers receive the raw multi-line text with vbNewLine (carriage return plus line feed)
        ' between items. Nothing is added before the first item or after the last.
        Return text
    End Function

    ''' <summary>
    ''' Returns the procedure date moved by the given number of years, as a short date string. years
    ''' is added as given: the default −3 goes three years back, 0 returns the procedure date
    ''' unchanged, and a positive value would move forward despite the name. For example, day 15 of
    ''' month 6 in year Y with −3 gives day 15 of month 6 in year Y−3.
    ''' </summary>
    Public Shared Function FormatYearsBefore(procedureDate As Date?, Optional years As Integer = -3) As String
        ' Underscore placeholder returned when procedureDate has no value, so the printed request
        ' keeps a blank to fill in by hand instead of failing.
        Dim dateText As String = "__.__.____"
        If procedureDate.HasValue Then
            Dim shiftedDate As Date = procedureDate.Value
            ' AddYears keeps day and month and only clamps an invalid day: 29 February moved into
            ' a non-leap year becomes 28 February. It throws ArgumentOutOfRangeException only if
            ' the result would fall outside the years Date supports.
            shiftedDate = shiftedDate.AddYears(years)
            ' ToShortDateString follows the current thread culture. Under a Russian culture the
            ' result reads like the dd.MM.yyyy placeholder above, while other cultures change both
            ' the order and the separators.
            dateText = shiftedDate.ToShortDateString()
        End If
        Return dateText
    End Function

    ''' <summary>
    ''' Shareholder register request. Only the middle item, the account operations report, carries a
    ''' period, which starts three years before the procedure date.
    ''' </summary>
    Public Shared Function ShareholderRegisterText(procedureDate As Date?) As String
        Return "- выписку из реестра акционеров по лицевому счету;" & vbNewLine & $"- отчет (справка) об операциях, совершенных по лицевому счету за период, начиная с {FormatYearsBefore(procedureDate, -3)} г. по настоящее время;" & vbNewLine & "- сведения о номинальных держателях ценных бумаг."
    End Function

    ''' <summary>
    ''' Depository request. The account statement item is fixed, and only the final item, dividends
    ''' received, takes the three-year period.
    ''' </summary>
    Public Shared Function DepositoryAccountText(procedureDate As Date?) As String
        Return "- сведения об оказанных должнику услугах по хранению сертификатов ценных бумаг или учету и переходу прав на ценные бумаги;" & vbNewLine & "- выписку об операциях по счету депо (вид, количество, категория (тип), государственный регистрационный номер выпуска ценных бумаг, номинальная стоимость, учитываемых на лицевом счете зарегистрированного лица, с указанием количества ценных бумаг, обремененных обязательствами, и (или) в отношении которых осуществлено блокирование операций) и об остатках на счету;" & vbNewLine & $"- сведения о полученных дивидендах за период, начиная с {FormatYearsBefore(procedureDate, -3)} г. по настоящее время."
    End Function

    ''' <summary>
    ''' Residence and passport request. FormatYearsBefore is called twice with the same arguments,
    ''' so both "change of address" and "change of passport data" share the same start date or the
    ''' same placeholder.
    ''' </summary>
    Public Shared Function ResidenceAddressText(procedureDate As Date?) As String
        Return "- сведения об адресе места жительства (места пребывания) должника;" & vbNewLine & $"- сведения о смене должником адреса регистрации по месту жительства, по месту пребывания в период с {FormatYearsBefore(procedureDate, -3)} г. по дату составления ответа на запрос;" & vbNewLine & "- паспортные данные должника;" & vbNewLine & $"- сведения о смене должником паспортных данных в период, начиная с {FormatYearsBefore(procedureDate, -3)} г. по дату составления ответа на запрос."
    End Function

    ''' <summary>
    ''' Employment service request. Its items begin with an en dash where most other builders use a
    ''' hyphen, so output mixed with other lists will not look uniform. The first two items share
    ''' the same three-year period start.
    ''' </summary>
    Public Shared Function EmploymentServiceText(procedureDate As Date?) As String
        Return $"– сведения о постановке должника на учет в органах службы занятости населения и принятии решения о признании гражданина безработным в период, начиная с {FormatYearsBefore(procedureDate, -3)} г. по настоящее время, либо об отсутствии такого решения;" & vbNewLine & $"– сведения о перечне предоставляемых должнику рабочих мест и вакантных должностей в период, начиная с {FormatYearsBefore(procedureDate, -3)} г. по настоящее время;" & vbNewLine & "– сведения о принятии в отношении должника решения о назначении пособия по безработице, в соответствии с Законом Российской Федерации от 19.04.1991 № 1032-1 «О занятости населения в Российской Федерации»."
    End Function

    ''' <summary>
    ''' Firearms request. The first item covers currently registered weapons with no period. The
    ''' second covers weapons deregistered since three years before the procedure date and asks for
    ''' copies of the registration documents.
    ''' </summary>
    Public Shared Function FirearmsText(procedureDate As Date?) As String
        Return $"- о зарегистрированном за должником оружии;" & vbNewLine & $"- об оружии, зарегистрированном за должником и снятом с учета в период, начиная с {FormatYearsBefore(procedureDate, -3)} г. по настоящее время, с приложением копий документов, на основании которых совершались регистрационные действия."
    End Function

    ''' <summary>
    ''' Intellectual property request. The same pattern is used here: current exclusive rights
    ''' without a period, then alienation agreements since the three-year start, with document
    ''' copies.
    ''' </summary>
    Public Shared Function IntellectualPropertyText(procedureDate As Date?) As String
        Return $"- о результатах интеллектуальной деятельности, в отношении которых должник обладает исключительными правами;" & vbNewLine & $"- о результатах интеллектуальной деятельности, в отношении которых в период, начиная с {FormatYearsBefore(procedureDate, -3)} г. по настоящее время, должником были заключены договоры об отчуждении исключительных прав, с приложением копий документов, на основании которых совершались регистрационные действия."
    End Function

    ''' <summary>
    ''' Aircraft request. It has three items: registered rights, encumbrances and arrests, and
    ''' aircraft deregistered since the three-year start. Only the last item uses the procedure
    ''' date.
    ''' </summary>
    Public Shared Function AircraftText(procedureDate As Date?) As String
        Return $"- о зарегистрированных правах должника на воздушные суда;" & vbNewLine & $"- о зарегистрированных ограничениях (обременениях) прав должника, в том числе арестах, запрещениях заключения сделок;" & vbNewLine & $"- о воздушных судах, зарегистрированных за должником и снятых с учета в период, начиная с {FormatYearsBefore(procedureDate, -3)} г. по настоящее время, с приложением копий документов, на основании которых совершались регистрационные действия."
    End Function

    ''' <summary>
    ''' Vehicle request with the same three-part layout as AircraftText: registered vehicles and
    ''' trailers, encumbrances, then vehicles deregistered within the three-year period.
    ''' </summary>
    Public Shared Function VehiclesText(procedureDate As Date?) As String
        Return $"- о зарегистрированных за должником автомототранспортных средствах и прицепов к ним;" & vbNewLine & $"- о наличии арестов, залогов, иных обременений зарегистрированных за должником автомототранспортных средств;" & vbNewLine & $"- об автомототранспортных средствах, зарегистрированных за должником и снятых с учета в период, начиная с {FormatYearsBefore(procedureDate, -3)} г. по настоящее время, с приложением копий документов, на основании которых совершались регистрационные действия."
    End Function

    ''' <summary>
    ''' Self-propelled machinery request. The machine description with the engine-capacity threshold
    ''' appears in both the first and the last item, so an edit to one likely needs the same edit in
    ''' the other.
    ''' </summary>
    Public Shared Function SelfPropelledMachineryText(procedureDate As Date?) As String
        Return $"- о зарегистрированных за должником самоходных дорожно-строительных, мелиоративных, сельскохозяйственных и других машин с рабочим объемом двигателя внутреннего сгорания более 50 куб.см;" & vbNewLine & $"- о наличии арестов, залогов, иных обременений зарегистрированных за должником машин;" & vbNewLine & $"- о самоходных дорожно-строительных, мелиоративных, сельскохозяйственных и других машин с рабочим объемом двигателя внутреннего сгорания более 50 куб.см, зарегистрированных за должником и снятых с учета в период, начиная с {FormatYearsBefore(procedureDate, -3)} г. по настоящее время, с приложением копий документов, на основании которых совершались регистрационные действия."
    End Function

    ''' <summary>
    ''' Civil-status registry request. It takes no date and lists fixed record types, such as
    ''' marriage, divorce, name change, births, adoption and corrections.
    ''' </summary>
    Public Shared Function CivilStatusRecordsText() As String
        Return $"- о государственной регистрации заключения брака;" & vbNewLine & $"- о государственной регистрации расторжения брака;" & vbNewLine & $"- о государственной регистрации перемены имени;" & vbNewLine & $"- о государственной регистрации рождения детей;" & vbNewLine & $"- о государственной регистрации усыновления (удочерения);" & vbNewLine & $"- о государственной регистрации внесения исправлений в записи актов гражданского состояния."
    End Function

    ''' <summary>
    ''' Citizen variant of the tax request. It is built in two parts because two income items need a
    ''' "month year" period. That period is formatted differently from the dd.MM.yyyy-style dates
    ''' that FormatYearsBefore gives the other items.
    ''' </summary>
    Public Shared Function TaxObjectsText(procedureDate As Date?) As String
        ' The first block ends with vbNewLine, so the second block in the Return starts on a new
        ' line. Removing that trailing break would join two items on one line.
        Dim text As String = $"- сведения о наличии зарегистрированных на момент составления ответа на настоящий запрос за должником объектах налогообложения - движимого и недвижимого имущества, в том числе транспортных средствах, земельных участках, жилых домах, квартирах, комнатах, гаражах, машино-местах, единых недвижимых комплексах, объектах незавершенного строительства, иных зданий, строений, сооружений, помещений и т.д.;" & vbNewLine & $"- сведения о снятых с учета за период начиная с {FormatYearsBefore(procedureDate, -3)} г. по дату составления ответа на настоящий запрос объектах налогообложения должника;" & vbNewLine & $"- сведения (справку) об открытых/закрытых счетах должника, с указанием реквизитов данных счетов, наименования и местонахождения банков и иных кредитных организаций;" & vbNewLine & $"- справку о наличии по состоянию на дату формирования справки положительного, отрицательного или нулевого сальдо единого налогового счета налогоплательщика, плательщика сбора, плательщика страховых взносов или налогового агента, справку о принадлежности сумм денежных средств, перечисленных в качестве единого налогового платежа и справку об исполнении обязанности по уплате налогов, сборов, страховых взносов, пеней, штрафов, процентов;" & vbNewLine & $"- сведения (справку) о системе налогообложения, применяемой должником (при наличии у него статуса индивидуального предпринимателя);" & vbNewLine & $"- копии бухгалтерской и налоговой отчетности, представленной должником в текущем году и за три предшествующих календарных года (при наличии у него статуса индивидуального предпринимателя в указанный период);" & vbNewLine & $"- копии расчетов по страховым взносам, представленные должником в текущем году и за три предшествующих календарных года (при наличии у него статуса индивидуального предпринимателя в указанный период);" & vbNewLine & $"- копии персонифицированных сведений о физических лицах, представленные должником начиная с 2023 года по дату составления ответа на настоящий запрос (при наличии у него статуса индивидуального предпринимателя в указанный период);" & vbNewLine & $"- копии книг покупок и книг продаж, книг учета доходов и расходов, книг учета доходов, представленных должником в текущем году и за три предшествующих календарных года (при наличии у него статуса индивидуального предпринимателя в указанный период)" & vbNewLine & $"- копии всех имеющихся в отношении должника актов и других материалов налоговых проверок, а также решений, вынесенных по результатам рассмотрения материалов налоговых проверок;" & vbNewLine & $"- сведения о принадлежащих должнику долях (паях) в уставных капиталах юридических лиц, перечень юридических лиц, где должник является (являлся – с указанием периода) руководителем, учредителем (участником) с предоставлением полных выписок из ЕГРЮЛ в отношении указанных юридических лиц;" & vbNewLine & $"- выписку из ЕГРИП в отношении должника либо информацию об отсутствии сведений о должнике в ЕГРИП;" & vbNewLine
        ' Placeholder for the month name and year, used when procedureDate is Nothing, so both
        ' income items still print a blank to fill in.
        Dim periodText As String = "____________ ____"
        If procedureDate.HasValue Then
            ' The month comes from the original procedure date. Moving by whole years never
            ' changes the month, even when 29 February is clamped to the 28th, so it matches
            ' startDate's month.
            Dim month As Integer = procedureDate.Value.Month
            ' The text that OBVEVO.Common.Util.GetMonth gives for the month number (1 to 12) is
            ' inserted as it stands. Any case or grammatical form needed after "начиная c" has to
            ' come from that helper.
            Dim monthName As String = OBVEVO.Common.Util.GetMonth(month)
            Dim startDate As Date = procedureDate.Value
            ' Only the Year of the shifted date is used afterwards. Day clamping on 29 February
            ' therefore has no effect on this text.
            startDate = startDate.AddYears(-3)
            ' Worked example: a procedure date in month 6 of year Y gives the GetMonth text for 6,
            ' a space, and Y−3. The Return then appends the word for "year" after it.
            periodText = monthName & " " & startDate.Year.ToString()
        End If
        ' Both income items use the same periodText. The remaining items, on securities,
        ' electronic payment means and deposit interest, carry no date, and the last one ends the
        ' list with a period.
        Return text & $"- сведения о полученных доходах и об удержанных суммах налога должника как индивидуального предпринимателя за период начиная c {periodText} года по дату составления ответа на настоящий запрос;" & vbNewLine & $"- сведения о полученных доходах и об удержанных суммах налога должника за период, начиная c {periodText} года по дату составления ответа на настоящий запрос с приложением справки о доходах и суммах налога физического лица, представленной в отношении должника в составе формы 6-НДФЛ, и декларации по форме 3-НДФЛ за указанный период;" & vbNewLine & $"- сведения об эмитентах, депозитариях должника, а также о принадлежащих должнику ценных бумагах;" & vbNewLine & $"- сведения о предоставлении (прекращения) права должника использовать персонифицированные электронные средства платежа для переводов электронных денежных средств, а также о предоставлении (прекращении) права должника, в случае проведения упрощенной идентификации, использовать неперсонифицированные электронные средства платежа для переводов электронных денежных средств;" & vbNewLine & $"- информацию о суммах выплаченных должнику процентов по вкладам, представленную в налоговый орган в соответствии с п. 4 ст. 214.2 НК РФ, с указанием банка, которым была предоставлена информация."
    End Function

    ''' <summary>
    ''' Non-citizen variant of the tax request. The budget-debt item uses offset 0, meaning as of
    ''' the procedure date. The deregistered tax objects item uses the usual three-year look-back.
    ''' Every other item is fixed text.
    ''' </summary>
    Public Shared Function TaxObjectsShortText(procedureDate As Date?) As String
        Return $"- справку (сведения) об открытых/закрытых счетах должника;" & vbNewLine & $"- справку (сведения) о системе налогообложения, применяемой должником;" & vbNewLine & $"- копии бухгалтерской и налоговой отчетности, представленной должником в текущем году и за три предшествующих календарных года;" & vbNewLine & $"- копии расчетов по страховым взносам, представленные должником в текущем году и за три предшествующих календарных года;" & vbNewLine & $"- копии персонифицированных сведений о физических лицах, представленные должником начиная с 2023 года по дату составления ответа на настоящий запрос;" & vbNewLine & $"- сведения о задолженности перед бюджетом и внебюджетными фондами по состоянию на {FormatYearsBefore(procedureDate, 0)} г.;" & vbNewLine & $"- справку о наличии по состоянию на дату формирования справки положительного, отрицательного или нулевого сальдо единого налогового счета налогоплательщика, плательщика сбора, плательщика страховых взносов или налогового агента, справку о принадлежности сумм денежных средств, перечисленных в качестве единого налогового платежа и справку об исполнении обязанности по уплате налогов, сборов, страховых взносов, пеней, штрафов, процентов;" & vbNewLine & $"- выписку из ЕГРЮЛ, включающую персональные данные лица, имеющего право без доверенности действовать от имени должника, учредителей (участников) должника, а также сведения о лицах, являвшихся ранее руководителями и учредителями (участниками) должника с указанием их персональных данных;" & vbNewLine & $"- копию устава должника;" & vbNewLine & $"- копии изменений и дополнений к уставу;" & vbNewLine & $"- копию свидетельства ИНН, ОГРН;" & vbNewLine & $"- копию учредительного договора;" & vbNewLine & $"- копии изменений, дополнений к учредительному договору;" & vbNewLine & $"- сведения о принадлежащих должнику долях в уставных капиталах юридических лиц, перечень юридических лиц, где должник является (являлся – с указанием периода) учредителем (участником) с предоставлением копий расширенных выписок из ЕГРЮЛ в отношении указанных юридических лиц;" & vbNewLine & $"- сведения о наличии зарегистрированных на момент составления ответа на настоящий запрос за должником объектах налогообложения – недвижимого имущества, земельных участков и транспортных средств;" & vbNewLine & $"- сведения о снятых с учета за период начиная с {FormatYearsBefore(procedureDate, -3)} г. по дату составления ответа на настоящий запрос объектах налогообложения должника;" & vbNewLine & $"- копии всех имеющихся в отношении должника актов и других материалов налоговых проверок, а также решений, вынесенных по результатам рассмотрения материалов налоговых проверок;" & vbNewLine & $"- копии книг покупок и книг продаж, книг учета доходов и расходов, книг учета доходов, представленных должником в текущем году и за три предшествующих календарных года."
    End Function

    ''' <summary>
    ''' Citizen pension and insurance request. The base list always covers the insurer, the account,
    ''' pension and other payments. includeInsurerReports adds the same insurer-report items that
    ''' PensionCapitalizationText returns for non-citizens.
    ''' </summary>
    Public Shared Function PensionInsuranceText(procedureDate As Date?, includeInsurerReports As Boolean) As String
        ' Built with += instead of a single expression, so the final terminator of the base list
        ' can depend on the flag. Each vbNewLine is appended before the next item, never after the
        ' last one.
        Dim text As String = "- сведения о страхователе должника;"
        text += vbNewLine
        text += "- сведения о состоянии лицевого счета должника на текущую дату;"
        text += vbNewLine
        text += "- справку о размере выплачиваемой ежемесячной страховой пенсии;"
        text += vbNewLine
        text += "- справку о размере иных социальных выплат (компенсаций);"
        text += vbNewLine
        ' This item is deliberately left without punctuation. The If below closes it with a period
        ' when it ends the list, or with a semicolon when more items follow.
        text += "- информацию об организации, через которую должник получает ежемесячную страховую пенсию и иные социальные выплаты (компенсации), а также реквизиты банковского счета, на который зачисляются пенсия и иные социальные выплаты (компенсации)"
        ' With the flag False the text ends here. The result then contains only the base items and
        ' no date, so procedureDate is not used at all.
        If Not includeInsurerReports Then
            text += "."
        Else
            ' Semicolon plus line break continue the list into the optional block.
            text += ";"
            text += vbNewLine
            ' From here to the end of the branch, the items repeat PensionCapitalizationText word
            ' for word, except for how the final date is computed. Wording changes need to be made
            ' in both places to keep the citizen and non-citizen outputs consistent.
            text += "- копии форм СЗВ-М, содержащие сведения о застрахованных лицах, представленные должником в 2020, 2021, 2022 годах;"
            text += vbNewLine
            text += "- копии форм СЗВ-СТАЖ, содержащие сведения о страховом стаже застрахованных лиц, представленные должником за 2020, 2021, 2022 года;"
            text += vbNewLine
            text += "- копии расчетов по начисленным и уплаченным страховым взносам на обязательное социальное страхование от несчастных случаев на производстве и профессиональных заболеваний, а также по расходам на выплату страхового обеспечения, представленные должником за 2020, 2021, 2022 года;"
            text += vbNewLine
            text += "- копии сведений о начисленных страховых взносах на обязательное социальное страхование от несчастных случаев на производстве и профессиональных заболеваний, представленные должником в составе единой формы сведений (ЕФС-1) начиная с 2023 года;"
            text += vbNewLine
            text += "- справку о состоянии расчетов по страховым взносам, пеням и штрафам по обязательному социальному страхованию от несчастных случаев на производстве и профессиональных заболеваний по состоянию на дату составления ответа на настоящий запрос;"
            text += vbNewLine
            text += "- сведения о наличии (отсутствии) граждан, перед которыми должник несет ответственность за причинение вреда жизни и здоровью работников по состоянию на дату составления ответа на настоящий запрос;"
            text += vbNewLine
            text += "- документальное подтверждение согласия гражданина (пострадавшего) - кредитора на переход (переуступку) его права требования к должнику в сумме капитализированных повременных платежей к Российской Федерации;"
            text += vbNewLine
            text += "- почтовые адреса граждан (пострадавших);"
            text += vbNewLine
            ' Offset 0 gives the procedure date itself, or the underscore placeholder. This is the
            ' same value that PensionCapitalizationText formats inline.
            text += $"- предварительный расчет капитализации повременных платежей на {FormatYearsBefore(procedureDate, 0)} г."
        End If

        ' When the flag is True this final item ends in a period. In either branch the returned
        ' text therefore ends with a period.
        Return text
    End Function

    ''' <summary>
    ''' Capitalisation and insurer-reports request for non-citizen debtors. It is the optional block
    ''' of PensionInsuranceText returned as a complete list.
    ''' </summary>
    Public Shared Function PensionCapitalizationText(procedureDate As Date?) As String
        ' The fixed items end with vbNewLine, so the date-bearing item appended in the Return
        ' starts on its own line.
        Dim text As String = "- копии форм СЗВ-М, содержащие сведения о застрахованных лицах, представленные должником в 2020, 2021, 2022 годах;" & vbNewLine & "- копии форм СЗВ-СТАЖ, содержащие сведения о страховом стаже застрахованных лиц, представленные должником за 2020, 2021, 2022 года;" & vbNewLine & "- копии расчетов по начисленным и уплаченным страховым взносам на обязательное социальное страхование от несчастных случаев на производстве и профессиональных заболеваний, а также по расходам на выплату страхового обеспечения, представленные должником за 2020, 2021, 2022 года;" & vbNewLine & "- копии сведений о начисленных страховых взносах на обязательное социальное страхование от несчастных случаев на производстве и профессиональных заболеваний, представленные должником в составе единой формы сведений (ЕФС-1) начиная с 2023 года;" & vbNewLine & "- справку о состоянии расчетов по страховым взносам, пеням и штрафам по обязательному социальному страхованию от несчастных случаев на производстве и профессиональных заболеваний по состоянию на дату составления ответа на настоящий запрос;" & vbNewLine & "- сведения о наличии (отсутствии) граждан, перед которыми должник несет ответственность за причинение вреда жизни и здоровью работников по состоянию на дату составления ответа на настоящий запрос;" & vbNewLine & "- документальное подтверждение согласия гражданина (пострадавшего) - кредитора на переход (переуступку) его права требования к должнику в сумме капитализированных повременных платежей к Российской Федерации;" & vbNewLine & "- почтовые адреса граждан (пострадавших);" & vbNewLine
        ' Same placeholder as FormatYearsBefore, so a missing date prints identically in both
        ' pension builders.
        Dim dateText As String = "__.__.____"
        If procedureDate.HasValue Then
            ' Gives the same string as FormatYearsBefore(procedureDate, 0), which is the procedure
            ' date in the current culture's short format.
            dateText = procedureDate.Value.ToShortDateString()
        End If

        ' The dated capitalisation item always comes last and ends in a period.
        Return text & $"- предварительный расчет капитализации повременных платежей на {dateText} г."
    End Function

    ''' <summary>
    ''' Enforcement request for a citizen debtor. It takes no date. Each item asks for certified
    ''' copies of the relevant orders.
    ''' </summary>
    Public Shared Function EnforcementProceedingsText() As String
        Return $"- сведения о возбужденных исполнительных производствах в отношении должника с указанием номера и даты исполнительного производства, а также остатка задолженности, представить заверенные копии постановлений о возбуждении исполнительного производства;" & vbNewLine & $"- список арестованного имущества, прав должника, представить заверенные копии постановлений о наложении ареста;" & vbNewLine & $"- сведения о возбужденных по заявлению должника исполнительных производствах с указанием номера, даты исполнительного производства, а также остатка задолженности, представить заверенные копии постановлений о возбуждении исполнительного производства."
    End Function

    ''' <summary>
    ''' Enforcement request for other debtors. It covers proceedings terminated under bankruptcy
    ''' rules and lifted arrests, and ends with the same item as EnforcementProceedingsText.
    ''' </summary>
    Public Shared Function TerminatedEnforcementText() As String
        Return $"- исполнительные документы по прекращенным в соответствии с Законом о банкротстве исполнительным производствам в отношении должника, а также представить заверенные копии постановлений о прекращении исполнительного производства;" & vbNewLine & $"- постановления о снятии арестов с приложением перечня ранее арестованного имущества должника, а также первичные документы по арестам дебиторской задолженности должника;" & vbNewLine & $"- сведения о возбужденных по заявлению должника исполнительных производствах с указанием номера, даты исполнительного производства, а также остатка задолженности, представить заверенные копии постановлений о возбуждении исполнительного производства."
    End Function

    ''' <summary>
    ''' Employment records request. It is the only builder whose period comes from the current clock
    ''' instead of the procedure date.
    ''' </summary>
    Public Shared Function SalaryCertificateText() As String
        ' The fixed part ends with vbNewLine so the formatted certificate item begins on a new
        ' line.
        Dim text As String = "- копии страниц трудовой книжки должника;" & vbNewLine & "- копию трудового договора, заключенного с должником;" & vbNewLine & "- сведения о порядке и сроках выплаты заработной платы должнику;" & vbNewLine
        ' The {0} slot receives only a year. The period always starts on 1 January of that year,
        ' whatever the day of the request.
        Dim template As String = "- справку о заработной плате должника по форме 2-НДФЛ за период, начиная с 01.01.{0} г. по настоящее время."
        ' Worked example: run in year Y, Date.Now.AddYears(-3).Year gives Y−3, so the period reads
        ' 01.01.(Y−3) to the present. ToString on the Integer year prints it with digits only.
        Return text & String.Format(template, Date.Now.AddYears(-3).Year.ToString())
    End Function

    ''' <summary>
    ''' Company records list selected when fullCompanyRecords is True. Reporting items here refer to
    ''' "three calendar years before the bankruptcy application" in words. Only orders, primary
    ''' accounting documents, civil contracts and cash movements take a date from FormatYearsBefore.
    ''' </summary>
    Public Shared Function CompanyRecordsFullText(procedureDate As Date?) As String
        ' Every FormatYearsBefore call here uses the −3 default offset, so all dated items share
        ' one start date or one placeholder. The account-number list inside the literal is plain
        ' text, and the final item closes the list with a period.
        Return $"- учредительные документы;" & vbNewLine & $"- свидетельство ИНН;" & vbNewLine & $"- свидетельство ОГРН;" & vbNewLine & $"- список участников (реестр акционеров), сведения о держателе реестра акционеров;" & vbNewLine & $"- документы, содержащие сведения о составе органов управления должника, а также о лицах, имеющих право давать обязательные для должника указания либо имеющих возможность иным образом определять его действия;" & vbNewLine & $"- сведения об аффилированных лицах должника;" & vbNewLine & $"- документы, подтверждающие полномочия руководителя должника;" & vbNewLine & $"- протоколы и решения собраний органов управления должника;" & vbNewLine & $"- свидетельства и (или) листы записи о внесении изменений в сведения о юридическом лице;" & vbNewLine & $"- лицензии и сертификаты, выданные должнику;" & vbNewLine & $"- сведения о наличии филиалов, представительств, дочерних и зависимых хозяйственных обществ с указанием их места нахождения, доли участия должника в их уставном капитале;" & vbNewLine & $"- выписку из Единого государственного реестра юридических лиц, сроком давности не более 1 (одного) календарного месяца, но не ранее последнего изменения, отражаемого в реестре;" & vbNewLine & $"- реквизиты расчетных и иных счетов, открытых должником в кредитных организациях;" & vbNewLine & $"- список лиц, наделенных правом первой и второй подписи на расчетных документах;" & vbNewLine & $"- приказы и распоряжения руководителя должника за период с {FormatYearsBefore(procedureDate, -3)} г. по настоящее время;" & vbNewLine & $"- сведения о выданных доверенностях в форме журнала учета выданных доверенностей;" & vbNewLine & $"- учетную политику и документы, утвердившие ее;" & vbNewLine & $"- документы первичного бухгалтерского учета за период с {FormatYearsBefore(procedureDate, -3)} г. по настоящее время;" & vbNewLine & $"- бухгалтерскую отчетность (форма № 1, 2) за три календарных года, предшествующих дате принятия заявления о признании должника банкротом;" & vbNewLine & $"- отчеты во внебюджетные фонды и органы статистики за три календарных года, предшествующих дате принятия заявления о признании должника банкротом;" & vbNewLine & $"- налоговую отчетность;" & vbNewLine & $"- расшифровку расчетов с дебиторами по статье «Расчеты с персоналом по прочим операциям»;" & vbNewLine & $"- расшифровку авансов, выданных поставщикам и подрядчикам, обоснованность авансов;" & vbNewLine & $"- расшифровку финансовых вложений;" & vbNewLine & $"- оборотно-сальдовые ведомости по всем счетам бухгалтерского учета, в т.ч. по 01, 02, 04, 08, 10, 19, 20, 26, 41, 44, 50, 51, 58, 60, 62, 63, 66, 67, 68, 69, 70, 71, 76, 90, 91;" & vbNewLine & $"- книги покупок и продаж, авансовые отчеты, кассовые книги и отчеты;" & vbNewLine & $"- список дебиторов с указанием размера дебиторской задолженности по каждому дебитору на текущую дату, а также соответствующие подтверждающие первичные бухгалтерские документы;" & vbNewLine & $"- список кредиторов с указанием размера кредиторской задолженности по каждому кредитору на текущую дату, а также соответствующие подтверждающие первичные бухгалтерские документы;" & vbNewLine & $"- справку о задолженности перед бюджетами всех уровней и внебюджетными фондами (в том числе акт сверки с налоговой инспекцией);" & vbNewLine & $"- сведения о наличии задолженности перед гражданами, перед которыми должник несет ответственность за причинение вреда жизни или здоровью, а также требований по компенсации морального вреда;" & vbNewLine & $"- сведения о наличии задолженности по выплате выходных пособий и оплате труда лиц, работающих или работавших по трудовому договору, и по выплате вознаграждений авторам результатов интеллектуальной деятельности;" & vbNewLine & $"- последние акты инвентаризации имущества и финансовых обязательств, последние инвентаризационные ведомости (в том числе акций, облигаций, ценных бумаг) по установленным формам;" & vbNewLine & $"- отчеты ревизионной комиссии о результатах финансово-хозяйственной деятельности должника за три календарных года, предшествующих дате принятия заявления о признании должника банкротом;" & vbNewLine & $"- заключения профессиональных аудиторов за три календарных года, предшествующих дате принятия заявления о признании должника банкротом;" & vbNewLine & $"- утвержденное штатное расписание, а также сведения о численности работников на текущую дату;" & vbNewLine & $"- приказы по личному составу (в т.ч. о приеме, увольнении, перемещении и т.д), трудовые договоры с работниками;" & vbNewLine & $"- сведения о материально ответственных лицах;" & vbNewLine & $"- гражданско-правовые сделки, заключенные с юридическими лицами, физическими лицами и индивидуальными предпринимателями за период с {FormatYearsBefore(procedureDate, -3)} г. по настоящее время;" & vbNewLine & $"- сведения и документы, свидетельствующие об исполнении или неисполнении должником обязательств перед контрагентами;" & vbNewLine & $"- сведения о наличии судебных споров с участием должника, решений судов, решений государственных органов в отношении должника и его руководства;" & vbNewLine & $"- список исполнительных производств, возбужденных в отношении должника, а также возбужденных по заявлению должника;" & vbNewLine & $"- полный перечень имущества должника, в том числе имущественных прав на текущую дату;" & vbNewLine & $"- документы, подтверждающие государственную регистрацию прав собственности должника на имущество и имущественные права, иные документы, подтверждающие права должника на принадлежащее ему имущество и имущественные права;" & vbNewLine & $"- сведения о наличии обременений имущества должника;" & vbNewLine & $"- сведения о наличии и степени готовности незавершенного производства, о времени и величине средств, необходимых до доведения его до готовой продукции; о размере запаса сырья и материалов, который может быть реализован без ущерба для производственного процесса;" & vbNewLine & $"- сведения о наличии и степени готовности объектов незавершенного строительства, размера средств, необходимого для завершения строительных работ;" & vbNewLine & $"- сведения об остатках денежных средств на текущую дату и о движении денежных средств за период с {FormatYearsBefore(procedureDate, -3)} г. по настоящее время;" & vbNewLine & $"- иные документы, содержащие сведения об имуществе должника, в том числе об имущественных правах, а также бухгалтерские и иные документы, не указанные в настоящем перечне, но отражающие экономическую деятельность должника за три года до введения наблюдения."
    End Function

    ''' <summary>
    ''' Company records list selected when fullCompanyRecords is False. Compared with
    ''' CompanyRecordsFullText it adds items on staff, asset safekeeping, valuation, utility
    ''' contracts and accounting databases. It also replaces the "three calendar years" wording with
    ''' periods from FormatYearsBefore.
    ''' </summary>
    Public Shared Function CompanyRecordsShortText(procedureDate As Date?) As String
        ' All dated items, including financial statements, fund reports, tax reporting, audits and
        ' the closing catch-all item, use the same three-year look-back. With no procedure date,
        ' each of them prints the same underscore placeholder.
        Return $"- учредительные документы;" & vbNewLine & $"- свидетельство ИНН;" & vbNewLine & $"- свидетельство ОГРН;" & vbNewLine & $"- список участников (реестр акционеров), сведения о держателе реестра акционеров;" & vbNewLine & $"- документы, содержащие сведения о составе органов управления должника, а также о лицах, имевших право давать обязательные для должника указания либо имевших возможность иным образом определять его действия;" & vbNewLine & $"- сведения об аффилированных лицах должника;" & vbNewLine & $"- документы, подтверждающие полномочия руководителя должника;" & vbNewLine & $"- протоколы и решения собраний органов управления должника;" & vbNewLine & $"- свидетельства и (или) листы записи о внесении изменений в сведения о юридическом лице;" & vbNewLine & $"- лицензии, сертификаты, свидетельства о членстве в СРО;" & vbNewLine & $"- сведения о принадлежащих должнику долях в уставных капиталах юридических лиц, перечень юридических лиц, где должник является учредителем (участником);" & vbNewLine & $"- перечень структурных подразделений, филиалов и представительств должника;" & vbNewLine & $"- выписку из Единого государственного реестра юридических лиц, сроком давности не более 1 (одного) календарного месяца, но не ранее последнего изменения, отражаемого в реестре;" & vbNewLine & $"- реквизиты расчетных и иных счетов, открытых должником в кредитных организациях, с указанием реквизитов банковских карт, привязанных к счетам;" & vbNewLine & $"- список лиц, наделенных правом первой и второй подписи на расчетных документах;" & vbNewLine & $"- приказы и распоряжения руководителя должника за период с {FormatYearsBefore(procedureDate, -3)} г. по настоящее время;" & vbNewLine & $"- сведения о выданных доверенностях в форме журнала учета выданных доверенностей с приложением выданных доверенностей;" & vbNewLine & $"- учетную политику и документы, утвердившие ее;" & vbNewLine & $"- базу программы 1С или ее аналога на электронных носителях (жесткие диски; компьютеры и т.п.);" & vbNewLine & $"- документы первичного бухгалтерского учета за период с {FormatYearsBefore(procedureDate, -3)} г. по настоящее время;" & vbNewLine & $"- бухгалтерскую отчетность (форма № 1, 2) за период с {FormatYearsBefore(procedureDate, -3)} г. по настоящее время;" & vbNewLine & $"- отчеты во внебюджетные фонды и органы статистики за период с {FormatYearsBefore(procedureDate, -3)} г. по настоящее время;" & vbNewLine & $"- налоговую отчетность за период с {FormatYearsBefore(procedureDate, -3)} г. по настоящее время;" & vbNewLine & $"- расшифровку расчетов с дебиторами по статье «Расчеты с персоналом по прочим операциям»;" & vbNewLine & $"- расшифровку авансов, выданных поставщикам и подрядчикам, обоснованность авансов;" & vbNewLine & $"- расшифровку финансовых вложений;" & vbNewLine & $"- оборотно-сальдовые ведомости по всем счетам бухгалтерского учета, в т.ч. по 01, 02, 04, 08, 10, 19, 20, 26, 41, 44, 50, 51, 58, 60, 62, 63, 66, 67, 68, 69, 70, 71, 76, 90, 91;" & vbNewLine & $"- книги покупок и продаж, авансовые отчеты, кассовые книги и отчеты;" & vbNewLine & $"- список дебиторов с указанием размера дебиторской задолженности по каждому дебитору на текущую дату, а также соответствующие подтверждающие первичные бухгалтерские документы;" & vbNewLine & $"- список кредиторов с указанием размера кредиторской задолженности по каждому кредитору на текущую дату, а также соответствующие подтверждающие первичные бухгалтерские документы;" & vbNewLine & $"- справку о задолженности перед бюджетами всех уровней и внебюджетными фондами (в том числе акт сверки с налоговой инспекцией);" & vbNewLine & $"- сведения о наличии задолженности перед гражданами, перед которыми должник несет ответственность за причинение вреда жизни или здоровью, а также требований по компенсации морального вреда;" & vbNewLine & $"- сведения о наличии задолженности по выплате выходных пособий и оплате труда лиц, работающих или работавших по трудовому договору, и по выплате вознаграждений авторам результатов интеллектуальной деятельности;" & vbNewLine & $"- акты инвентаризации имущества и финансовых обязательств, инвентаризационные ведомости (в том числе акций, облигаций, ценных бумаг) по установленным формам;" & vbNewLine & $"- отчеты ревизионной комиссии о результатах финансово-хозяйственной деятельности должника за период с {FormatYearsBefore(procedureDate, -3)} г. по настоящее время;" & vbNewLine & $"- заключения профессиональных аудиторов за период с {FormatYearsBefore(procedureDate, -3)} г. по настоящее время;" & vbNewLine & $"- утвержденное штатное расписание, а также сведения о численности работников на текущую дату;" & vbNewLine & $"- сведения о сотрудниках, продолжающих работу на текущий момент;" & vbNewLine & $"- заявления работников на увольнение;" & vbNewLine & $"- приказы по личному составу (в т.ч. о приеме, увольнении, перемещении и т.д), личные дела работников, трудовые договоры с работниками, табели учета рабочего времени, личные карточки работников, трудовые книжки, должностные инструкции работников, книга учета трудовых книжек, расчетные ведомости по начислению и удержанию из заработной платы, выходных пособий работников должника;" & vbNewLine & $"- документы и сведения по выдаче авансов подотчетным лицам, а также авансовые отчеты подотчетных лиц;" & vbNewLine & $"- сведения о материально ответственных лицах и лицах, ответственных за технику безопасности, пожарную безопасность с предоставлением соответствующих приказов;" & vbNewLine & $"- гражданско-правовые сделки, заключенные с юридическими лицами, физическими лицами и индивидуальными предпринимателями за период с {FormatYearsBefore(procedureDate, -3)} г. по настоящее время;" & vbNewLine & $"- все действующие на текущую дату сделки, по которым имеются обязательства по дальнейшему исполнению;" & vbNewLine & $"- сведения и документы, свидетельствующие об исполнении или неисполнении должником обязательств перед контрагентами;" & vbNewLine & $"- сведения о наличии судебных споров с участием должника, решений судов, решений государственных органов в отношении должника и его руководства;" & vbNewLine & $"- список исполнительных производств, возбужденных в отношении должника, а также возбужденных по заявлению должника;" & vbNewLine & $"- полный перечень имущества должника, в том числе имущественных прав на текущую дату;" & vbNewLine & $"- документы, подтверждающие государственную регистрацию прав собственности должника на имущество и имущественные права, иные документы, подтверждающие права должника на принадлежащее ему имущество и имущественные права;" & vbNewLine & $"- сведения о наличии обременений имущества должника;" & vbNewLine & $"- сведения о наличии и степени готовности незавершенного производства, о времени и величине средств, необходимых до доведения его до готовой продукции; о размере запаса сырья и материалов, который может быть реализован без ущерба для производственного процесса;" & vbNewLine & $"- сведения о наличии и степени готовности объектов незавершенного строительства, размера средств, необходимого для завершения строительных работ;" & vbNewLine & $"- сведения об остатках денежных средств на текущую дату и о движении денежных средств за период с {FormatYearsBefore(procedureDate, -3)} г. по настоящее время;" & vbNewLine & $"- заключения об оценке имущества должника;" & vbNewLine & $"- сведения о наличии имущества хранение которого предусматривает соблюдение определенных условий;" & vbNewLine & $"- сведения о мерах, предпринятых для обеспечения сохранности имущества должника, включая сведения о порядке и режиме осуществления охраны имущества должника;" & vbNewLine & $"- сведения о лицах, осуществляющих охрану принадлежащего должнику имущества с приложением копий договоров, заключенных с указанными лицами;" & vbNewLine & $"- сведения о договорах, заключенных с ресурсоснабжающими организациями, сведения о наличии задолженности по указанным договорам;" & vbNewLine & $"- иные документы и сведения, содержащие сведения об имуществе должника, в том числе об имущественных правах, а также бухгалтерские и иные документы, не указанные в настоящем перечне, но отражающие экономическую деятельность должника за период, начиная с {FormatYearsBefore(procedureDate, -3)} г. по настоящее время."
    End Function

End Class
End Namespace
