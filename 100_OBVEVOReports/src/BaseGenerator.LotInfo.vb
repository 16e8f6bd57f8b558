' Builds the Russian "Предмет торгов" paragraph of an auction notice by appending text to a
' caller-supplied string and returning the result. GetLotInfo reads a late-bound lot_components
' map whose keys hold the application window, the bidding start, the electronic platform and an
' array of per-lot dictionaries. Sections are appended in a fixed order: lots with start prices,
' platform, bidding start, application window, application requirements, deposit, auction step,
' closing terms and viewing address. A missing or empty value becomes a run of underscores, and a
' Nothing lot_components appends a fully blank template instead. With several lots, deposit, step
' and viewing address are written once when every lot agrees with the first lot, and listed per
' lot otherwise.
Partial Public MustInherit Class BaseGenerator

    <Obsolete("Use GetLotInfo2(...)")>
    Private Function GetLotInfo(ByVal lot_components As Object, ByVal pre_sales_info As String, default_addr As String) As String

        ' The caller's text is kept as a prefix, and everything below is appended after this
        ' heading.
        pre_sales_info &= "Предмет торгов: "
        ' When lot_components is Nothing, the Else branch appends a fixed template with every
        ' value left blank.
        If lot_components IsNot Nothing Then
            ' The three schedule entries and ЭТП are optional and become Nothing when absent. The
            ' code then blanks them. b_t_auction holds the application-start entry and feeds the
            ' application dates at 61–67. d_a_auction holds Начало_торгов and feeds the
            ' bidding-start date at 51–57.
            Dim b_t_auction As Dictionary(Of String, Object) = If(lot_components.ContainsKey("Начало_приёма_заявок"), lot_components("Начало_приёма_заявок"), Nothing)
            Dim e_t_auction As Dictionary(Of String, Object) = If(lot_components.ContainsKey("Окончание_приёма_заявок"), lot_components("Окончание_приёма_заявок"), Nothing)
            Dim d_a_auction As Dictionary(Of String, Object) = If(lot_components.ContainsKey("Начало_торгов"), lot_components("Начало_торгов"), Nothing)
            Dim etp As Dictionary(Of String, Object) = If(lot_components.ContainsKey("ЭТП"), lot_components("ЭТП"), Nothing)
            ' "Лоты" is read without a ContainsKey check, so it must be present. Length and
            ' indexing are late-bound, and each element is cast to Dictionary(Of String, Object).
            ' Each lot is indexed directly by its keys, so every key used below must exist and
            ' hold a non-Nothing value before .Equals is called on it.
            Dim lots = lot_components("Лоты")
            ' Two lots named A and B priced 100 and 200 produce "лот № 1: A, начальная цена
            ' продажи: 100 руб.; лот № 2: B, начальная цена продажи: 200 руб.".
            For i As Integer = 0 To lots.Length - 1
                Dim lot As Dictionary(Of String, Object) = lots(i)
                pre_sales_info &= String.Format("лот № {0}: {1}", i + 1, lot("Наименование"))
                pre_sales_info &= ", начальная цена продажи: "
                ' Only an empty string gives the blank. Any other value, including whitespace, is
                ' inserted as-is.
                If lot("Начальная_цена").Equals(String.Empty) Then
                    pre_sales_info &= "________ руб."
                Else
                    pre_sales_info &= String.Format("{0} руб.", lot("Начальная_цена"))
                End If


                ' The "; " separator goes only between lots, so nothing follows the last one.
                If i < lots.Length - 1 Then
                    pre_sales_info &= "; "
                Else
                    pre_sales_info &= If("", "")
                End If
            Next

            ' An empty lot array still prints a two-lot placeholder so the notice keeps its shape.
            If lots.Length = 0 Then
                pre_sales_info &= "лот № 1: _________, начальная цена продажи: _____________ руб.; лот № 2: ___________, начальная цена продажи: _____________ руб."
            End If
            'Если место проведения аукциона известно:
            If etp IsNot Nothing AndAlso etp.ContainsKey("operator") AndAlso etp.ContainsKey("url") Then
                ' The operator name and the URL are blanked independently, which gives four
                ' possible wordings.
                If etp("operator").Equals(String.Empty) AndAlso etp("url").Equals(String.Empty) Then
                    pre_sales_info &= " Аукцион проводится на электронной площадке _________, размещенной в сети Интернет по адресу: ___________. "
                ElseIf etp("operator").Equals(String.Empty) Then
                    pre_sales_info &= String.Format(" Аукцион проводится на электронной площадке ___________, размещенной в сети Интернет по адресу: {0}. ", etp("url"))
                ElseIf etp("url").Equals(String.Empty) Then
                    pre_sales_info &= String.Format(" Аукцион проводится на электронной площадке {0}, размещенной в сети Интернет по адресу: _________. ", etp("operator"))
                Else
                    pre_sales_info &= String.Format(" Аукцион проводится на электронной площадке {0}, размещенной в сети Интернет по адресу: {1}. ", etp("operator"), etp("url"))
                End If
            Else
                'Если место проведения аукциона не известно:
                pre_sales_info &= " Аукцион проводится на электронной площадке _________, размещенной в сети Интернет по адресу ___________. "
            End If

            ' Each date or time falls back to its underscore placeholder when the dictionary, its
            ' key, or its value is missing or empty. Present values are inserted without
            ' reformatting.
            Dim b_t_auction_date = "__.__._____"
            If d_a_auction IsNot Nothing AndAlso d_a_auction.ContainsKey("дата") AndAlso Not d_a_auction("дата").Equals(String.Empty) Then
                b_t_auction_date = d_a_auction("дата")
            End If
            Dim b_t_auction_time = "__:__"
            If d_a_auction IsNot Nothing AndAlso d_a_auction.ContainsKey("время") AndAlso Not d_a_auction("время").Equals(String.Empty) Then
                b_t_auction_time = d_a_auction("время")
            End If
            pre_sales_info &= String.Format("Дата и время начала представления предложений о цене: {0} в {1} (здесь и далее по тексту – время московское). ", b_t_auction_date, b_t_auction_time)
            pre_sales_info &= "Заявка на участие в торгах направляется с помощью программно-аппаратных средств сайта электронной площадки, в форме электронного сообщения, подписанного квалифицированной электронной подписью заявителя. "
            ' The application window is taken from the start and end application entries, each
            ' part defaulting separately.
            Dim b_t_application_date = "__.__._____"
            If b_t_auction IsNot Nothing AndAlso b_t_auction.ContainsKey("дата") AndAlso Not b_t_auction("дата").Equals(String.Empty) Then
                b_t_application_date = b_t_auction("дата")
            End If
            Dim b_t_application_time = "__:__"
            If b_t_auction IsNot Nothing AndAlso b_t_auction.ContainsKey("время") AndAlso Not b_t_auction("время").Equals(String.Empty) Then
                b_t_application_time = b_t_auction("время")
            End If

            Dim e_t_application_date = "__.__._____"
            If e_t_auction IsNot Nothing AndAlso e_t_auction.ContainsKey("дата") AndAlso Not e_t_auction("дата").Equals(String.Empty) Then
                e_t_application_date = e_t_auction("дата")
            End If
            Dim e_t_application_time = "__:__"
            If e_t_auction IsNot Nothing AndAlso e_t_auction.ContainsKey("время") AndAlso Not e_t_auction("время").Equals(String.Empty) Then
                e_t_application_time = e_t_auction("время")
            End If

            pre_sales_info &= String.Format("Дата и время приема заявок на участие в торгах: начало {0} в {1}, окончание {2} в {3}.", b_t_application_date, b_t_application_time, e_t_application_date, e_t_application_time)

            pre_sales_info &= " Заявка на участие в торгах составляется в произвольной форме на русском языке и должна содержать следующие сведения: " &
                "1) наименование, организационно-правовую форму, место нахождения, почтовый адрес заявителя (для юридического лица), фамилию, имя, отчество, паспортные данные, сведения о месте жительства заявителя (для физического лица); " &
                "2) номер контактного телефона, адрес электронной почты заявителя; " &
                "3) сведения о наличии или об отсутствии заинтересованности заявителя по отношению к должнику, кредиторам, арбитражному управляющему и о характере этой заинтересованности, сведения об участии в капитале заявителя арбитражного управляющего, а также саморегулируемой организации арбитражных управляющих, членом или руководителем которой является арбитражный управляющий. "

            ' A single lot states its own deposit directly. Any other count, including zero, goes
            ' through the agreement check below.
            If (lots.Length = 1) Then
                pre_sales_info &= "В целях участия в торгах заявитель должен перечислить задаток в размере "

                Dim lot As Dictionary(Of String, Object) = lots(0)
                ' An empty amount is always shown as a percent placeholder, whatever the unit. Any
                ' unit other than "%" is written as rubles.
                If lot("Размер_задатка").Equals(String.Empty) Then
                    pre_sales_info &= "_____ % начальной цены продажи лота "
                ElseIf lot("Размер_задатка_ед").Equals("%") Then
                    pre_sales_info &= String.Format("{0} % начальной цены продажи лота ", lot("Размер_задатка"))
                Else
                    pre_sales_info &= String.Format("{0} руб. ", lot("Размер_задатка"))
                End If
                pre_sales_info &= "по следующим реквизитам: ____. "
            Else
                ' Both flags become True only if every lot from index 1 matches lot 0 in unit and
                ' value, because any mismatch exits with a flag False. For lots (10 %), (10 %), (5
                ' %), the third lot sets the value flag False and the per-lot list is used. With
                ' zero lots the loop never runs, lot_0 stays Nothing, and the per-lot branch
                ' appends an empty list.
                Dim is_same_value_for_all = False
                Dim is_same_unit_for_all = False

                Dim lot_0 As Dictionary(Of String, Object) = If(lots.Length > 0, lots(0), Nothing)
                For i As Integer = 1 To lots.Length - 1
                    Dim lot_i As Dictionary(Of String, Object) = lots(i)
                    ' Comparison uses Object.Equals, so a string "10" and a number 10 count as
                    ' different.
                    If lot_i("Размер_задатка_ед").Equals(lot_0("Размер_задатка_ед")) Then
                        is_same_unit_for_all = True
                        If lot_i("Размер_задатка").Equals(lot_0("Размер_задатка")) Then
                            is_same_value_for_all = True
                        Else
                            is_same_value_for_all = False
                            Exit For
                        End If
                    Else
                        is_same_unit_for_all = False
                        Exit For
                    End If
                Next

                ' The agreed amount is written once, and an empty shared amount prints "___"
                ' before the unit words.
                If is_same_unit_for_all AndAlso is_same_value_for_all Then
                    pre_sales_info &= "В целях участия в торгах заявитель должен перечислить задаток в размере "
                    If lot_0("Размер_задатка").Equals(String.Empty) Then
                        pre_sales_info &= "___"
                    Else
                        pre_sales_info += lot_0("Размер_задатка")
                    End If
                    If lot_0("Размер_задатка_ед").Equals("%") Then
                        pre_sales_info &= " % начальной цены продажи лота"
                    Else
                        pre_sales_info &= " руб."
                    End If
                    pre_sales_info &= " по следующим реквизитам: ____. "
                Else
                    ' Each lot is listed with its own amount, with the same empty and unit rules
                    ' as the single-lot case, and entries are separated by commas.
                    pre_sales_info &= "В целях участия в торгах заявитель должен перечислить задаток: "
                    For i As Integer = 0 To lots.Length - 1
                        Dim lot As Dictionary(Of String, Object) = lots(i)
                        If lot("Размер_задатка").Equals(String.Empty) Then
                            pre_sales_info &= String.Format("лот № {0}: в размере _____ % начальной цены продажи лота", i + 1)
                        ElseIf lot("Размер_задатка_ед").Equals("%") Then
                            pre_sales_info &= String.Format("лот № {0}: в размере {1} % начальной цены продажи лота", i + 1, lot("Размер_задатка"))
                        Else
                            pre_sales_info &= String.Format("лот № {0}: в размере {1} руб.", i + 1, lot("Размер_задатка"))
                        End If

                        If i < lots.Length - 1 Then
                            pre_sales_info &= ", "
                        End If
                    Next
                    pre_sales_info &= " по следующим реквизитам: ________. "

                End If
            End If

            ' The deposit deadline and the step lead-in are fixed text, and the step value follows
            ' immediately after it.
            pre_sales_info &= "Задаток должен поступить на указанный счет не позднее даты составления протокола об определении участников торгов. " &
                "Торги проводятся путем повышения начальной цены продажи имущества на «шаг аукциона», который составляет: "
            ' The auction step repeats the deposit logic with the Шаг_аукциона keys: a single lot
            ' directly, otherwise an agreement check over all lots.
            If lots.Length = 1 Then
                Dim lot As Dictionary(Of String, Object) = lots(0)
                If lot("Шаг_аукциона").Equals(String.Empty) Then
                    pre_sales_info &= " _____ % от начальной цены лота."
                ElseIf lot("Шаг_аукциона_ед").Equals("%") Then
                    pre_sales_info &= String.Format(" {0} % от начальной цены лота", lot("Шаг_аукциона"))
                Else
                    pre_sales_info &= String.Format(" {0} руб.", lot("Шаг_аукциона"))
                End If
            Else
                ' The agreement loop works as it does for the deposit. With zero lots it leaves
                ' both flags False, so the per-lot branch appends nothing.
                Dim is_same_value_for_all = False
                Dim is_same_unit_for_all = False

                Dim lot_0 As Dictionary(Of String, Object) = If(lots.Length > 0, lots(0), Nothing)
                For i As Integer = 1 To lots.Length - 1
                    Dim lot_i As Dictionary(Of String, Object) = lots(i)
                    If lot_i("Шаг_аукциона_ед").Equals(lot_0("Шаг_аукциона_ед")) Then
                        is_same_unit_for_all = True
                        If lot_i("Шаг_аукциона").Equals(lot_0("Шаг_аукциона")) Then
                            is_same_value_for_all = True
                        Else
                            is_same_value_for_all = False
                            Exit For
                        End If
                    Else
                        is_same_unit_for_all = False
                        Exit For
                    End If
                Next

                ' Unlike the deposit branch, no lead-in is added here, because the "шаг аукциона"
                ' sentence already introduced the value.
                If is_same_unit_for_all AndAlso is_same_value_for_all Then
                    If lot_0("Шаг_аукциона").Equals(String.Empty) Then
                        pre_sales_info &= "___"
                    Else
                        pre_sales_info += lot_0("Шаг_аукциона")
                    End If
                    If lot_0("Шаг_аукциона_ед").Equals("%") Then
                        pre_sales_info &= " % от начальной цены лота."
                    Else
                        pre_sales_info &= " руб."
                    End If
                Else
                    ' The per-lot step entries are separated by commas and carry no final
                    ' separator.
                    For i As Integer = 0 To lots.Length - 1
                        Dim lot As Dictionary(Of String, Object) = lots(i)
                        If lot("Шаг_аукциона").Equals(String.Empty) Then
                            pre_sales_info &= String.Format("лот № {0}: _____ % от начальной цены лота", i + 1)
                        ElseIf lot("Шаг_аукциона_ед").Equals("%") Then
                            pre_sales_info &= String.Format("лот № {0}: {1} % от начальной цены лота", i + 1, lot("Шаг_аукциона"))
                        Else
                            pre_sales_info &= String.Format("лот № {0}: {1} руб.", i + 1, lot("Шаг_аукциона"))
                        End If

                        If i < lots.Length - 1 Then
                            pre_sales_info &= ", "
                        End If
                    Next
                End If

            End If




            ' The winner rule, the contract deadlines and the payment terms are fixed text, and
            ' the payment details are left blank.
            pre_sales_info &= " Победителем аукциона признается участник торгов, предложивший наиболее высокую цену. Результаты торгов будут подведены в день окончания торгов на электронной площадке. Решение организатора торгов об определении победителя торгов оформляется протоколом о результатах проведения торгов. В течение 5 дней с даты утверждения протокола конкурсный управляющий направляет победителю торгов предложение заключить договор купли-продажи имущества с приложением проекта данного договора в соответствии с представленным победителем торгов предложением о цене имущества. Договор купли-продажи имущества должен быть заключен в течение пяти дней с даты получения победителем торгов предложения о заключении данного договора. Победитель торгов перечисляет денежные средства в оплату приобретенного имущества в течение 30 дней со дня подписания договора купли-продажи имущества по следующим реквизитам: _______."


            ' The viewing location is chosen in priority order. A non-empty Порядок_ознакомления
            ' comes first, then a non-empty Точный_адрес. Otherwise the first
            ' Объект_конкурсной_массы decides between a blank line and default_addr.
            If (lots.Length = 1) Then
                pre_sales_info &= " С имуществом, являющимся предметом торгов, можно ознакомиться по адресу "
                Dim lot As Dictionary(Of String, Object) = lots(0)
                If Not lot("Порядок_ознакомления").Equals(String.Empty) Then
                    pre_sales_info += lot("Порядок_ознакомления")
                Else
                    If lot("Точный_адрес").Equals(String.Empty) Then
                        ' A Nothing or empty object array falls back to default_addr. Only the
                        ' first object's Группа is inspected.
                        Dim masses = lot("Объект_конкурсной_массы")
                        If masses IsNot Nothing AndAlso masses.Length > 0 Then
                            Dim mass As Dictionary(Of String, Object) = masses(0)
                            ' The four listed group names are matched exactly. Any of them gets a
                            ' blank address line, and every other group gets default_addr.
                            If mass("Группа").Equals("Земельный участок") OrElse
                                mass("Группа").Equals("Здания") OrElse
                                mass("Группа").Equals("Сооружния") OrElse
                                mass("Группа").Equals("Изолированное помещение") Then
                                pre_sales_info &= "_____________________"
                            Else
                                pre_sales_info &= default_addr
                            End If
                        Else
                            pre_sales_info &= default_addr
                        End If


                    Else
                        pre_sales_info += lot("Точный_адрес")
                    End If
                End If

            Else
                ' Точный_адрес and Порядок_ознакомления are compared across lots. When all match,
                ' lot 0's values and its first object stand for every lot. Two lots with empty
                ' addresses and viewing orders also count as matching.
                Dim is_same_value_for_all = False
                ' With zero lots this loop does not run, so the flag stays False and the per-lot
                ' branch appends " С имуществом " with no entries.
                Dim lot_0 As Dictionary(Of String, Object) = If(lots.Length > 0, lots(0), Nothing)
                For i As Integer = 1 To lots.Length - 1
                    ' Each lot is cast again here because lots is late-bound. Both fields must
                    ' equal lot 0's values for the loop to continue.
                    If CType(lots(i), Dictionary(Of String, Object))("Точный_адрес").Equals(lot_0("Точный_адрес")) AndAlso CType(lots(i), Dictionary(Of String, Object))("Порядок_ознакомления").Equals(lot_0("Порядок_ознакомления")) Then
                        is_same_value_for_all = True
                    Else
                        is_same_value_for_all = False
                        Exit For
                    End If
                Next

                ' When all lots agree, lot 0 alone drives the same priority order used for a
                ' single lot.
                If is_same_value_for_all Then
                    pre_sales_info &= " С имуществом, являющимся предметом торгов, можно ознакомиться по адресу "
                    If Not lot_0("Порядок_ознакомления").Equals(String.Empty) Then
                        pre_sales_info += lot_0("Порядок_ознакомления")
                    Else
                        If lot_0("Точный_адрес").Equals(String.Empty) Then
                            Dim masses = lot_0("Объект_конкурсной_массы")
                            If masses IsNot Nothing AndAlso masses.Length > 0 Then
                                Dim mass As Dictionary(Of String, Object) = masses(0)
                                If mass("Группа").Equals("Земельный участок") OrElse
                                mass("Группа").Equals("Здания") OrElse
                                mass("Группа").Equals("Сооружния") OrElse
                                mass("Группа").Equals("Изолированное помещение") Then
                                    pre_sales_info &= "_____________________"
                                Else
                                    pre_sales_info &= default_addr
                                End If
                            Else
                                pre_sales_info &= default_addr
                            End If
                        Else
                            pre_sales_info += lot_0("Точный_адрес")
                        End If

                    End If

                Else
                    ' Each lot gets its own "по лоту № N" clause, following the same priority
                    ' order. Clauses are joined by commas.
                    pre_sales_info &= " С имуществом "
                    For i As Integer = 0 To lots.Length - 1
                        Dim lot As Dictionary(Of String, Object) = lots(i)
                        If Not lot("Порядок_ознакомления").Equals(String.Empty) Then
                            pre_sales_info &= String.Format("по лоту № {0} можно познакомиться {1}", i + 1, lot("Порядок_ознакомления"))
                        Else
                            If lot("Точный_адрес").Equals(String.Empty) Then
                                Dim masses = lot("Объект_конкурсной_массы")
                                If masses IsNot Nothing AndAlso masses.Length > 0 Then
                                    Dim mass As Dictionary(Of String, Object) = masses(0)
                                    If mass("Группа").Equals("Земельный участок") OrElse
                                    mass("Группа").Equals("Здания") OrElse
                                    mass("Группа").Equals("Сооружния") OrElse
                                    mass("Группа").Equals("Изолированное помещение") Then
                                        pre_sales_info &= String.Format("по лоту № {0} можно познакомиться по адресу: _____________________", i + 1)
                                    Else
                                        pre_sales_info &= String.Format("по лоту № {0} можно познакомиться по адресу: {1}", i + 1, default_addr)
                                    End If
                                Else
                                    pre_sales_info &= String.Format("по лоту № {0} можно познакомиться по адресу: {1}", i + 1, default_addr)
                                End If

                            Else
                                pre_sales_info &= String.Format("по лоту № {0} можно познакомиться по адресу: {1}", i + 1, lot("Точный_адрес"))
                            End If
                        End If
                        If i < lots.Length - 1 Then
                            pre_sales_info &= ", "
                        End If

                    Next
                End If
            End If

            ' This suffix is appended on every path where lot_components is present.
            pre_sales_info &= " по предварительной записи у организатора торгов."

        Else
            ' The blank template mirrors the populated sections, but it has fixed two-lot
            ' placeholders and percent units for both deposit and step.
            pre_sales_info &= "лот № 1: ___________, начальная цена продажи: _____________ руб.; лот № 2: ___________, начальная цена продажи: _____________ руб."
            pre_sales_info &= " Аукцион проводится на электронной площадке _____________, размещенной в сети Интернет по адресу: _____________. "
            pre_sales_info &= "Дата и время начала представления предложений о цене: __.__._____ г. в __:__ (здесь и далее по тексту – время московское).  "
            pre_sales_info &= "Заявка на участие в торгах направляется с помощью программно-аппаратных средств сайта электронной площадки, в форме электронного сообщения, подписанного квалифицированной электронной подписью заявителя. "
            pre_sales_info &= "Дата и время приема заявок на участие в торгах: начало __.__._____ г. в __:__, окончание __.__._____ г. в __:__. "
            pre_sales_info &= "Заявка на участие в торгах составляется в произвольной форме на русском языке и должна содержать следующие сведения: " &
                "1) наименование, организационно-правовую форму, место нахождения, почтовый адрес заявителя (для юридического лица), фамилию, имя, отчество, паспортные данные, сведения о месте жительства заявителя (для физического лица); " &
                "2) номер контактного телефона, адрес электронной почты заявителя; " &
                "3) сведения о наличии или об отсутствии заинтересованности заявителя по отношению к должнику, кредиторам, арбитражному управляющему и о характере этой заинтересованности, сведения об участии в капитале заявителя арбитражного управляющего, а также саморегулируемой организации арбитражных управляющих, членом или руководителем которой является арбитражный управляющий. "
            pre_sales_info &= "В целях участия в торгах заявитель должен перечислить задаток в размере _____ % начальной цены продажи лота по следующим реквизитам: ________. "
            pre_sales_info &= "Задаток должен поступить на указанный счет не позднее даты составления протокола об определении участников торгов. " &
            "Торги проводятся путем повышения начальной цены продажи имущества на «шаг аукциона», который составляет ______ % от начальной цены продажи лота. "
            pre_sales_info &= "Победителем аукциона признается участник торгов, предложивший наиболее высокую цену. Результаты торгов будут подведены в день окончания торгов на электронной площадке. Решение организатора торгов об определении победителя торгов оформляется протоколом о результатах проведения торгов. В течение 5 дней с даты утверждения протокола конкурсный управляющий направляет победителю торгов предложение заключить договор купли-продажи имущества с приложением проекта данного договора в соответствии с представленным победителем торгов предложением о цене имущества. Договор купли-продажи имущества должен быть заключен в течение пяти дней с даты получения победителем торгов предложения о заключении данного договора. Победитель торгов перечисляет денежные средства в оплату приобретенного имущества в течение 30 дней со дня подписания договора купли-продажи имущества по следующим реквизитам: _______. С имуществом, являющимся предметом торгов, можно ознакомиться по адресу __________ по предварительной записи у организатора торгов."
        End If
        ' The returned string is the caller's prefix followed by all the appended sections.
        Return pre_sales_info
    End Function

End Class
