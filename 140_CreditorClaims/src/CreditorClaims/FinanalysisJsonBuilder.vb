' Turns stored financial analyses into JSON for upload. Each public Serialize method loads
' analysis rows through FinanalizBO and passes the built models to JavaScriptSerializer.
' PrepareFinanalysisForJsonConvert builds one analysis from four parts: its parameters with a grid
' of date slices, its primary balances keyed by line code, a summary of assets, and a conclusions
' list. The summary is built from the subject's balance-sheet items fetched through
' PhysBankruptcyReport, sorted into asset buckets and totalled into current and non-current
' groups. The steps read the constructor's ids, the shared CurrentId and the ExcludedDates list.
Imports log4net
Imports OBVEVO.Data.BO.FA
Imports OBVEVO.Domain.FA.App
Imports System.Web.Script.Serialization
Imports OBVEVO.Data
Imports OBVEVO.Domain.FA.PhysBanruptcyDoc


Namespace CreditorClaims
    Public Class FinanalysisJsonBuilder
        ''' <summary>
        ''' Dates that end a grid slice but never start one in PrepareEstimatedgrid. Each element is
        ''' converted with CDate and compared for exact equality with a row's date_pick, so it must
        ''' be convertible to a date. The list starts empty.
        ''' </summary>
        Protected ExcludedDates As ArrayList = New ArrayList
        ''' <summary>
        ''' One serializer per builder. It turns the model lists into a JSON string, and
        ''' dictionaries such as the balance lines become JSON objects.
        ''' </summary>
        Protected Serializer As JavaScriptSerializer = New JavaScriptSerializer
        Protected Context As BaseContentView
        Private logger As ILog = LogManager.GetLogger(GetType(FinanalysisJsonBuilder))
        ''' <summary>
        ''' Shared by every instance, so whichever value was last assigned is written into every
        ''' preconstruct and every analysis as currentId.
        ''' </summary>
        Public Shared CurrentId As Guid
        Protected SubjectId As Guid
        Protected CaseId As Guid
        Protected SourceId As Guid
        Protected ModificationId As Guid

        ''' <summary>
        ''' The four ids go unchanged to PhysBankruptcyReport. SubjectId also selects which analyses
        ''' SerializePreconstructs and SerializeSubjectAnalyses load.
        ''' </summary>
        Public Sub New(subjectGuid As Guid, caseGuid As Guid, sourceGuid As Guid, modificationGuid As Guid)
            SubjectId = subjectGuid
            CaseId = caseGuid
            SourceId = sourceGuid
            ModificationId = modificationGuid
        End Sub

        Public Shared Property Number As Guid

        ''' <summary>
        ''' Assigned by the two list serializers. Each analysis model still gets its own summary,
        ''' built again in PrepareFinanalysisForJsonConvert.
        ''' </summary>
        Private СводнаяИнформация As СводнаяИнформацияМодель

        ''' <summary>
        ''' список всех финанализов в организации в формате "финанализ - дата"
        ''' </summary>
        ''' <returns></returns>
        Public Function SerializePreconstructs() As String
            ' Only the id, the creation date and the shared CurrentId of each row go into the
            ' output; no balances or summary are built here.
            Dim dataset = FinanalizBO.GetList(SubjectId)
            Dim res As List(Of PreconstructModel) = New List(Of PreconstructModel)
            For Each item As FinanalizDS.FinanalizRow In dataset.Finanaliz
                res.Add(New PreconstructModel(item.finanaliz_id.ToString(),
                                              item.date_created.ToString("dd.MM.yyyy"),
                                              CurrentId.ToString()))
            Next
            Return Serializer.Serialize(res)
        End Function


        ''' <summary>
        ''' в формате execute content json -  подготавливаем финансализы
        ''' по вызову этой функции подготавливаем все финанализы, и подготавливаем для 
        ''' выгрузки на сервер
        ''' оно также готовит сводно таблицу
        ''' </summary>
        ''' <returns></returns>
        Public Function SerializeAllAnalyses() As String
            Dim res As List(Of АнализМодель) = New List(Of АнализМодель)
            logger.Info("PrepareAllFinanalysisJson")
            ' Loads every analysis, not just this subject's. The summary attached to each one is
            ' still computed from this builder's SubjectId.
            Dim dataset = FinanalizBO.GetAll()
            СводнаяИнформация = PrepareFinanalysysInfo()
            For Each item As FinanalizDS.FinanalizRow In dataset.Finanaliz
                res.Add(PrepareFinanalysisForJsonConvert(item))
            Next
            Return Serializer.Serialize(res)
        End Function

        ''' <summary>
        ''' в формате execute content json -  подготавливаем финансализы
        ''' по вызову этой функции подготавливаем финанализы текущего дела, и подготавливаем для 
        ''' выгрузки на сервер
        ''' оно также готовит сводно таблицу
        ''' </summary>
        ''' <returns></returns>
        Public Function SerializeSubjectAnalyses() As String
            Dim res As List(Of АнализМодель) = New List(Of АнализМодель)
            logger.Info("PrepareAllFinanalysisJson")
            Dim dataset = FinanalizBO.GetList(SubjectId)
            СводнаяИнформация = PrepareFinanalysysInfo()
            For Each item As FinanalizDS.FinanalizRow In dataset.Finanaliz
                res.Add(PrepareFinanalysisForJsonConvert(item))
            Next
            Return Serializer.Serialize(res)
        End Function

        Public Function SerializeAnalysisById(id As String) As String
            ' The id must parse as a Guid and match at least one row. Otherwise New Guid or the
            ' index 0 throws, and nothing here catches it.
            Dim dataset = FinanalizBO.GetById(New Guid(id))
            Dim row As FinanalizDS.FinanalizRow = dataset.Finanaliz(0)
            Return Serializer.Serialize(PrepareFinanalysisForJsonConvert(row))
        End Function


        ''' <summary>
        ''' "параметры" подготавливаем
        ''' </summary>
        Private Function PrepareParameters(row As FinanalizDS.FinanalizRow) As ПараметрыМодель
            ' If refinancing_rate has a fractional part, CInt rounds it with halves going to the
            ' even neighbour, so 7.5 becomes 8 and 8.5 also becomes 8. All dates are written as
            ' dd.MM.yyyy text.
            Dim res As ПараметрыМодель = New ПараметрыМодель With {.Наименование = row.name, .Составлен_на_дату = row.date_created.ToString("dd.MM.yyyy"), .Единица_измерения = row.unit, .Ставка_рефинансирования = CInt(row.refinancing_rate), .Учитывать_в_документах = row.active, .Шаг = row.[step].ToString(), .Отчетный_период = New ОтчетныйПериодМодель(row.date_start.ToString("dd.MM.yyyy"), row.date_finish.ToString("dd.MM.yyyy"))}
            ' The grid needs the analysis's data rows, so it is fetched separately for each
            ' analysis.
            res.Расчетная_сетка = PrepareEstimatedgrid(row)
            Return res
        End Function

        ''' <summary>
        ''' первичные балансы подготавливаем
        ''' </summary>
        ''' <param name="row"></param>
        ''' <returns></returns>
        Private Function PreparePrimaryBalances(row As FinanalizDS.FinanalizRow) As List(Of ПервичныеБалансыМодель)
            ' One balance entry is produced per data row of this analysis, in the order the view
            ' lists them.
            Dim ds As FInanalizDataNbDS = FinanalizDataBO.GetList(row.finanaliz_id)
            Dim x As New DataView(ds.FinanalizDataNb)
            Dim res As List(Of ПервичныеБалансыМодель) = New List(Of ПервичныеБалансыМодель)
            For Each rowView As DataRowView In x
                ' The typed accessors below throw if a column holds DBNull. The exception reaches
                ' the Try in PrepareFinanalysisForJsonConvert, which leaves Первичные_балансы
                ' unset.
                Dim r As FInanalizDataNbDS.FinanalizDataNbRow = rowView.Row

                'приведение в формат ответа БЭКА
                Dim строки = New Dictionary(Of String, Double)
                строки.Add("1110", r.b1110)
                строки.Add("1120", r.b1120)
                строки.Add("1130", r.b1130)
                строки.Add("1140", r.b1140)
                строки.Add("1150", r.b1150)
                строки.Add("1160", r.b1160)
                строки.Add("1170", r.b1170)
                строки.Add("1180", r.b1180)
                строки.Add("1190", r.b1190)
                строки.Add("1100", r.b1100)

                строки.Add("1210", r.b1210)
                строки.Add("1220", r.b1220)
                строки.Add("1230", r.b1230)
                строки.Add("1240", r.b1240)
                строки.Add("1250", r.b1250)
                строки.Add("1260", r.b1260)
                строки.Add("1200", r.b1200)

                строки.Add("1600", r.b1600)
                строки.Add("1310", r.b1310)
                строки.Add("1320", r.b1320)
                строки.Add("1340", r.b1340)
                строки.Add("1350", r.b1350)
                строки.Add("1360", r.b1360)
                строки.Add("1370", r.b1370)
                строки.Add("1300", r.b1300)
                строки.Add("1410", r.b1410)
                строки.Add("1420", r.b1420)
                строки.Add("1430", r.b1430)
                строки.Add("1450", r.b1450)
                строки.Add("1400", r.b1400)
                строки.Add("1510", r.b1510)
                строки.Add("1520", r.b1520)
                строки.Add("1530", r.b1530)
                строки.Add("1540", r.b1540)
                строки.Add("1550", r.b1550)
                строки.Add("1500", r.b1500)
                строки.Add("1700", r.b1700)

                строки.Add("2110", r.b2110)
                строки.Add("2120", r.b2120)
                строки.Add("2100", r.b2100)
                строки.Add("2210", r.b2210)
                строки.Add("2220", r.b2220)
                строки.Add("2200", r.b2200)
                строки.Add("2310", r.b2310)
                строки.Add("2320", r.b2320)
                строки.Add("2330", r.b2330)
                строки.Add("2340", r.b2340)
                строки.Add("2350", r.b2350)
                строки.Add("2300", r.b2300)
                строки.Add("2410", r.b2410)
                строки.Add("2421", r.b2421)
                строки.Add("2430", r.b2430)
                строки.Add("2450", r.b2450)
                строки.Add("2460", r.b2460)
                строки.Add("2400", r.b2400)
                строки.Add("2510", r.b2510)
                строки.Add("2520", r.b2520)
                строки.Add("2500", r.b2500)
                строки.Add("2900", r.b2900)
                строки.Add("2910", r.b2910)
                строки.Add("3001", r.cr90)

                ' Every balance is marked as included in calculations and attributed to the
                ' debtor, whatever the row holds.
                Dim balans = New ПервичныеБалансыМодель With {
                    .Дата = r.date_pick.ToString("dd.MM.yyyy"),
                    .Включать_в_расчетные = True,
                    .Источник = "Должник",
                    .Строки = строки
                }
                res.Add(balans)
            Next
            Return res
        End Function

        Private Function PrepareEstimatedgrid(row As FinanalizDS.FinanalizRow) As List(Of РасчетныйПериодМодель)
            ' Holds the formatted date where the next slice starts. It stays unset until a row
            ' that is not excluded has been seen.
            Dim rs As String = ""
            Dim ds As FInanalizDataNbDS = FinanalizDataBO.GetList(row.finanaliz_id)
            Dim x As New DataView(ds.FinanalizDataNb)
            Dim res As List(Of РасчетныйПериодМодель) = New List(Of РасчетныйПериодМодель)
            For Each rowView As DataRowView In x
                Dim r As FInanalizDataNbDS.FinanalizDataNbRow = rowView.Row
                ' A new slice is made for every row but is added only when a start exists and the
                ' row's date differs from it.
                Dim slice = New РасчетныйПериодМодель(String.Empty, String.Empty)
                If r.RowState <> DataRowState.Deleted Then
                    If rs <> "" Then
                        ' Trace for rows dated A, B, C with nothing excluded: the slices are A–B
                        ' and B–C. If B is excluded, the start stays at A, giving A–B and then
                        ' A–C. A repeated date adds no slice, and zero or one row gives an empty
                        ' grid.
                        If rs <> r.date_pick.ToString("dd.MM.yyyy") Then
                            slice.start = rs
                            slice.end = r.date_pick.ToString("dd.MM.yyyy")
                            res.Add(slice)
                        End If
                    End If
                    Dim can_add As Boolean = True
                    For Each d As Object In Me.ExcludedDates
                        ' The comparison includes the time part, so an excluded value matches only
                        ' an identical DateTime.
                        If CDate(d) = r.date_pick Then
                            can_add = False
                        End If
                    Next
                    ' An excluded row can close a slice but does not move the start. If the first
                    ' rows are excluded, no slice appears until a permitted date is recorded.
                    If can_add Then
                        rs = r.date_pick.ToString("dd.MM.yyyy")
                    End If
                End If
            Next
            Return res
        End Function

        Private Function PrepareConclusions() As List(Of Вывод)
            ' The conclusions come only from a fresh ВыводыМодель and take nothing from the
            ' analysis data.
            Dim v = New ВыводыМодель
            Return v.Выводы
        End Function

        Private Function PrepareFinanalysysInfo() As СводнаяИнформацияМодель

            logger.InfoFormat("repareFinanalysysInfo()")


            'получим данные


            Dim res As List(Of ItemsListModel) = PrepareBalanceSheet()


            Dim bolvanca = New List(Of АктивМодель) From {
            }

            Dim bolvanca2 = New List(Of АктивМодель) From {
            }

            'здесь раскидаем по отдельным массивам объекты для подсчета количества, стоимости и остаточной стоимости активов

            Dim zapasi = New List(Of ОбъектКМ)
            Dim dcDenezznieSredstva = New List(Of ОбъектКМ)
            Dim dcDebiitorskayaZadoljnost = New List(Of ОбъектКМ)
            Dim dcKratkosrochnieFinansVlojeniya = New List(Of ОбъектКМ)
            Dim dcNalogNaDobavlenniyStoim = New List(Of ОбъектКМ)
            Dim dcProchieOborotnieActivy = New List(Of ОбъектКМ)
            Dim dcOsnovnieSredstva = New List(Of ОбъектКМ)
            'здесь зания сооружения итд

            Dim dcDolgosrochnieFinansVlojenia = New List(Of ОбъектКМ)
            Dim dcDcNematerialniieActiva = New List(Of ОбъектКМ)
            Dim dcProchieVneOborotnieActivy = New List(Of ОбъектКМ)

            ' Each item enters its bucket with quantity 1.0 and PriceBalance as cost. An item
            ' whose Gname matches no case below is left out of every total.
            For Each fax In res

                Select Case fax.Gname

                    ' An item named only as the stock group itself is filed under "Без подгруппы",
                    ' so it still appears in the subgroup breakdown built later.
                    Case "Запасы"
                        zapasi.Add(New ОбъектКМ("Без подгруппы", 1.0, fax.PriceBalance, "Без подгруппы"))


                    Case "Незавершенное производство",
                        "Готовая продукция"
                        zapasi.Add(New ОбъектКМ(fax.Gname, 1.0, fax.PriceBalance, fax.Gname))

                    Case "Денежные средства"
                        dcDenezznieSredstva.Add(New ОбъектКМ(fax.Gname, 1.0, fax.PriceBalance, fax.Gname))

                    Case "Дебиторская задолженность"
                        dcDebiitorskayaZadoljnost.Add(New ОбъектКМ(fax.Gname, 1.0, fax.PriceBalance, "Дебиторская задолженность"))

                    Case "Краткосрочные финансовые вложения"
                        dcKratkosrochnieFinansVlojeniya.Add(New ОбъектКМ(fax.Gname, 1.0, fax.PriceBalance, fax.Gname))

                    Case "НДС (Налог на добавленную стоимость)"
                        dcNalogNaDobavlenniyStoim.Add(New ОбъектКМ(fax.Gname, 1.0, fax.PriceBalance, "НДС (Налог на добавленную стоимость)"))

                    Case "Прочие оборотные активы"
                        dcProchieOborotnieActivy.Add(New ОбъектКМ(fax.Gname, 1.0, fax.PriceBalance, "Прочие оборотные активы"))


                    Case "Основные средства"
                        ' As with stocks, an item named only as the fixed-asset group is counted
                        ' under "Без подгруппы".
                        dcOsnovnieSredstva.Add(New ОбъектКМ("Без подгруппы", 1.0, fax.PriceBalance, "Без подгруппы"))


                    Case "Здания", "Сооружения",
                        "Транспортные средства", "Машины и оборудование",
                        "Прочие", "Земельный участок",
                        "Изолированное помещение", "Незавершенное строительство"
                        dcOsnovnieSredstva.Add(New ОбъектКМ(fax.Gname, 1.0, fax.PriceBalance, fax.Gname))


                    Case "Долгосрочные финансовые вложения"
                        dcDolgosrochnieFinansVlojenia.Add(New ОбъектКМ(fax.Gname, 1.0, fax.PriceBalance, fax.Gname))


                    Case "Нематериальные активы"
                        dcDcNematerialniieActiva.Add(New ОбъектКМ(fax.Gname, 1.0, fax.PriceBalance, fax.Gname))


                    Case "Прочие внеоборотные активы"
                        dcProchieVneOborotnieActivy.Add(New ОбъектКМ(fax.Gname, 1.0, fax.PriceBalance, fax.Gname))
                End Select

            Next

            'лист запасов группируется по подгруппам

            Dim fGR = New List(Of String)({"Незавершенное производство",
                                                      "Готовая продукция",
                                                      "Без подгруппы"})

            Dim a1 = New List(Of АктивМодель)
            ' Each row pairs a bucket's count and summed cost with its balance line code. Stocks
            ' also carry a breakdown by the subgroup names in fGR.
            a1.Add(New АктивМодель("Запасы", zapasi.Count, SumCost(zapasi), "1210", "Запасы",
                                GroupCollection(fGR, zapasi)))
            a1.Add(New АктивМодель("Денежные средства", dcDenezznieSredstva.Count, SumCost(dcDenezznieSredstva), "1250",
                                "Денежные средства"))
            a1.Add(New АктивМодель("Деб. задолженность", dcDebiitorskayaZadoljnost.Count, SumCost(dcDebiitorskayaZadoljnost), "1230", "Дебиторская задолженность"))
            a1.Add(New АктивМодель("Кратк. фин. вложения", dcKratkosrochnieFinansVlojeniya.Count, SumCost(dcKratkosrochnieFinansVlojeniya), "1240", "Краткосрочные финансовые вложения"))
            a1.Add(New АктивМодель("НДС", dcNalogNaDobavlenniyStoim.Count, SumCost(dcNalogNaDobavlenniyStoim), "1220", "Налог на добавленную стоимость"))
            a1.Add(New АктивМодель("Прочие об. активы", dcProchieOborotnieActivy.Count, SumCost(dcProchieOborotnieActivy), "1260", "Прочие оборотные активы"))
            ' SumCount runs before this total row is added, so it adds only the six rows above.
            ' With two buildings at 100 and 50 and one stock item at 30, the current total is
            ' count 1, cost 30.
            a1.Add(New АктивМодель("Итого", SumCount(активы:=a1),
                                SumCost(zapasi) + SumCost(dcDenezznieSredstva) + SumCost(dcDebiitorskayaZadoljnost) +
                                SumCost(dcKratkosrochnieFinansVlojeniya) + SumCost(dcNalogNaDobavlenniyStoim) + SumCost(dcProchieOborotnieActivy),
                                "1200", "Итого"))

            Dim fGr2 = New List(Of String)({"Здания",
                                                       "Сооружения",
                                                       "Транспортные средства",
                                                       "Машины и оборудование",
                                                       "Прочие",
                                                       "Земельный участок",
                                                       "Изолированное помещение",
                                                       "Незавершенное строительство",
                                                        "Без подгруппы"})
            Dim a2 = New List(Of АктивМодель)
            ' Fixed assets are broken down by the subgroups in fGr2. For example, two items named
            ' "Здания" at 100 and 50 give a subgroup with count 2 and cost 150.
            a2.Add(New АктивМодель("Основные средства", dcOsnovnieSredstva.Count, SumCost(dcOsnovnieSredstva), "1150",
                                "Основные средства", GroupCollection(fGr2, dcOsnovnieSredstva)))
            a2.Add(New АктивМодель("Долг. фин. вложения", dcDolgosrochnieFinansVlojenia.Count, SumCost(dcDolgosrochnieFinansVlojenia), "1170", "Долгосрочные финансовые вложения"))
            a2.Add(New АктивМодель("Нематериальные активы", dcDcNematerialniieActiva.Count, SumCost(dcDcNematerialniieActiva), "1130", "Нематериальные активы"))
            a2.Add(New АктивМодель("Прочие внеоб. активы", dcProchieVneOborotnieActivy.Count, SumCost(dcProchieVneOborotnieActivy), "1190", "Прочие внеоборотные активы"))
            ' As above, the count covers only the four rows already in a2. The cost repeats the
            ' bucket sums rather than reading them from a2.
            a2.Add(New АктивМодель("Итого", SumCount(активы:=a2),
                                SumCost(dcOsnovnieSredstva) + SumCost(dcDolgosrochnieFinansVlojenia) +
                                SumCost(dcDcNematerialniieActiva) + SumCost(dcProchieVneOborotnieActivy),
                                "1100", "Итого"))

            ' Non-current assets are passed first and current assets second. The remaining two
            ' parts are built with zero values.
            Return New СводнаяИнформацияМодель(a2, a1, New ПростойАктивМодель(0), New ИсточникиБалансовМодель(0, 0, 0, 0))

        End Function


        ''' <summary>
        ''' An empty list gives 0.
        ''' </summary>
        Private Function SumCost(A As List(Of ОбъектКМ)) As Double
            Dim s As Double = 0.0
            For Each item In A
                s = s + item.Стоимость
            Next
            Return s
        End Function

        ''' <summary>
        ''' Adds the Количество of each row. An empty list gives 0.
        ''' </summary>
        Private Function SumCount(активы As List(Of АктивМодель)) As Double
            Dim s As Double = 0.0
            For Each item In активы
                s = s + item.Количество
            Next
            Return s
        End Function


        ''' <summary>
        ''' The result has one entry per name in gr, in gr's order, and starts from zero. Items
        ''' whose Наименование is not in gr are not counted, and names with no items stay at zero.
        ''' </summary>
        Private Function GroupCollection(gr As List(Of String), dc As List(Of ОбъектКМ)) As List(Of ОбъектКМ)
            Dim ggr = New List(Of ОбъектКМ)
            Dim gr2 = dc
            For i = 0 To gr.Count - 1
                ggr.Add(New ОбъектКМ(gr(i), 0.0, 0.0, gr(i)))
            Next
            'здесь сделаем подсчет по сумме
            For i = 0 To ggr.Count - 1
                For j = 0 To gr2.Count - 1
                    ' Example: gr = {НП, ГП, БП} and items ГП 1/20, БП 1/30, ГП 1/5 (count/cost)
                    ' give НП 0/0, ГП 2/25, БП 1/30. The input list is only read.
                    If ggr(i).Наименование = gr2(j).Наименование Then
                        ggr(i).Количество += gr2(j).Количество
                        ggr(i).Стоимость += gr2(j).Стоимость
                    End If
                Next
            Next
            Return ggr
        End Function


        Private Function PrepareBalanceSheet() As List(Of ItemsListModel)
            ' The report is built with the builder's four ids, False, String.Empty and Nothing. It
            ' is then asked for the subject's item list.
            Dim v As PhysBankruptcyReport = New PhysBankruptcyReport(SubjectId, CaseId, SourceId, ModificationId, False, String.Empty, Nothing)
            Return v.GetItemsList(SubjectId)
        End Function

        Private Function PrepareEstimatedgrid3() As List(Of CreditorClaimFafLmodel)
            ' Built the same way as in PrepareBalanceSheet, but returns the subject's creditor
            ' claims instead of balance items.
            Dim v As PhysBankruptcyReport = New PhysBankruptcyReport(SubjectId, CaseId, SourceId, ModificationId, False, String.Empty, Nothing)
            Return v.GetCreditorClaims(SubjectId)
        End Function


        ''' <summary>
        ''' скалярная величина
        ''' "финанализ" карточки финанализов
        ''' </summary>
        ''' <returns></returns>
        Private Function PrepareFinanalysisForJsonConvert(row As FinanalizDS.FinanalizRow) As АнализМодель
            ' The model is created before the Try, so a caller always gets an object back. If a
            ' step fails, the parts from that step onward stay unset.
            Dim res As АнализМодель = New АнализМодель
            Try
                logger.Info("PrepareFinanalysisForJsonConvert()")
                res.id = row.finanaliz_id.ToString()
                ' Reads the shared value, so every analysis serialized in one call carries the
                ' same currentId.
                res.currentId = CurrentId.ToString()
                res.Параметры = PrepareParameters(row)
                res.Первичные_балансы = PreparePrimaryBalances(row)
                ' Built again for each analysis from the subject's balance sheet, not from the
                ' row. Every analysis serialized by one builder gets the same summary.
                res.Сводная_информация = PrepareFinanalysysInfo()
                res.Выводы = PrepareConclusions()
            Catch ex As Exception
                ' Only the message is logged, at Info level. The failure does not stop the other
                ' analyses in a list from being serialized.
                logger.Info(ex.Message)
            End Try
            Return res
        End Function

    End Class

End Namespace
