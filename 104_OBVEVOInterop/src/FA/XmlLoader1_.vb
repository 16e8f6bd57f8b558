' Reads 1C-format XML reporting files (root Файл, child Документ with Баланс and ПрибУб sections)
' and writes their balance and income figures into a copy of a FInanalizDataNbDS dataset for one
' analysis id. A caller builds it with the source dataset and file paths, calls TryToLoad with a
' divisor and the analysis period dates, then calls MergeDataSets to push the copy back into the
' source. Each XML element whose name is in nodesToFactors is mapped to a report line. Its period
' attributes are matched to period dates by year, and the scaled value is written to the row
' column named after that line. After each write the row's total lines are recomputed from their
' parts, and rows touched by total lines are collected in per-line lists and recomputed again once
' a document is done.
Imports log4net
Imports System.Xml
Imports OBVEVO.Data
Imports OBVEVO.Data.DBCommon
Imports OBVEVO.Data.FInanalizDataNbDS

Namespace OBVEVO.Interop.FA

    ''' <summary>
    ''' Класс для загрузки финансового анализа в рамках задачи Предоставление отчетности по РСБУ в Росстат (без ЕФРСБ)
    ''' </summary>
    Public Class XmlLoader1С

        ''' <summary>
        ''' Pairs XML element names with report lines. It is a list rather than a dictionary because
        ''' four names (ФинВлож, ЗаемСредств, ОценОбяз, ПрочОбяз) occur twice, once in each of two
        ''' balance sections; ChangeValues tells them apart by the parent element. Names are
        ''' compared case-sensitively, unlike the section names in TryToLoad.
        ''' </summary>
        Private Shared ReadOnly nodesToFactors As List(Of KeyValuePair(Of String, CFactorInfo)) = New List(Of KeyValuePair(Of String, CFactorInfo)) From
        {
            New KeyValuePair(Of String, CFactorInfo)("Актив", CFactorInfo.BalanceValues(FCode.BalanceLine1600)),
            New KeyValuePair(Of String, CFactorInfo)("ВнеОбА", CFactorInfo.BalanceValues(FCode.BalanceLine1100)),
            New KeyValuePair(Of String, CFactorInfo)("НематАкт", CFactorInfo.BalanceValues(FCode.BalanceLine1110)),
            New KeyValuePair(Of String, CFactorInfo)("РезИсслед", CFactorInfo.BalanceValues(FCode.BalanceLine1120)),
            New KeyValuePair(Of String, CFactorInfo)("НеМатПоискАкт", CFactorInfo.BalanceValues(FCode.BalanceLine1130)),
            New KeyValuePair(Of String, CFactorInfo)("МатПоискАкт", CFactorInfo.BalanceValues(FCode.BalanceLine1140)),
            New KeyValuePair(Of String, CFactorInfo)("ОснСр", CFactorInfo.BalanceValues(FCode.BalanceLine1150)),
            New KeyValuePair(Of String, CFactorInfo)("ВлМатЦен", CFactorInfo.BalanceValues(FCode.BalanceLine1160)),
            New KeyValuePair(Of String, CFactorInfo)("ФинВлож", CFactorInfo.BalanceValues(FCode.BalanceLine1170)),
            New KeyValuePair(Of String, CFactorInfo)("ОтлНалАкт", CFactorInfo.BalanceValues(FCode.BalanceLine1180)),
            New KeyValuePair(Of String, CFactorInfo)("ПрочВнеОбА", CFactorInfo.BalanceValues(FCode.BalanceLine1190)),
            New KeyValuePair(Of String, CFactorInfo)("ОбА", CFactorInfo.BalanceValues(FCode.BalanceLine1200)),
            New KeyValuePair(Of String, CFactorInfo)("Запасы", CFactorInfo.BalanceValues(FCode.BalanceLine1210)),
            New KeyValuePair(Of String, CFactorInfo)("НДСПриобрЦен", CFactorInfo.BalanceValues(FCode.BalanceLine1220)),
            New KeyValuePair(Of String, CFactorInfo)("ДебЗад", CFactorInfo.BalanceValues(FCode.BalanceLine1230)),
            New KeyValuePair(Of String, CFactorInfo)("ФинВлож", CFactorInfo.BalanceValues(FCode.BalanceLine1240)),
            New KeyValuePair(Of String, CFactorInfo)("ДенежнСр", CFactorInfo.BalanceValues(FCode.BalanceLine1250)),
            New KeyValuePair(Of String, CFactorInfo)("ПрочОбА", CFactorInfo.BalanceValues(FCode.BalanceLine1260)),
            New KeyValuePair(Of String, CFactorInfo)("Пассив", CFactorInfo.BalanceValues(FCode.BalanceLine1700)),
            New KeyValuePair(Of String, CFactorInfo)("КапРез", CFactorInfo.BalanceValues(FCode.BalanceLine1300)),
            New KeyValuePair(Of String, CFactorInfo)("УставКапитал", CFactorInfo.BalanceValues(FCode.BalanceLine1310)),
            New KeyValuePair(Of String, CFactorInfo)("СобствАкции", CFactorInfo.BalanceValues(FCode.BalanceLine1320)),
            New KeyValuePair(Of String, CFactorInfo)("ПереоцВнеОбА", CFactorInfo.BalanceValues(FCode.BalanceLine1340)),
            New KeyValuePair(Of String, CFactorInfo)("ДобКапитал", CFactorInfo.BalanceValues(FCode.BalanceLine1350)),
            New KeyValuePair(Of String, CFactorInfo)("РезКапитал", CFactorInfo.BalanceValues(FCode.BalanceLine1360)),
            New KeyValuePair(Of String, CFactorInfo)("НераспПриб", CFactorInfo.BalanceValues(FCode.BalanceLine1370)),
            New KeyValuePair(Of String, CFactorInfo)("ДолгосрОбяз", CFactorInfo.BalanceValues(FCode.BalanceLine1400)),
            New KeyValuePair(Of String, CFactorInfo)("ЗаемСредств", CFactorInfo.BalanceValues(FCode.BalanceLine1410)),
            New KeyValuePair(Of String, CFactorInfo)("ОтложНалОбяз", CFactorInfo.BalanceValues(FCode.BalanceLine1420)),
            New KeyValuePair(Of String, CFactorInfo)("ОценОбяз", CFactorInfo.BalanceValues(FCode.BalanceLine1430)),
            New KeyValuePair(Of String, CFactorInfo)("ПрочОбяз", CFactorInfo.BalanceValues(FCode.BalanceLine1450)),
            New KeyValuePair(Of String, CFactorInfo)("КраткосрОбяз", CFactorInfo.BalanceValues(FCode.BalanceLine1500)),
            New KeyValuePair(Of String, CFactorInfo)("ЗаемСредств", CFactorInfo.BalanceValues(FCode.BalanceLine1510)),
            New KeyValuePair(Of String, CFactorInfo)("КредитЗадолж", CFactorInfo.BalanceValues(FCode.BalanceLine1520)),
            New KeyValuePair(Of String, CFactorInfo)("ДоходБудущ", CFactorInfo.BalanceValues(FCode.BalanceLine1530)),
            New KeyValuePair(Of String, CFactorInfo)("ОценОбяз", CFactorInfo.BalanceValues(FCode.BalanceLine1540)),
            New KeyValuePair(Of String, CFactorInfo)("ПрочОбяз", CFactorInfo.BalanceValues(FCode.BalanceLine1550)),
            New KeyValuePair(Of String, CFactorInfo)("Выруч", CFactorInfo.ResultValues(FCode.ReportLine2110)),
            New KeyValuePair(Of String, CFactorInfo)("СебестПрод", CFactorInfo.ResultValues(FCode.ReportLine2120)),
            New KeyValuePair(Of String, CFactorInfo)("ВаловаяПрибыль", CFactorInfo.ResultValues(FCode.ReportLine2100)),
            New KeyValuePair(Of String, CFactorInfo)("КомРасход", CFactorInfo.ResultValues(FCode.ReportLine2210)),
            New KeyValuePair(Of String, CFactorInfo)("УпрРасход", CFactorInfo.ResultValues(FCode.ReportLine2220)),
            New KeyValuePair(Of String, CFactorInfo)("ПрибПрод", CFactorInfo.ResultValues(FCode.ReportLine2200)),
            New KeyValuePair(Of String, CFactorInfo)("ДоходОтУчаст", CFactorInfo.ResultValues(FCode.ReportLine2310)),
            New KeyValuePair(Of String, CFactorInfo)("ПроцПолуч", CFactorInfo.ResultValues(FCode.ReportLine2320)),
            New KeyValuePair(Of String, CFactorInfo)("ПроцУпл", CFactorInfo.ResultValues(FCode.ReportLine2330)),
            New KeyValuePair(Of String, CFactorInfo)("ПрочДоход", CFactorInfo.ResultValues(FCode.ReportLine2340)),
            New KeyValuePair(Of String, CFactorInfo)("ПрочРасход", CFactorInfo.ResultValues(FCode.ReportLine2350)),
            New KeyValuePair(Of String, CFactorInfo)("ПрибУбДоНал", CFactorInfo.ResultValues(FCode.ReportLine2300)),
            New KeyValuePair(Of String, CFactorInfo)("ТекНалПриб", CFactorInfo.ResultValues(FCode.ReportLine2410)),
            New KeyValuePair(Of String, CFactorInfo)("ПостНалОбяз", CFactorInfo.ResultValues(FCode.ReportLine2421)),
            New KeyValuePair(Of String, CFactorInfo)("ИзмНалОбяз", CFactorInfo.ResultValues(FCode.ReportLine2430)),
            New KeyValuePair(Of String, CFactorInfo)("ИзмНалАктив", CFactorInfo.ResultValues(FCode.ReportLine2450)),
            New KeyValuePair(Of String, CFactorInfo)("Прочее", CFactorInfo.ResultValues(FCode.ReportLine2460)),
            New KeyValuePair(Of String, CFactorInfo)("ЧистПрибУб", CFactorInfo.ResultValues(FCode.ReportLine2400)),
            New KeyValuePair(Of String, CFactorInfo)("РезПрцВОАНеЧист", CFactorInfo.ResultValues(FCode.ReportLine2510)),
            New KeyValuePair(Of String, CFactorInfo)("РезПрОпНеЧист", CFactorInfo.ResultValues(FCode.ReportLine2520)),
            New KeyValuePair(Of String, CFactorInfo)("СовФинРез", CFactorInfo.ResultValues(FCode.ReportLine2500))
        }

        Private Function RecomputeBalanceAnnual(ByRef factorCode As FCode, ByRef xmlNodeValue As Decimal, financeRow As FinanalizDataNbRow, doc As XmlDoc) As Boolean
            If factorCode = FCode.BalanceLine1100 Then
                financeRow.b1100 = Decimal.Divide(xmlNodeValue * doc.Multiplier1C, MultiplierFa)
                dbTimeFactors.Add(financeRow)
                Return True
            ElseIf factorCode = FCode.BalanceLine1200 Then
                dbTimeFactorsAccumulate.Add(financeRow)
                Return True
            ElseIf factorCode = FCode.BalanceLine1600 Then
                dbBalances.Add(financeRow)
                Return True
            ElseIf factorCode = FCode.BalanceLine1300 Then
                dbTimeFactorsCapital.Add(financeRow)
                Return True
            ElseIf factorCode = FCode.BalanceLine1400 Then
                dbTimeFactorsBalanceDatum.Add(financeRow)
                Return True
            ElseIf factorCode = FCode.BalanceLine1500 Then
                dbTimeFactorsCredit.Add(financeRow)
                Return True
            ElseIf factorCode = FCode.BalanceLine1700 Then
                dbPassives.Add(financeRow)
                Return True
            End If
            If factorCode = FCode.ReportLine2100 Then
                dbTimeWinloseComercials.Add(financeRow)
                Return True
            ElseIf factorCode = FCode.ReportLine2200 Then
                dbProfitsProduct.Add(financeRow)
                Return True
            ElseIf factorCode = FCode.ReportLine2300 Then
                dbTimeProfitNotaxes.Add(financeRow)
                Return True
            ElseIf factorCode = FCode.ReportLine2400 Then
                dbProfitLosses.Add(financeRow)
                Return True
            ElseIf factorCode = FCode.ReportLine2500 Then
                dbResults.Add(financeRow)
                Return True
            End If
            Return True
        End Function
        ''' <summary>
        ''' Period dates given to TryToLoad; ChangeValues picks from them by year.
        ''' </summary>
        Private _periods As List(Of DateTime) = New List(Of DateTime)
        Private Property Periods As IList(Of DateTime)
            Get
                Return _periods
            End Get
            Set(value As IList(Of DateTime))
                _periods = value
            End Set
        End Property

        Private _multiplier1C As Integer = 0
        ''' <summary>
        ''' Divisor passed to TryToLoad. Every XML value is multiplied by the document's
        ''' Multiplier1C and divided by this, so zero makes Decimal.Divide throw, which ChangeValues
        ''' catches and logs.
        ''' </summary>
        Private Property MultiplierFa As Integer
            Get
                Return _multiplier1C
            End Get
            Set(value As Integer)
                _multiplier1C = value
            End Set
        End Property

        ''' <summary>
        ''' Keeps the caller's dataset in faSource and edits only a copy, faData, so the source
        ''' stays unchanged until MergeDataSets; the single path becomes a one-item file list.
        ''' </summary>
        Public Sub New(ByRef f As FInanalizDataNbDS, ByVal FA_ID As Guid, ByVal file As String)
            faSource = f
            faData = CType(f.Copy(), FInanalizDataNbDS)
            faId = FA_ID
            _files.Add(file)
        End Sub

        ''' <summary>
        ''' Same as the single-file constructor, but uses the given array as the file list.
        ''' </summary>
        Public Sub New(ByRef f As FInanalizDataNbDS, ByVal FA_ID As Guid, ByVal files As String())
            faSource = f
            faData = CType(f.Copy(), FInanalizDataNbDS)
            faId = FA_ID
            _files = files
        End Sub

        Public _xmlDocuments As IList(Of XmlDoc) = Nothing
        ''' <summary>
        ''' Builds one XmlDoc per file name on first read and caches the list; with no file names it
        ''' returns Nothing.
        ''' </summary>
        Public ReadOnly Property XmlDocuments As IList(Of XmlDoc)
            Get
                If _xmlDocuments Is Nothing AndAlso _files IsNot Nothing AndAlso _files.Count > 0 Then
                    _xmlDocuments = New List(Of XmlDoc)
                    For Each file In _files
                        _xmlDocuments.Add(New XmlDoc(file))
                    Next
                End If
                Return _xmlDocuments
            End Get
        End Property

        ''' <summary>
        ''' Stores the periods and divisor that ChangeValues reads, then tries the documents in
        ''' order. Because OrElse short-circuits, once one document loads the remaining ones are not
        ''' tried; the result is True if any loaded.
        ''' </summary>
        Public Function TryToLoad(divisor As Integer, periodDates As ArrayList) As Boolean
            Periods = periodDates.Cast(Of DateTime).ToList()
            MultiplierFa = divisor
            Return XmlDocuments.Aggregate(False, Function(current, doc) current OrElse TryToLoad(doc))
        End Function

        ''' <summary>
        ''' Checks the root and child element names case-insensitively; a document without the
        ''' expected structure returns False without touching the dataset.
        ''' </summary>
        Private Function TryToLoad(doc As XmlDoc) As Boolean
            Try
                If doc.Document.DocumentElement.Name.ToLower() <> "файл" Then
                    Return False
                End If
                Dim nodeDoc = doc.Document.DocumentElement.ChildNodes.Cast(Of XmlNode).FirstOrDefault(Function(node) node.Name.ToLower() = "документ")
                If nodeDoc Is Nothing Then
                    Return False
                End If
                ' Either section may be absent. Then LoadValues receives Nothing, SaveValues
                ' throws on it, and the error is logged while the other section still loads.
                Dim nodeBalans = nodeDoc.ChildNodes.Cast(Of XmlNode).FirstOrDefault(Function(node) node.Name.ToLower() = "баланс")
                Dim nodeIncomeOutcome = nodeDoc.ChildNodes.Cast(Of XmlNode).FirstOrDefault(Function(node) node.Name.ToLower() = "прибуб")
                LoadValues(doc, nodeBalans)
                LoadValues(doc, nodeIncomeOutcome)
                ' Runs only after both sections are written, so every collected total sees its
                ' final parts. Errors inside LoadValues and Recompute are logged there, so True
                ' here means the structure was found, not that every value was stored.
                Recompute()

                Return True
            Catch ex As Exception
                ' Errors escaping the loading are logged and kept on the document for the caller.
                Logger.Error(ex)
                doc.Error = ex
                Return False
            End Try

        End Function
        ''' <summary>
        ''' Recomputes totals in each collected row from their parts. The loops run subtotals before
        ''' grand totals: 1100 and 1200 before 1600, then 1300, 1400 and 1500 before 1700, then 2100
        ''' through 2500 in chain order. Each later total reads values set by an earlier loop. The
        ''' lists are never cleared, so rows gathered from earlier documents on this instance are
        ''' included.
        ''' </summary>
        Private Sub Recompute()
            Try
                For Each bl In dbTimeFactors
                    bl.b1100 = bl.b1110 +
                    bl.b1120 +
                    bl.b1130 +
                    bl.b1140 +
                    bl.b1150 +
                    bl.b1160 +
                    bl.b1170 +
                    bl.b1180 +
                    bl.b1190
                Next
                For Each bl In dbTimeFactorsAccumulate
                    bl.b1200 = bl.b1210 +
                    bl.b1220 +
                    bl.b1230 +
                    bl.b1240 +
                    bl.b1250 +
                    bl.b1260
                Next
                For Each bl In dbBalances
                    bl.b1600 = bl.b1100 +
                    bl.b1200
                Next
                For Each bl In dbTimeFactorsCapital
                    bl.b1300 = bl.b1310 +
                    bl.b1340 +
                    bl.b1350 +
                    bl.b1360 +
                    bl.b1370 -
                    bl.b1320
                Next
                For Each bl In dbTimeFactorsBalanceDatum
                    bl.b1400 = bl.b1410 +
                    bl.b1420 +
                    bl.b1430 +
                    bl.b1450
                Next

                For Each bl In dbTimeFactorsCredit
                    bl.b1500 = bl.b1510 +
                    bl.b1520 +
                    bl.b1530 +
                    bl.b1540 +
                    bl.b1550
                Next
                For Each bl In dbPassives
                    bl.b1700 = bl.b1300 +
                    bl.b1400 +
                    bl.b1500
                Next

                For Each bl In dbTimeWinloseComercials
                    bl.b2100 = bl.b2110 -
                    bl.b2120
                Next
                For Each bl In dbProfitsProduct
                    bl.b2200 = bl.b2100 -
                    bl.b2210 -
                    bl.b2220
                Next
                For Each bl In dbTimeProfitNotaxes
                    bl.b2300 = bl.b2200 +
                    bl.b2310 +
                    bl.b2320 -
                    bl.b2330 +
                    bl.b2340 -
                    bl.b2350
                Next
                For Each bl In dbProfitLosses
                    bl.b2400 = bl.b2300 -
                    bl.b2410 +
                    bl.b2430 +
                    bl.b2450 -
                    bl.b2460
                Next

                For Each bl In dbResults
                    bl.b2500 = bl.b2400 +
                    bl.b2510 +
                    bl.b2520
                Next
            Catch ex As Exception
                Logger.Error("Ошибка при пересчете значений", ex)
            End Try
        End Sub


        ''' <summary>
        ''' Wraps SaveValues so a failure in one section is logged instead of ending the document
        ''' load.
        ''' </summary>
        Private Sub LoadValues(ByVal doc As XmlDoc, ByVal node As XmlNode)
            Try
                SaveValues(doc, node)
            Catch ex As Exception
                Logger.Error("Ошибка при сохранении значений", ex)
            End Try
        End Sub

        ''' <summary>
        ''' Walks every descendant of the section depth-first. For each element, the inner loop
        ''' calls ChangeValues once per map entry with that name, so a name listed twice is handled
        ''' twice. ChangeValues resolves the line itself, so both calls write the same value.
        ''' Children are visited whether or not the element matched, which lets nested items below a
        ''' total be found.
        ''' </summary>
        Private Sub SaveValues(doc As XmlDoc, node As XmlNode)

            For Each node1 As XmlNode In node.ChildNodes
                For Each nodeFactor In nodesToFactors
                    If (nodeFactor.Key = node1.Name) Then
                        ChangeValues(doc, node1)
                    End If
                Next
                SaveValues(doc, node1)
            Next
        End Sub

        Private Sub ChangeValues(doc As XmlDoc, node As XmlNode)
            ' Elements without attributes, such as text nodes, carry no values.
            If node Is Nothing OrElse node.Attributes Is Nothing Then Return

            Dim results = nodesToFactors.Where(Function(g) g.Key = node.Name).ToArray()

            Dim factorByNode As KeyValuePair(Of String, CFactorInfo)

            ' results has at least one entry, since SaveValues calls this only for names present
            ' in the map.
            factorByNode = results(0)
            If results.Length > 1 AndAlso node.ParentNode IsNot Nothing Then
                Dim result As KeyValuePair(Of String, CFactorInfo)

                ' A parent element whose name is not a key in the map matches no candidate, so
                ' the first entry stays.
                Dim parentNode = nodesToFactors.FirstOrDefault(Function(g) g.Key = node.ParentNode.Name)
                For Each res In results
                    result = res
                    ' If several candidates matched, the last one in map order would be kept.
                    If parentNode.Key IsNot Nothing AndAlso CInt(result.Value.Code) \ 100 = CInt(parentNode.Value.Code) \ 100 Then
                        factorByNode = result
                    End If
                Next
            End If

            ' Each attribute goes to the last period whose year fits: the current year, one year
            ' back, or two years back relative to the document's year. CorrectYear shifts a 1
            ' January period forward a year. For a document of year Y, both a period at the end of
            ' Y and one on 1 January of Y+1 count as current, and the later one in the list wins.
            ' When nothing fits, LastOrDefault gives the default DateTime.
            Dim curPeriod = Periods.LastOrDefault(Function(date1) date1.Date.Year = CorrectYear(date1, doc.Year))
            Dim prevPeriod = Periods.LastOrDefault(Function(date1) date1.Date.Year = CorrectYear(date1, doc.Year) - 1)
            Dim prevPeriodBefore = Periods.LastOrDefault(Function(date1) date1.Date.Year = CorrectYear(date1, doc.Year) - 2)
            ' СумПрдщ and СумПред both go to the previous period; if both are present, the later
            ' call overwrites the earlier. Missing attributes are passed as Nothing and skipped by
            ' the attribute overload.
            ChangeValues(doc, node.Attributes("СумОтч"), curPeriod, factorByNode.Value.Code)
            ChangeValues(doc, node.Attributes("СумПрдщ"), prevPeriod, factorByNode.Value.Code)
            ChangeValues(doc, node.Attributes("СумПред"), prevPeriod, factorByNode.Value.Code)
            ChangeValues(doc, node.Attributes("СумПрдшв"), prevPeriodBefore, factorByNode.Value.Code)

        End Sub

        ''' <summary>
        ''' Treats a 1 January date as the close of the year before it by raising the year it is
        ''' compared with: for base year Y it returns Y+1.
        ''' </summary>
        Private Function CorrectYear(date1 As DateTime, baseYear As Integer) As Integer
            If date1.Month = 1 AndAlso date1.Day = 1 Then
                Return baseYear + 1
            Else
                Return baseYear
            End If
        End Function
        ''' <summary>
        ''' Recomputes every total line of one row from its parts, in the same subtotal-first order
        ''' as Recompute. Because ChangeValues calls it after each stored value, a total read from
        ''' XML (such as Актив into b1600) is replaced by the sum of its parts straight away.
        ''' Example: b1110=10 and b1150=30 with the other parts zero give b1100=40; with b1200=60,
        ''' b1600 becomes 100.
        ''' </summary>
        Private Function ReComputeValues(row As FinanalizDataNbRow) As FinanalizDataNbRow
            row.b1100 = row.b1110 + row.b1120 + row.b1130 + row.b1140 + row.b1150 + row.b1160 + row.b1170 + row.b1180 + row.b1190
            row.b1200 = row.b1210 + row.b1220 + row.b1230 + row.b1240 + row.b1250 + row.b1260
            row.b1600 = row.b1100 + row.b1200
            row.b1300 = row.b1310 + row.b1340 + row.b1350 + row.b1360 + row.b1370 - row.b1320
            row.b1400 = row.b1410 + row.b1420 + row.b1430 + row.b1450
            row.b1500 = row.b1510 + row.b1520 + row.b1530 + row.b1540 + row.b1550
            row.b1700 = row.b1300 + row.b1400 + row.b1500
            row.b2100 = row.b2110 - row.b2120
            row.b2200 = row.b2100 - row.b2210 - row.b2220
            row.b2300 = row.b2200 + row.b2310 + row.b2320 - row.b2330 + row.b2340 - row.b2350
            row.b2400 = row.b2300 - row.b2410 + row.b2430 + row.b2450 - row.b2460
            row.b2500 = row.b2400 + row.b2510 + row.b2520
            Return row
        End Function
        ''' <summary>
        ''' Stores one attribute value in the first row of faData whose date_pick equals the period
        ''' and whose finanaliz_id is this analysis. Values that Decimal.TryParse rejects under the
        ''' current culture are skipped.
        ''' </summary>
        Private Sub ChangeValues(doc As XmlDoc, node As XmlAttribute, date1 As DateTime, factor As FCode)
            Dim xmlValue As Decimal
            If node Is Nothing Then Return
            If Not Decimal.TryParse(node.Value, xmlValue) Then
                Return
            End If
            Try
                For Each bl In faData.FinanalizDataNb
                    If (bl.date_pick = date1) AndAlso bl.finanaliz_id = faId Then
                        Dim cont = RecomputeBalanceAnnual(factor, xmlValue, bl, doc)
                        If Not cont Then
                            Exit For
                        End If
                        ' The column name is "b" followed by the line number. The value is scaled
                        ' by doc.Multiplier1C over MultiplierFa: 250 with Multiplier1C 1000 and a
                        ' divisor of 1000000 is stored as 0.25.
                        SetDbValue(bl, "b" & CInt(factor), Decimal.Divide(xmlValue * doc.Multiplier1C, MultiplierFa), DBTypeEnum.Decimal)
                        bl = ReComputeValues(bl)
                        ' Only the first matching row is changed.
                        Exit For
                    End If
                Next
            Catch ex As Exception
                Logger.Error("Ошибка при изменении значения показателя", ex)
            End Try
        End Sub

        Public Sub MergeDataSets()
            ' Copies faData back into the caller's dataset. With preserveChanges False, merged
            ' rows take faData's values over the source's, and tables or columns absent from the
            ' source are ignored rather than added. Call it after TryToLoad, since until then
            ' faData holds only the copy.
            faSource.Merge(faData, False, MissingSchemaAction.Ignore)
        End Sub

        Private Shared Logger As ILog = LogManager.GetLogger(GetType(XmlLoader1С))

        Dim dbTimeFactors As List(Of FinanalizDataNbRow) = New List(Of FinanalizDataNbRow)()
        Dim dbTimeFactorsAccumulate As List(Of FinanalizDataNbRow) = New List(Of FinanalizDataNbRow)()
        Dim dbBalances As List(Of FinanalizDataNbRow) = New List(Of FinanalizDataNbRow)()

        Dim dbTimeFactorsCapital As List(Of FinanalizDataNbRow) = New List(Of FinanalizDataNbRow)()
        Dim dbTimeFactorsBalanceDatum As List(Of FinanalizDataNbRow) = New List(Of FinanalizDataNbRow)()
        Dim dbTimeFactorsCredit As List(Of FinanalizDataNbRow) = New List(Of FinanalizDataNbRow)()
        Dim dbPassives As List(Of FinanalizDataNbRow) = New List(Of FinanalizDataNbRow)()

        Dim dbTimeWinloseComercials As List(Of FinanalizDataNbRow) = New List(Of FinanalizDataNbRow)()
        Dim dbProfitsProduct As List(Of FinanalizDataNbRow) = New List(Of FinanalizDataNbRow)()
        Dim dbTimeProfitNotaxes As List(Of FinanalizDataNbRow) = New List(Of FinanalizDataNbRow)()
        Dim dbProfitLosses As List(Of FinanalizDataNbRow) = New List(Of FinanalizDataNbRow)()
        Dim dbResults As List(Of FinanalizDataNbRow) = New List(Of FinanalizDataNbRow)()

        ''' <summary>
        ''' Working copy edited by the loader. faSource is the caller's dataset that MergeDataSets
        ''' updates, and faId selects the rows to change.
        ''' </summary>
        Dim faData As FInanalizDataNbDS = Nothing
        Dim faId As Guid
        Dim faSource As FInanalizDataNbDS
        Private _files As IList(Of String) = New List(Of String)

    End Class
End Namespace
