' Builds the Russian text of an auction notice's "subject of the auction" paragraph and returns it
' appended to the text passed in. The lots, electronic platform and date sections come from a
' late-bound dictionary. Any value that is absent or empty becomes an underscore blank, and a
' Nothing dictionary yields a fully blank two-lot template. The deposit and auction-step sections
' collapse to one phrase when every lot shares the same unit and amount, and otherwise list each
' lot. The inspection-address section prefers a lot's inspection procedure, then its exact
' address, then a blank or the bankrupt's address abbreviation, chosen by the group of the first
' estate object.
Imports OBVEVO.Data

Partial Public MustInherit Class BaseGenerator

#Region "Private methods"

    ''' <summary>
    ''' dict is typed Object, so ContainsKey, its indexer and Length on the lots are resolved at run
    ''' time. Each lot must be a Dictionary(Of String, Object) that holds every key read below with
    ''' a non-Nothing value, because Equals is called on those values directly.
    ''' </summary>
    Private Function GetTextOfTradeSubject(dict As Object, desce As String, abbreviationOfBanruptAddress As String, manager As ManagerProcedureDS.ManagerProcedureRow) As String

        ' The manager title is computed once, before the branch on dict. Both the filled and the
        ' blank closing sentences insert it as the party that sends the winner the contract offer.
        Dim cont As String = OBVEVO.Data.ManagerProcedure.Controllers.ManagerTitleController.GetTitle(manager, Domain.Declension.Padezh.Nominative, False, False, True)
#Region "Опосиание"
        ' The label is appended on both paths, so the text always opens with it whether or not
        ' dict is Nothing.
        desce += "Предмет торгов: "

        If dict IsNot Nothing Then
            ' Each optional section resolves to Nothing when its key is absent, and the later
            ' checks treat that like an empty value. A present value of another type makes CType
            ' throw rather than fall back to blanks.
            Dim start_bids As Dictionary(Of String, Object) = CType(If(dict.ContainsKey("Начало_приёма_заявок"), dict("Начало_приёма_заявок"), Nothing), Dictionary(Of String, Object))
            Dim finish_bids As Dictionary(Of String, Object) = CType(If(dict.ContainsKey("Окончание_приёма_заявок"), dict("Окончание_приёма_заявок"), Nothing), Dictionary(Of String, Object))
            Dim start_tor As Dictionary(Of String, Object) = CType(If(dict.ContainsKey("Начало_торгов"), dict("Начало_торгов"), Nothing), Dictionary(Of String, Object))
            Dim etp_dict As Dictionary(Of String, Object) = CType(If(dict.ContainsKey("ЭТП"), dict("ЭТП"), Nothing), Dictionary(Of String, Object))

            ' Unlike the four sections above, "Лоты" is read without a ContainsKey check, so dict
            ' must contain it. It must also expose Length and an integer indexer, such as an array
            ' whose elements are lot dictionaries.
            Dim lots As Object = dict("Лоты")
            Dim datet As String
            Dim timet As String
            Dim datet_tor As String
            Dim timet_tor As String
            Dim datet_bids As String
            Dim timet_bids As String
            ' Lots are numbered from 1 and separated by "; ", with no separator after the last
            ' one. For example, two lots named A (price 100) and B (empty price) give "лот № 1: A,
            ' начальная цена продажи: 100 руб.; лот № 2: B, начальная цена продажи: ________
            ' руб.".
            For i As Integer = 0 To lots.Length - 1
                Dim lot As Dictionary(Of String, Object) = lots(i)
                desce += String.Format("лот № {0}: {1}", i + 1, lot("Наименование"))
                desce += ", начальная цена продажи: "
                ' Only an exactly empty string counts as missing. Any other value, including
                ' whitespace or a number, is formatted as it is, followed by "руб.".
                If (lot("Начальная_цена").Equals(String.Empty)) Then
                    desce += "________ руб."
                Else
                    desce += String.Format("{0} руб.", lot("Начальная_цена"))
                End If

                If (i < (lots.Length - 1)) Then
                    desce += "; "
                Else
                    desce += "" & ""
                End If
            Next

            ' An empty lot array leaves the loop above silent, so the same two-lot blank listing
            ' used by the Nothing-dict branch is written instead.
            If (lots.Length = 0) Then
                desce += "лот № 1: _________, начальная цена продажи: _____________ руб.; лот № 2: ___________, начальная цена продажи: _____________ руб."
            End If

            ' The platform sentence needs both "operator" and "url" keys. If either key is absent,
            ' the whole sentence falls to the blank form in the Else branch. Otherwise the four
            ' cases below blank out each empty field independently.
            If (etp_dict IsNot Nothing AndAlso etp_dict.ContainsKey("operator") AndAlso etp_dict.ContainsKey("url")) Then
                If (etp_dict("operator").Equals(String.Empty) AndAlso etp_dict("url").Equals(String.Empty)) Then
                    desce += " Аукцион проводится на электронной площадке _________, размещенной в сети Интернет по адресу: ___________. "
                ElseIf (etp_dict("operator").Equals(String.Empty)) Then
                    desce += String.Format(" Аукцион проводится на электронной площадке ___________, размещенной в сети Интернет по адресу: {0}. ", etp_dict("url"))
                ElseIf (etp_dict("url").Equals(String.Empty)) Then
                    desce += String.Format(" Аукцион проводится на электронной площадке {0}, размещенной в сети Интернет по адресу: _________. ", etp_dict("operator"))
                Else
                    desce += String.Format(" Аукцион проводится на электронной площадке {0}, размещенной в сети Интернет по адресу: {1}. ", etp_dict("operator"), etp_dict("url"))
                End If
            Else
                desce += " Аукцион проводится на электронной площадке _________, размещенной в сети Интернет по адресу ___________. "
            End If

            ' Each date and time starts as a placeholder and is replaced only when its section
            ' exists, has the key and holds a non-empty value. That way a partially filled section
            ' still produces a complete sentence.
            datet = "__.__._____"
            If (start_tor IsNot Nothing AndAlso start_tor.ContainsKey("дата") AndAlso Not (start_tor("дата").Equals(String.Empty))) Then
                datet = start_tor("дата")
            End If
            timet = "__:__"
            If (start_tor IsNot Nothing AndAlso start_tor.ContainsKey("время") AndAlso Not (start_tor("время").Equals(String.Empty))) Then
                timet = start_tor("время")
            End If
            ' This sentence takes its values from the "Начало_торгов" section, while the reception
            ' sentence below takes both of its pairs from the two bid sections.
            desce += String.Format("Дата и время начала представления предложений о цене: {0} в {1} (здесь и далее по тексту – время московское). ", datet, timet)
            desce += "Заявка на участие в торгах направляется с помощью программно-аппаратных средств сайта электронной площадки, в форме электронного сообщения, подписанного квалифицированной электронной подписью заявителя. "
            ' Despite their suffixes, datet_tor and timet_tor hold the start of bid reception,
            ' read from start_bids. datet_bids and timet_bids below hold its end, read from
            ' finish_bids.
            datet_tor = "__.__._____"
            If (start_bids IsNot Nothing AndAlso start_bids.ContainsKey("дата") AndAlso Not (start_bids("дата").Equals(String.Empty))) Then
                datet_tor = start_bids("дата")
            End If
            timet_tor = "__:__"
            If (start_bids IsNot Nothing AndAlso start_bids.ContainsKey("время") AndAlso Not (start_bids("время").Equals(String.Empty))) Then
                timet_tor = start_bids("время")
            End If

            datet_bids = "__.__._____"
            If (finish_bids IsNot Nothing AndAlso finish_bids.ContainsKey("дата") AndAlso Not (finish_bids("дата").Equals(String.Empty))) Then
                datet_bids = finish_bids("дата")
            End If
            timet_bids = "__:__"
            If (finish_bids IsNot Nothing AndAlso finish_bids.ContainsKey("время") AndAlso Not (finish_bids("время").Equals(String.Empty))) Then
                timet_bids = finish_bids("время")
            End If

            ' The four placeholders are filled in order: reception start date and time, then
            ' reception end date and time.
            desce += String.Format("Дата и время приема заявок на участие в торгах: начало {0} в {1}, окончание {2} в {3}.", datet_tor, timet_tor, datet_bids, timet_bids)
            desce += " Заявка на участие в торгах составляется в произвольной форме на русском языке и должна содержать следующие сведения: 1) наименование, организационно-правовую форму, место нахождения, почтовый адрес заявителя (для юридического лица), фамилию, имя, отчество, паспортные данные, сведения о месте жительства заявителя (для физического лица); 2) номер контактного телефона, адрес электронной почты заявителя; 3) сведения о наличии или об отсутствии заинтересованности заявителя по отношению к должнику, кредиторам, арбитражному управляющему и о характере этой заинтересованности, сведения об участии в капитале заявителя арбитражного управляющего, а также саморегулируемой организации арбитражных управляющих, членом или руководителем которой является арбитражный управляющий. "
            ' With exactly one lot, its deposit is stated directly. An empty amount always prints
            ' the percent blank. A non-empty amount is read as a percent only when the unit is
            ' exactly "%", and otherwise as roubles.
            If lots.Length = 1 Then
                desce += "В целях участия в торгах заявитель должен перечислить задаток в размере "
                Dim receiver_numberis As Dictionary(Of String, Object) = lots(0)
                If (receiver_numberis("Размер_задатка").Equals(String.Empty)) Then
                    desce += "_____ % начальной цены продажи лота "
                Else
                    If (receiver_numberis("Размер_задатка_ед").Equals("%")) Then
                        desce += String.Format("{0} % начальной цены продажи лота ", receiver_numberis("Размер_задатка"))
                    Else
                        desce += String.Format("{0} руб. ", receiver_numberis("Размер_задатка"))
                    End If
                End If
                desce += "по следующим реквизитам: ____. "
            Else
                ' The two flags start False and can only end True if the loop compares at least
                ' one pair and finds no mismatch. For example, units "%","%","%" with amounts
                ' "10","10","5" set both flags at j=1, then clear one_in_zad at j=2 and exit, so
                ' the per-lot listing is used.
                Dim one_name_zadat As Boolean = False
                Dim one_in_zad As Boolean = False
                ' For zero lots this is Nothing and the loop does not run. The flags stay False,
                ' and the per-lot branch below also loops zero times, leaving "задаток:" followed
                ' directly by the requisites phrase.
                Dim reardy_one_name_zad As Dictionary(Of String, Object) = If(lots.Length > 0, lots(0), Nothing)
                For j As Integer = 1 To lots.Length - 1
                    Dim reardy_secand_name_zad As Dictionary(Of String, Object) = lots(j)
                    ' Every later lot is compared only with the first lot, unit first and then
                    ' amount. The loop exits on the first difference, so a True pair of flags
                    ' means all lots agree.
                    If reardy_secand_name_zad("Размер_задатка_ед").Equals(reardy_one_name_zad("Размер_задатка_ед")) Then
                        one_name_zadat = True
                        If reardy_secand_name_zad("Размер_задатка").Equals(reardy_one_name_zad("Размер_задатка")) Then
                            one_in_zad = True
                        Else
                            one_in_zad = False
                            Exit For
                        End If
                    Else
                        one_name_zadat = False
                        Exit For
                    End If

                Next

                ' One shared phrase for all lots. Unlike the single-lot path, an empty shared
                ' amount prints "___" and is still followed by the unit wording chosen from the
                ' first lot's unit.
                If one_name_zadat = True AndAlso one_in_zad = True Then
                    desce += "В целях участия в торгах заявитель должен перечислить задаток в размере "
                    If (reardy_one_name_zad("Размер_задатка").Equals(String.Empty)) Then
                        desce += "___"
                    Else
                        desce += reardy_one_name_zad("Размер_задатка")
                    End If
                    If (reardy_one_name_zad("Размер_задатка_ед").Equals("%")) Then
                        desce += " % начальной цены продажи лота"
                    Else
                        desce += " руб."
                    End If

                    desce += " по следующим реквизитам: ____. "

                Else
                    ' The lots differ in unit or amount, or there are none. Each lot gets its own
                    ' "лот № N: в размере ..." clause, separated by commas.
                    desce += "В целях участия в торгах заявитель должен перечислить задаток: "
                    For t As Integer = 0 To lots.Length - 1
                        Dim receiver_zadat As Dictionary(Of String, Object) = lots(t)

                        ' An empty amount is always shown as a percent blank, whatever the lot's
                        ' unit says.
                        If (receiver_zadat("Размер_задатка").Equals(String.Empty)) Then
                            desce += String.Format("лот № {0}: в размере {1} % начальной цены продажи лота", t + 1, "_____")
                        Else
                            If (receiver_zadat("Размер_задатка_ед").Equals("%")) Then
                                desce += String.Format("лот № {0}: в размере {1} % начальной цены продажи лота", t + 1, receiver_zadat("Размер_задатка"))
                            Else
                                desce += String.Format("лот № {0}: в размере {1} руб.", t + 1, receiver_zadat("Размер_задатка"))
                            End If
                        End If

                        If (t < (lots.Length - 1)) Then
                            desce += ", "
                        End If
                    Next
                    desce += " по следующим реквизитам: ________. "
                End If
            End If
            ' The auction-step section repeats the deposit logic: direct wording for one lot, one
            ' shared phrase when all lots agree, otherwise a comma-separated per-lot list.
            desce += "Задаток должен поступить на указанный счет не позднее даты составления протокола об определении участников торгов. Торги проводятся путем повышения начальной цены продажи имущества на «шаг аукциона», который составляет: "

            ' For one lot, an empty step prints a percent blank. A filled step prints a percent
            ' when the unit is "%" and roubles otherwise.
            If lots.Length = 1 Then
                Dim receiver_shag As Dictionary(Of String, Object) = lots(0)
                If (receiver_shag("Шаг_аукциона").Equals(String.Empty)) Then
                    desce += " _____ % от начальной цены лота."
                Else
                    If (receiver_shag("Шаг_аукциона_ед").Equals("%")) Then
                        desce += String.Format(" {0} % от начальной цены лота", receiver_shag("Шаг_аукциона"))
                    Else
                        desce += String.Format(" {0} руб.", receiver_shag("Шаг_аукциона"))
                    End If
                End If
            Else

                ' This uniformity check works the same way as the deposit check, on
                ' "Шаг_аукциона_ед" and "Шаг_аукциона". Zero lots leave both flags False and
                ' produce no step text at all.
                Dim one_name_shag As Boolean = False
                Dim one_in_shag As Boolean = False
                Dim reardy_one_name_shag As Dictionary(Of String, Object) = If(lots.Length > 0, lots(0), Nothing)
                For j As Integer = 1 To lots.Length - 1
                    Dim reardy_secand_name_shag As Dictionary(Of String, Object) = lots(j)
                    If reardy_secand_name_shag("Шаг_аукциона_ед").Equals(reardy_one_name_shag("Шаг_аукциона_ед")) Then
                        one_name_shag = True
                        If reardy_secand_name_shag("Шаг_аукциона").Equals(reardy_one_name_shag("Шаг_аукциона")) Then
                            one_in_shag = True
                        Else
                            one_in_shag = False
                            Exit For
                        End If
                    Else
                        one_name_shag = False
                        Exit For
                    End If

                Next

                ' The shared step is taken from the first lot, since the loop proved every other
                ' lot matches it.
                If one_name_shag = True AndAlso one_in_shag = True Then
                    If (reardy_one_name_shag("Шаг_аукциона").Equals(String.Empty)) Then
                        desce += "___"
                    Else
                        desce += reardy_one_name_shag("Шаг_аукциона")
                    End If
                    If (reardy_one_name_shag("Шаг_аукциона_ед").Equals("%")) Then
                        desce += " % от начальной цены лота."
                    Else
                        desce += " руб."
                    End If
                Else
                    ' Per-lot step clauses are separated by commas, with none after the last lot.
                    For i As Integer = 0 To lots.Length - 1
                        Dim lot As Dictionary(Of String, Object) = lots(i)
                        If (lot("Шаг_аукциона").Equals(String.Empty)) Then
                            desce += String.Format("лот № {0}: _____ % от начальной цены лота", i + 1)
                        Else
                            If (lot("Шаг_аукциона_ед").Equals("%")) Then
                                desce += String.Format("лот № {0}: {1} % от начальной цены лота", i + 1, lot("Шаг_аукциона"))
                            Else
                                desce += String.Format("лот № {0}: {1} руб.", i + 1, lot("Шаг_аукциона"))
                            End If
                        End If

                        If (i < (lots.Length - 1)) Then
                            desce += ", "
                        End If
                    Next
                End If
            End If


            ' The closing procedure text is fixed apart from the manager title, which appears as
            ' the subject of the sentence about sending the contract offer.
            desce += " Победителем аукциона признается участник торгов, предложивший наиболее высокую цену. Результаты торгов будут подведены в день окончания торгов на электронной площадке. Решение организатора торгов об определении победителя торгов оформляется протоколом о результатах проведения торгов. В течение 5 дней с даты утверждения протокола " + cont + " направляет победителю торгов предложение заключить договор купли-продажи имущества с приложением проекта данного договора в соответствии с представленным победителем торгов предложением о цене имущества. Договор купли-продажи имущества должен быть заключен в течение пяти дней с даты получения победителем торгов предложения о заключении данного договора. Победитель торгов перечисляет денежные средства в оплату приобретенного имущества в течение 30 дней со дня подписания договора купли-продажи имущества по следующим реквизитам: _______."

            ' With one lot, the inspection text is chosen in priority order. A non-empty
            ' "Порядок_ознакомления" is used verbatim, then a non-empty "Точный_адрес". Failing
            ' both, the first estate object's group decides between a blank line and the
            ' bankrupt's address abbreviation.
            If lots.Length = 1 Then
                desce += " С имуществом, являющимся предметом торгов, можно ознакомиться по адресу "
                Dim receiver_lot As Dictionary(Of String, Object) = lots(0)
                If Not (receiver_lot("Порядок_ознакомления").Equals(String.Empty)) Then
                    desce += receiver_lot("Порядок_ознакомления")
                Else
                    If receiver_lot("Точный_адрес").Equals(String.Empty) Then
                        Dim obj_konk = receiver_lot("Объект_конкурсной_массы")
                        ' obj_konk is untyped, so Length is resolved at run time. Only the first
                        ' estate object is inspected, and a missing or empty list falls back to
                        ' the abbreviation.
                        If obj_konk IsNot Nothing AndAlso obj_konk.Length > 0 Then
                            Dim lot_en As Dictionary(Of String, Object) = obj_konk(0)
                            ' Group names are compared exactly against these four literal strings.
                            ' A match prints a blank line to be filled in by hand, instead of the
                            ' bankrupt's address abbreviation.
                            If lot_en("Группа").Equals("Земельный участок") OrElse lot_en("Группа").Equals("Здания") OrElse lot_en("Группа").Equals("Сооружния") OrElse lot_en("Группа").Equals("Изолированное помещение") Then
                                desce += "_____________________"
                            Else
                                desce += abbreviationOfBanruptAddress
                            End If
                        Else
                            desce += abbreviationOfBanruptAddress
                        End If
                    Else
                        desce += receiver_lot("Точный_адрес")
                    End If
                End If
            Else
                ' Only "Точный_адрес" is compared across lots. When all addresses match the first
                ' lot's, that lot's inspection procedure, address and estate objects speak for
                ' every lot.
                Dim result As Boolean = False
                Dim reardy As Dictionary(Of String, Object) = If(lots.Length > 0, lots(0), Nothing)
                For t As Integer = 1 To lots.Length - 1
                    ' Each element is cast here because lots is untyped. A non-dictionary element
                    ' would make CType throw.
                    If CType(lots(t), Dictionary(Of String, Object))("Точный_адрес").Equals(reardy("Точный_адрес")) Then
                        result = True
                    Else
                        result = False
                        Exit For
                    End If
                Next

                ' result stays False for zero lots, because the loop never sets it, so that case
                ' goes to the per-lot listing, which then writes nothing between its opening words
                ' and the closing phrase.
                If result Then
                    desce += " С имуществом, являющимся предметом торгов, можно ознакомиться по адресу "

                    If Not (reardy("Порядок_ознакомления").Equals(String.Empty)) Then
                        desce += reardy("Порядок_ознакомления")
                    Else
                        If reardy("Точный_адрес").Equals(String.Empty) Then
                            Dim obj_konk = reardy("Объект_конкурсной_массы")
                            If obj_konk IsNot Nothing AndAlso obj_konk.Length > 0 Then
                                Dim lot_en As Dictionary(Of String, Object) = obj_konk(0)
                                If lot_en("Группа").Equals("Земельный участок") OrElse lot_en("Группа").Equals("Здания") OrElse lot_en("Группа").Equals("Сооружния") OrElse lot_en("Группа").Equals("Изолированное помещение") Then
                                    desce += "_____________________"
                                Else
                                    desce += abbreviationOfBanruptAddress
                                End If
                            Else
                                desce += abbreviationOfBanruptAddress
                            End If
                        Else
                            desce += reardy("Точный_адрес")
                        End If
                    End If
                Else
                    ' Addresses differ between lots, so each lot gets its own "по лоту № N"
                    ' clause. The same priority applies per lot: inspection procedure, then exact
                    ' address, then a blank or the abbreviation.
                    desce += " С имуществом "
                    For i As Integer = 0 To lots.Length - 1
                        Dim lot As Dictionary(Of String, Object) = lots(i)
                        If Not (lot("Порядок_ознакомления").Equals(String.Empty)) Then
                            desce += String.Format("по лоту № {0} можно познакомиться {1}", i + 1, lot("Порядок_ознакомления"))
                        Else
                            If lot("Точный_адрес").Equals(String.Empty) Then
                                Dim obj_konk = lot("Объект_конкурсной_массы")
                                ' Per lot, the first estate object again decides between a blank
                                ' line and the bankrupt's address abbreviation, and an absent or
                                ' empty object list means the abbreviation.
                                If obj_konk IsNot Nothing AndAlso obj_konk.Length > 0 Then
                                    Dim lot_en As Dictionary(Of String, Object) = obj_konk(0)
                                    If lot_en("Группа").Equals("Земельный участок") OrElse lot_en("Группа").Equals("Здания") OrElse lot_en("Группа").Equals("Сооружния") OrElse lot_en("Группа").Equals("Изолированное помещение") Then
                                        desce += String.Format("по лоту № {0} можно познакомиться по адресу: _____________________", i + 1)
                                    Else
                                        desce += String.Format("по лоту № {0} можно познакомиться по адресу: {1}", i + 1, abbreviationOfBanruptAddress)
                                    End If
                                Else
                                    desce += String.Format("по лоту № {0} можно познакомиться по адресу: {1}", i + 1, abbreviationOfBanruptAddress)
                                End If
                            Else
                                desce += String.Format("по лоту № {0} можно познакомиться по адресу: {1}", i + 1, lot("Точный_адрес"))
                            End If
                        End If

                        If (i < (lots.Length - 1)) Then
                            desce += ", "
                        End If
                    Next

                End If
            End If
            ' This suffix closes the inspection sentence in every branch of the filled path,
            ' including the per-lot and zero-lot cases.
            desce += " по предварительной записи у организатора торгов."
        Else
            ' With no dict, the whole notice is written as a fixed template with underscore
            ' blanks. The only varying value is the manager title in the closing sentence.
            desce += "лот № 1: ___________, начальная цена продажи: _____________ руб.; лот № 2: ___________, начальная цена продажи: _____________ руб."
            desce += " Аукцион проводится на электронной площадке _____________, размещенной в сети Интернет по адресу: _____________. "
            desce += "Дата и время начала представления предложений о цене: __.__._____ г. в __:__ (здесь и далее по тексту – время московское).  "
            desce += "Заявка на участие в торгах направляется с помощью программно-аппаратных средств сайта электронной площадки, в форме электронного сообщения, подписанного квалифицированной электронной подписью заявителя. "
            desce += "Дата и время приема заявок на участие в торгах: начало __.__._____ г. в __:__, окончание __.__._____ г. в __:__. "
            desce += "Заявка на участие в торгах составляется в произвольной форме на русском языке и должна содержать следующие сведения: 1) наименование, организационно-правовую форму, место нахождения, почтовый адрес заявителя (для юридического лица), фамилию, имя, отчество, паспортные данные, сведения о месте жительства заявителя (для физического лица); 2) номер контактного телефона, адрес электронной почты заявителя; 3) сведения о наличии или об отсутствии заинтересованности заявителя по отношению к должнику, кредиторам, арбитражному управляющему и о характере этой заинтересованности, сведения об участии в капитале заявителя арбитражного управляющего, а также саморегулируемой организации арбитражных управляющих, членом или руководителем которой является арбитражный управляющий. "
            desce += "В целях участия в торгах заявитель должен перечислить задаток в размере _____ % начальной цены продажи лота по следующим реквизитам: ________. "
            desce += "Задаток должен поступить на указанный счет не позднее даты составления протокола об определении участников торгов. Торги проводятся путем повышения начальной цены продажи имущества на «шаг аукциона», который составляет ______ % от начальной цены продажи лота. "
            desce += "Победителем аукциона признается участник торгов, предложивший наиболее высокую цену. Результаты торгов будут подведены в день окончания торгов на электронной площадке. Решение организатора торгов об определении победителя торгов оформляется протоколом о результатах проведения торгов. В течение 5 дней с даты утверждения протокола " + cont + " направляет победителю торгов предложение заключить договор купли-продажи имущества с приложением проекта данного договора в соответствии с представленным победителем торгов предложением о цене имущества. Договор купли-продажи имущества должен быть заключен в течение пяти дней с даты получения победителем торгов предложения о заключении данного договора. Победитель торгов перечисляет денежные средства в оплату приобретенного имущества в течение 30 дней со дня подписания договора купли-продажи имущества по следующим реквизитам: _______. С имуществом, являющимся предметом торгов, можно ознакомиться по адресу __________ по предварительной записи у организатора торгов."

        End If
#End Region
        ' desce is a ByVal String, so the appends above reassign only the local copy. Callers must
        ' use the returned value, which is the text passed in followed by the generated paragraph.
        Return desce
    End Function


#End Region


End Class
