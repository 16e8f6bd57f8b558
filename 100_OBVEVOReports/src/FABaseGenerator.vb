' Builds HTML fragments for a financial-analysis report. Each Eval method maps an uppercase
' parameter name to a plain value, a table or a chart tag, using the analysis data for one
' procedure. Data comes through three lazily filled members: FADataCache loads the per-period
' rows, FACache loads the header row that the first period row points to, and FinAnalyzer wraps
' the same period rows. Curve sections write a date table through FillDateStructureHTML and then a
' chart through GenerateImage. Table sections build rows of six period cells with GetFormatedRows
' and pass them to AddString. Charts are emitted only when ImageLevel is All.
Imports OBVEVO.Common
Imports OBVEVO.Data
Imports OBVEVO.Data.BO.FA

Partial Public Class FABaseGenerator
	Inherits BaseGenerator
	''' <summary>
	''' Empty means the period rows are taken from the active analysis for ManProcID rather than
	''' from a specific analysis id; the constructor sets it once.
	''' </summary>
	Dim Finanalizid As System.Guid = System.Guid.Empty
	''' <summary>
	''' Both caches are filled on first read and never reset, so one generator instance keeps the
	''' data as it was at that first read.
	''' </summary>
	Private _FADataCache As FinanalizDS
	Private _FADataNbCache As FInanalizDataNbDS

	Private _FinAnalyzer As FinancialAnalyzer

	Protected Const NotImplemented As String = "<b>НЕ РЕАЛИЗОВАНО</b>"

	''' <summary>
	''' Despite its name, this property returns the per-period dataset backed by _FADataNbCache,
	''' while FACache uses _FADataCache; keep the two backing fields straight when editing.
	''' </summary>
	Protected ReadOnly Property FADataCache As FInanalizDataNbDS
		Get
			If _FADataNbCache Is Nothing Then
				' A non-empty id loads that analysis's period rows; otherwise the rows of the
				' active analysis for ManProcID are used.
				If Finanalizid <> Guid.Empty Then
					_FADataNbCache = FinanalizDataBO.GetList(Finanalizid)
				Else
					_FADataNbCache = FinanalizDataBO.GetActive(Me.ManProcID)
				End If

			End If
			Return _FADataNbCache
		End Get
	End Property

	Protected ReadOnly Property FACache As FinanalizDS
		Get
			If _FADataCache Is Nothing Then
				' Precondition: the period dataset must hold at least one row, because the header
				' id is read from row 0. The header is always found through that row, even when an
				' explicit analysis id was given.
				_FADataCache = FinanalizBO.GetById(FADataCache.FinanalizDataNb(0).finanaliz_id)
			End If

			Return _FADataCache
		End Get
	End Property

	Protected ReadOnly Property FinAnalyzer As FinancialAnalyzer
		Get
			If _FinAnalyzer Is Nothing Then
				' The analyzer is built over the same cached period dataset, so the first access
				' to FinAnalyzer also triggers the FADataCache load.
				_FinAnalyzer = New FinancialAnalyzer(FADataCache)
			End If
			Return _FinAnalyzer
		End Get
	End Property

	Public Sub New(ByVal DocId As Guid, ByVal AManProcID As Guid, ByVal AManagerID As Guid, ByVal ADeptorID As Guid, ByVal AProcedureID As Guid, ByVal AFinanalizID As Guid)
		' The remaining base arguments are fixed here, so callers of this constructor cannot vary
		' them.
		MyBase.New(DocId, AManProcID, AManagerID, ADeptorID, AProcedureID, False, Date.MinValue, False)
		Me.Finanalizid = AFinanalizID

	End Sub

	''' <summary>
	''' Методы расчёта значений вещественных переменных
	''' </summary>
	''' <param name="paramName"></param>
	''' <returns></returns>
	''' <remarks></remarks>
	Protected Function EvalBaseParams(ByVal paramName As String) As String
		' Matching is case-insensitive through ToUpper, and any name not listed returns an empty
		' string rather than failing.
		Dim result As String = String.Empty
		Select Case paramName.ToUpper
			Case "FINANALIZ.UNIT"
				' Reads header row 0, so this requires FACache to have resolved a header for the
				' first period row.
				result = FACache.Finanaliz(0).unit
			Case "FINANALIZ.GENONDATE"
				' A null creation date leaves the result empty instead of formatting a missing
				' value.
				If Not FACache.Finanaliz(0).IsNull("date_created") Then
					result = Common.Util.GetDate(FACache.Finanaliz(0).date_created, Util.DateFormat.LongMonth)
				End If	'Дата расчёта финанализа
			Case "FINANALIZ.PERIOD.BEGIN"
				' Format "d" uses the current culture's short date pattern, so the output depends
				' on the thread culture.
				result = Me.FinAnalyzer.BeginAnalisysDate.ToString("d")
			Case "FINANALIZ.PERIOD.END"
				result = Me.FinAnalyzer.EndAnalisysDate.ToString("d")
			Case "FINANALIZ.REQUIREDACTIVES"
				' The string keys select series inside FinancialAnalyzer; a key it does not know
				' is resolved there, not here.
				result = Me.FinAnalyzer.GetEndValue("ExtrafloatingAssets").ToString
			Case "FINANALIZ.NDS"
				result = Me.FinAnalyzer.GetEndValue("NDS").ToString
			Case "FINANALIZ.DEBITORDEBTS"
				result = Me.FinAnalyzer.GetEndValue("LongtermReceivableAccounts").ToString
			Case "FINANALIZ.PROPERTYTOSELL"
				result = Me.FinAnalyzer.GetEndValue("BankruptEstate").ToString
			Case "FINANALIZ.COST"
				' Cost and receipt figures come from GetTotalForZMU, while the balance items above
				' use GetEndValue.
				result = Me.FinAnalyzer.GetTotalForZMU("PrimeCost").ToString
			Case "FINANALIZ.VARIABLE_COST"
				result = Me.FinAnalyzer.GetTotalForZMU("VariableCost").ToString
			Case "FINANALIZ.CONSTANT_COST"
				result = Me.FinAnalyzer.GetTotalForZMU("ConstantCost").ToString
			Case "FINANALIZ.RECEIPTS"
				result = Me.FinAnalyzer.GetTotalForZMU("NetReceipt").ToString
		End Select

		Return result

	End Function

	Protected Function EvalBaseCoef(ByVal paramName As String) As String

		' With no states there is nothing to tabulate or chart, so the method returns early,
		' before paramName is parsed at all.
		If FinAnalyzer.GetStatesCount = 0 Then
			Return String.Empty
		End If

		Dim sb As New Text.StringBuilder
		' Only the segment after the first dot is used, so "X.TF1" selects "TF1". A name without a
		' dot makes the index 1 fail with an exception.
		Dim fieldName As String = paramName.ToUpper.Split(".")(1)

		' An unmatched code falls through and returns an empty string.
		Select Case fieldName

			Case "TF1" 'Величина активов 
				Dim a = FinAnalyzer.GetTotalCurvePoints("TotalAssets")
				' Every case follows the same two-step pattern: a date table of the series first,
				' then the chart, which is appended only when images are enabled and there are at
				' least two points.
				FillDateStructureHTML(sb, a, False, False)
				GenerateImage(sb, "tf1", a, False, False)
			Case "TF2" 'Величина активов, вовлекаемых в выручку от основной деятельности
				Dim a = FinAnalyzer.GetTotalCurvePoints("CorrectedExtrafloatingAssets")
				FillDateStructureHTML(sb, a, False, False)
				GenerateImage(sb, "tf2", a, False, False)
			Case "TF3" 'Величина текущих активов
				Dim a = FinAnalyzer.GetTotalCurvePoints("FloatingAssets")
				FillDateStructureHTML(sb, a, False, False)
				GenerateImage(sb, "tf3", a, False, False)
			Case "TF4" 'Величина дебиторской задолженности
				Dim a = FinAnalyzer.GetTotalCurvePoints("LongtermReceivableAccounts")
				FillDateStructureHTML(sb, a, False, False)
				GenerateImage(sb, "tf4", a, False, False)
			Case "TF5" 'Величина быстро реализуемых активов
				Dim a = FinAnalyzer.GetTotalCurvePoints("QuickAssets")
				FillDateStructureHTML(sb, a, False, False)
				GenerateImage(sb, "tf5", a, False, False)
			Case "TF6" 'Величина быстро реализуемых активов (дебиторская задолженность не включается)
				Dim a = FinAnalyzer.GetTotalCurvePoints("QuickFloatingAssets")
				FillDateStructureHTML(sb, a, False, False)
				GenerateImage(sb, "tf6", a, False, False)
			Case "TF7" 'Величина краткосрочной дебиторской задолженности
				Dim a = FinAnalyzer.GetTotalCurvePoints("ShorttermReceivableAccounts")
				FillDateStructureHTML(sb, a, False, False)
				GenerateImage(sb, "tf7", a, False, False)
			Case "TF8" 'Величина возвратных активов (только являющихся оборотными)
				Dim a = FinAnalyzer.GetTotalCurvePoints("PotentiallyReturnableFloatingAssets")
				FillDateStructureHTML(sb, a, False, False)
				GenerateImage(sb, "tf8", a, False, False)
			Case "TF9" 'Величина внутренних источников финансирования
				Dim a = FinAnalyzer.GetTotalCurvePoints("InternalFunds")
				FillDateStructureHTML(sb, a, False, False)
				GenerateImage(sb, "tf9", a, False, False)
			Case "TF10" 'Величина обязательств
				Dim a = FinAnalyzer.GetTotalCurvePoints("Obligations")
				FillDateStructureHTML(sb, a, False, False)
				GenerateImage(sb, "tf10", a, False, False)
			Case "TF11" 'Величина долгосрочных обязательств
				Dim a = FinAnalyzer.GetTotalCurvePoints("LongtermObligations")
				FillDateStructureHTML(sb, a, False, False)
				GenerateImage(sb, "tf11", a, False, False)
			Case "TF12" 'Величина краткосрочных обязательств
				Dim a = FinAnalyzer.GetTotalCurvePoints("CurrentObligations")
				FillDateStructureHTML(sb, a, False, False)
				GenerateImage(sb, "tf12", a, False, False)
			Case "TF13" 'Величина чистой выручки
				Dim a = FinAnalyzer.GetTotalCurvePoints("NetReceipt")
				FillDateStructureHTML(sb, a, False, False)
				GenerateImage(sb, "tf13", a, False, False)
			Case "TF14" 'Величина валовой выручки
				Dim a = FinAnalyzer.GetTotalCurvePoints("GrossReceipt")
				FillDateStructureHTML(sb, a, False, False)
				GenerateImage(sb, "tf14", a, False, False)
			Case "TF15" 'Величина средне-месячной выручки за период
				Dim a = FinAnalyzer.GetTotalCurvePoints("MonthlyAveragedReceipt")
				' TF15 is the only series in this method that passes True as the second flag to
				' FillDateStructureHTML and charts with FormatWithScale.
				FillDateStructureHTML(sb, a, False, True)
				GenerateImage(sb, "tf15", a, True, False)
			Case "TF16" 'Величина чистой прибыли
				Dim a = FinAnalyzer.GetTotalCurvePoints("NetProfit")
				FillDateStructureHTML(sb, a, False, False)
				GenerateImage(sb, "tf16", a, False, False)
		End Select

		Return sb.ToString

	End Function

	''' <summary>
	''' Uses the same guard, parsing and table-then-chart pattern as EvalBaseCoef. All four
	''' coefficients are charted with FormatWithScale set.
	''' </summary>
	Protected Function EvalSolvencyCoef(ByVal paramName As String) As String

		If FinAnalyzer.GetStatesCount = 0 Then
			Return String.Empty
		End If

		Dim sb As New Text.StringBuilder
		Dim fieldName As String = paramName.ToUpper.Split(".")(1)

		Select Case fieldName

			Case "TF17" 'Коэфициент абсолютной ликвидности
				Dim a = FinAnalyzer.GetTotalCurvePoints("AbsoluteLiquidityCoef")
				FillDateStructureHTML(sb, a, False, False)
				GenerateImage(sb, "tf17", a, True, False)
			Case "TF18" 'Коэфициент текущей ликвидности
				Dim a = FinAnalyzer.GetTotalCurvePoints("CurrentLiquidityCoef")
				FillDateStructureHTML(sb, a, False, False)
				GenerateImage(sb, "tf18", a, True, False)
			Case "TF19" 'Коэфициент обеспеченности обязательств
				Dim a = FinAnalyzer.GetTotalCurvePoints("ObligationSecurityCoef")
				FillDateStructureHTML(sb, a, False, False)
				GenerateImage(sb, "tf19", a, True, False)
			Case "TF20" 'Коэфициент текущей платёжеспособности
				Dim a = FinAnalyzer.GetTotalCurvePoints("CurrentSolvencyCoef")
				FillDateStructureHTML(sb, a, False, False)
				GenerateImage(sb, "tf20", a, True, False)
		End Select

		Return sb.ToString

	End Function

	Protected Function EvalStabilityCoef(ByVal paramName As String) As String

		If FinAnalyzer.GetStatesCount = 0 Then
			Return String.Empty
		End If

		Dim sb As New Text.StringBuilder
		Dim fieldName As String = paramName.ToUpper.Split(".")(1)

		Select Case fieldName

			Case "TF21" 'Коэфициент автономии
				Dim a = FinAnalyzer.GetTotalCurvePoints("AutonomyCoef")
				FillDateStructureHTML(sb, a, False, False)
				GenerateImage(sb, "tf21", a, True, False)
			Case "TF22" 'Коэфициент обеспеченности собственными оборотными средствами
				Dim a = FinAnalyzer.GetTotalCurvePoints("InternalFundsSecurityCoef")
				FillDateStructureHTML(sb, a, False, False)
				GenerateImage(sb, "tf22", a, True, False)
			Case "TF23" 'Доля просроченной задолженности
				Dim a = FinAnalyzer.GetTotalCurvePoints("ExpiredDebtsFraction")
				' In this file, every series charted with FormatAsPercent also passes True as the
				' first flag to FillDateStructureHTML. TF23 here, and TF25, TF26, TF36_1 and
				' TF37_1 elsewhere, keep the table and the chart consistent.
				FillDateStructureHTML(sb, a, True, False)
				GenerateImage(sb, "tf23", a, False, True)
			Case "TF24" 'Доля дебиторской задолженности
				Dim a = FinAnalyzer.GetTotalCurvePoints("ReceivableAccountsFraction")
				FillDateStructureHTML(sb, a, False, False)
				GenerateImage(sb, "tf24", a, True, False)
		End Select

		Return sb.ToString

	End Function

	Protected Function EvalActivityCoef(ByVal paramName As String) As String

		If FinAnalyzer.GetStatesCount = 0 Then
			Return String.Empty
		End If

		Dim sb As New Text.StringBuilder
		Dim fieldName As String = paramName.ToUpper.Split(".")(1)

		Select Case fieldName
			' Both return-ratio series are treated as percentages in the table and in the chart.
			Case "TF25" 'Рентабельности активов (за анализируемый период) - ROA 
				Dim a = FinAnalyzer.GetTotalCurvePoints("ROA")
				FillDateStructureHTML(sb, a, True, False)
				GenerateImage(sb, "tf25", a, False, True)
			Case "TF26" 'Рентабельности продаж чистой прибыли 
				Dim a = FinAnalyzer.GetTotalCurvePoints("NetProfitNorm")
				FillDateStructureHTML(sb, a, True, False)
				GenerateImage(sb, "tf26", a, False, True)
		End Select

		Return sb.ToString
	End Function

	Protected Function EvalFictbankruptCoef(ByVal paramName As String) As String

		If FinAnalyzer.GetStatesCount = 0 Then
			Return String.Empty
		End If

		Dim sb As New Text.StringBuilder
		Dim fieldName As String = paramName.ToUpper.Split(".")(1)

		Select Case fieldName
			Case "TF30" 'Коэффициент обеспеченности обязательств собственными средствами
				Dim a = FinAnalyzer.GetTotalCurvePoints("ObligationsSecurityTotalCoef")
				FillDateStructureHTML(sb, a, False, False)
				GenerateImage(sb, "tf30", a, True, False)
			Case "TF31" 'Коэффициент текущей платежеспособности с учетом возвратных/ только дебиторской задолженности
				Dim a = FinAnalyzer.GetTotalCurvePoints("ObligationsSecurityFloatingCoef")
				FillDateStructureHTML(sb, a, False, False)
				GenerateImage(sb, "tf31", a, True, False)
			Case "TF32" 'Наличие совокупных пассивов существенно меньше или превышает величину уставного капитала
				' Unlike the other coefficients in this method, this series is charted without
				' scaling.
				Dim a = FinAnalyzer.GetTotalCurvePoints("NetAssets")
				FillDateStructureHTML(sb, a, False, False)
				GenerateImage(sb, "tf32", a, False, False)
		End Select

		Return sb.ToString

	End Function

       Protected Function EvalAssets(ByVal paramName As String) As String

           If FinAnalyzer.GetStatesCount = 0 Then
               Return String.Empty
           End If

           ' Every table section opens with this header and must append headerEnd itself.
           Dim headerStart As String = "<table border=""1"" cellspacing=""0"" cellpadding=""3"">"
           Dim headerEnd As String = "</table>"
           Dim sb As New Text.StringBuilder
           Dim fieldName As String = paramName.ToUpper.Split(".")(1)
           Select Case fieldName
               Case "TF27" 'Имущество в составе отдельных активов 
                   ' The date row list and each value row list come from the same period rows in
                   ' the same order. Their chunks of six periods therefore line up index for index
                   ' when AddString combines them.
                   Dim rows As ArrayList = GetFormatedRows("date_pick", "Периоды")
                   ' The style defines the inner classes that GetFormatedRows puts on every
                   ' caption and date cell.
                   Dim stl As String = "<style type=""text/css"">" & _
                                       "TABLE.inner{border:none; border-collapse: collapse;border-top-color:white;}" & _
                                       "TD.inner {border:none; border-top:solid 1.0pt;border-top-color:grey;} " & _
                                       "TD.firstrow{border:none;}" & _
                                       "</style>"
                   sb.Append(stl)
                   sb.Append("<br><br><b>Активы</b><br>")
                   sb.Append(headerStart)
                   Dim cap As String = "<b>1. Внеоборотные активы</b>"
                   ' fmtFraction with base "b1600" makes each cell show the value together with
                   ' its share of b1600 for the same period.
                   Dim InpRows = GetFormatedRows("b1100", "Значение <br>(уд. вес, %)", True, "b1600")
                   AddString(cap, sb, rows, InpRows)

                   cap = "Нематериальные активы"
                   InpRows = GetFormatedRows("b1110", "Значение <br>(уд. вес, %)", True, "b1600")
                   AddString(cap, sb, rows, InpRows)
                   cap = "Основные средства"
                   InpRows = GetFormatedRows("b1150", "Значение <br>(уд. вес, %)", True, "b1600")
                   AddString(cap, sb, rows, InpRows)
                   cap = "Дох. вложения в мат. ценности"
                   InpRows = GetFormatedRows("b1160", "Значение <br>(уд. вес, %)", True, "b1600")
                   AddString(cap, sb, rows, InpRows)
                   cap = "Долгоср. фин. вложения"
                   InpRows = GetFormatedRows("b1170", "Значение <br>(уд. вес, %)", True, "b1600")
                   AddString(cap, sb, rows, InpRows)
                   cap = "Отложенные налоговые активы"
                   InpRows = GetFormatedRows("b1180", "Значение <br>(уд. вес, %)", True, "b1600")
                   AddString(cap, sb, rows, InpRows)

                   cap = "<b>2. Оборотные активы</b>"
                   InpRows = GetFormatedRows("b1200", "Значение <br>(уд. вес, %)", True, "b1600")
                   AddString(cap, sb, rows, InpRows)
                   cap = "Запасы"
                   InpRows = GetFormatedRows("b1210", "Значение <br>(уд. вес, %)", True, "b1600")
                   AddString(cap, sb, rows, InpRows)
                   cap = "НДС"
                   InpRows = GetFormatedRows("b1220", "Значение <br>(уд. вес, %)", True, "b1600")
                   AddString(cap, sb, rows, InpRows)
                   cap = "Дебиторская задолженность"
                   InpRows = GetFormatedRows("b1230", "Значение <br>(уд. вес, %)", True, "b1600")
                   AddString(cap, sb, rows, InpRows)
                   cap = "Краткоср. фин. вложения"
                   InpRows = GetFormatedRows("b1240", "Значение <br>(уд. вес, %)", True, "b1600")
                   AddString(cap, sb, rows, InpRows)
                   cap = "Денежные средства"
                   InpRows = GetFormatedRows("b1250", "Значение <br>(уд. вес, %)", True, "b1600")
                   AddString(cap, sb, rows, InpRows)
                   cap = "Прочие оборотные активы"
                   InpRows = GetFormatedRows("b1260", "Значение <br>(уд. вес, %)", True, "b1600")
                   AddString(cap, sb, rows, InpRows)

                   cap = "<b>Совокупные активы</b>"
                   ' Because the field equals the base name, GetFormatedRows shows b1600 itself
                   ' with a share of exactly 100.
                   InpRows = GetFormatedRows("b1600", "Значение <br>(уд. вес, %)", True, "b1600")
                   AddString(cap, sb, rows, InpRows)
                   sb.Append(headerEnd)
               Case "TF28" 'Состав имущества должника
                   ' TF28 and TF29 pass no fraction flag, so their cells carry values only, with
                   ' -1.0 given as the share.
                   Dim rows As ArrayList = GetFormatedRows("date_pick", "Отчётный период")
                   sb.Append(headerStart)
                   Dim cap As String = "Собственный капитал"
                   Dim InpRows = GetFormatedRows("b1300", "Значение")
                   AddString(cap, sb, rows, InpRows)
                   cap = "Заемный капитал"
                   ' TF28_loan_capital is not a column. GetFormatedRows computes it as b1400 +
                   ' b1500 for each period.
                   InpRows = GetFormatedRows("TF28_loan_capital", "Значение")
                   AddString(cap, sb, rows, InpRows)
                   cap = "ВСЕГО"
                   InpRows = GetFormatedRows("b1700", "Значение")
                   AddString(cap, sb, rows, InpRows)
                   sb.Append(headerEnd)
               Case "TF29" 'Причины увеличения или уменьшения стоимости имущества
                   Dim rows As ArrayList = GetFormatedRows("date_pick", "Период")
                   sb.Append("<br><br><b>Пассивы</b><br>")
                   sb.Append(headerStart)
                   Dim cap As String = "<b>Капитал и резервы</b>"
                   Dim InpRows = GetFormatedRows("b1300", "Значение")
                   AddString(cap, sb, rows, InpRows)
                   cap = "Уставный капитал"
                   InpRows = GetFormatedRows("b1310", "Значение")
                   AddString(cap, sb, rows, InpRows)
                   cap = "Собственные акции, выкупленные у акционеров"
                   InpRows = GetFormatedRows("b1320", "Значение")
                   AddString(cap, sb, rows, InpRows)
                   cap = "Переоценка внеоборотных активов"
                   InpRows = GetFormatedRows("b1340", "Значение")
                   AddString(cap, sb, rows, InpRows)
                   cap = "Добавочный капитал (без переоценки)"
                   InpRows = GetFormatedRows("b1350", "Значение")
                   AddString(cap, sb, rows, InpRows)
                   cap = "Резервный капитал"
                   InpRows = GetFormatedRows("b1360", "Значение")
                   AddString(cap, sb, rows, InpRows)
                   cap = "Нераспр. прибыль (непокрытый убыток)"
                   InpRows = GetFormatedRows("b1370", "Значение")
                   AddString(cap, sb, rows, InpRows)
                   cap = "<b>Долгосрочные обязательства</b>"
                   InpRows = GetFormatedRows("b1400", "Значение")
                   AddString(cap, sb, rows, InpRows)
                   cap = "<b>Краткосрочные обязательства</b>"
                   InpRows = GetFormatedRows("b1500", "Значение")
                   AddString(cap, sb, rows, InpRows)
                   cap = "Кредиторская задолженность"
                   InpRows = GetFormatedRows("b1520", "Значение")
                   AddString(cap, sb, rows, InpRows)
                   cap = "Заемные средства"
                   InpRows = GetFormatedRows("b1510", "Значение")
                   AddString(cap, sb, rows, InpRows)
                   cap = "<b>Совокупные пассивы</b>"
                   InpRows = GetFormatedRows("b1700", "Значение")
                   AddString(cap, sb, rows, InpRows)
                   sb.Append(headerEnd)
               Case "TF33"
                   Dim rows As ArrayList = GetFormatedRows("date_pick", "Баланс. стоим. на")
                   sb.Append(headerStart)
                   Dim cap As String = "<b>Основные средства</b>"
                   ' Here the shares are taken against b1150 + b1130 + b1140, not against total assets.
                   Dim InpRows = GetFormatedRows("b1150", "Значение <br>(уд. вес, %)", True, "vsego")
                   AddString(cap, sb, rows, InpRows)
                   cap = "<b>Нематериальные поисковые активы</b>"
                   InpRows = GetFormatedRows("b1130", "Значение <br>(уд. вес, %)", True, "vsego")
                   AddString(cap, sb, rows, InpRows)
                   cap = "<b>Материальные поисковые активы</b>"
                   InpRows = GetFormatedRows("b1140", "Значение <br>(уд. вес, %)", True, "vsego")
                   AddString(cap, sb, rows, InpRows)
                   cap = "<b>ВСЕГО</b>"
                   ' For the "vsego" row, GetFormatedRows replaces the value with the sum of the
                   ' three rows above and sets the share to 100. For example, 300 + 50 + 150 shows
                   ' 500 at 100.00, and the 300 row shows 60.00.
                   InpRows = GetFormatedRows("vsego", "Значение <br>(уд. вес, %)", True, "vsego")
                   AddString(cap, sb, rows, InpRows)
                   sb.Append(headerEnd)
           End Select

           Return sb.ToString

       End Function

	Protected Function EvalLiabilities(ByVal paramName As String) As String

		If FinAnalyzer.GetStatesCount = 0 Then
			Return String.Empty
		End If
           ' TF34 and TF35 are built from other sources and do not use GetFormatedRows; the
           ' remaining cases use it the same way EvalAssets does.
           Dim headerStart As String = "<table border=""1"" cellspacing=""0"" cellpadding=""3"">"
           Dim headerEnd As String = "</table>"
		Dim sb As New Text.StringBuilder
		Dim fieldName As String = paramName.ToUpper.Split(".")(1)
		Select Case fieldName
			Case "TF34" 'Дебиторы должника
				sb.Append(headerStart)
				' The six header columns must match the cells produced by GetDebitorTable, which
				' supplies the body rows.
				sb.Append("<tr align=""center""><td width=""10%"">" & _
						  "№ п/п" & _
						  "</td><td width=""30%"">" & _
						  "Наименование дебитора" & _
						  "</td><td width=""15%"">" & _
						  "Сумма задолженности (тыс. руб.)" & _
						  "</td><td width=""15%"">" & _
						  "Доля в общей задолженности (%)" & _
						  "</td><td width=""15%"">" & _
						  "Средства, полученные от&#xA0;взыскания задолженности (тыс. руб.)" & _
						  "</td><td width=""15%"">" & _
						  "Примечание" & _
						  "</td></tr>")
				sb.Append(Me.GetDebitorTable(True, True))
				sb.Append("</table>")
                   If ImageLevel = ImageGenerationLevel.All Then
                       Dim nbs As New NameValueSeries
                       ' Debtor figures for the chart are loaded fresh for ManProcID,
                       ' independently of the cached analysis rows.
                       Dim dds = OBVEVO.Data.BO.DeptorDebtsBO.GetDeptors(ManProcID, False)
                       Dim nm As String
                       Dim v As Double
                       For Each deb As DeptorsDebtDS.DeptorsDebtRow In dds.DeptorsDebt
                           nm = String.Empty
                           v = 0
                           ' A null name becomes an empty label and a null sum becomes 0, so every
                           ' debtor row adds one entry to the series.
                           If Not deb.IsDebitorNameNull Then nm = deb.DebitorName
                           If Not deb.IsSummNull Then v = deb.Summ
                           nbs.Add(nm, v)
                       Next

                       ' The chart needs at least two debtors. With fewer entries only the table
                       ' is emitted.
                       If nbs.Count >= 2 Then
                           sb.Append(Me.CreateImageTag(CreateD(" ", nbs, SupportFolderName, "tf34", False, False, True, False, False), 640, 240))
                       End If
                   End If
			Case "TF35" 'Кредиторы должника
				' The whole creditor block, markup included, comes from FinAnalyzer.GetTF35.
				sb.Append(FinAnalyzer.GetTF35(ManProcID).ToString)
			Case "TF36" 'Имущество, полученное должником в долг
				Dim rows As ArrayList = GetFormatedRows("date_pick", "Период")
				sb.Append(headerStart)
				Dim cap As String = "Долгосрочные заемные средства"
				Dim InpRows = GetFormatedRows("b1410", "Значение")
				AddString(cap, sb, rows, InpRows)
				cap = "Прочие долгосрочные обязательства"
				InpRows = GetFormatedRows("b1450", "Значение")
				AddString(cap, sb, rows, InpRows)
				cap = "Краткосрочные заемные средства"
				InpRows = GetFormatedRows("b1510", "Значение")
				AddString(cap, sb, rows, InpRows)
				cap = "Кредиторская задолженность"
				InpRows = GetFormatedRows("b1520", "Значение")
				AddString(cap, sb, rows, InpRows)
				cap = "Доходы будущих периодов"
				InpRows = GetFormatedRows("b1530", "Значение")
				AddString(cap, sb, rows, InpRows)
                   cap = "Прочие обязательства"
                   InpRows = GetFormatedRows("b1550", "Значение")
                   AddString(cap, sb, rows, InpRows)
                   cap = "<b>ВСЕГО</b>"
                   ' TF36_VSEGO is computed in GetFormatedRows and also adds b1540 and b1430,
                   ' which have no row of their own in this table.
                   InpRows = GetFormatedRows("TF36_VSEGO", "Значение")
                   AddString(cap, sb, rows, InpRows)
                   sb.Append(headerEnd)
			Case "TF36_1" 'Соотношение объемов имущества, полученного должником в долг 
				Dim a = FinAnalyzer.GetTotalCurvePoints("DebtsFraction")
				FillDateStructureHTML(sb, a, True, False)
				GenerateImage(sb, "tf36_1", a, False, True)
			Case "TF37"
				Dim rows As ArrayList = GetFormatedRows("date_pick", "Период")
				sb.Append(headerStart)
				Dim cap As String = "Кредиторская задолженность"
				Dim InpRows = GetFormatedRows("b1520", "Значение")
				AddString(cap, sb, rows, InpRows)
				cap = "<b>ВСЕГО</b>"
				' TF37_VSEGO evaluates to b1520 alone, so this total row repeats the row above it.
				InpRows = GetFormatedRows("TF37_VSEGO", "Значение")
				AddString(cap, sb, rows, InpRows)
				sb.Append(headerEnd)
			Case "TF37_1" 'Рассчитывается как отношение кредиторской задолженности за отчётный период к краткосрочный обязательствам (в целом). Результат выводится в процентах.
				Dim a = FinAnalyzer.GetTotalCurvePoints("ShorttermDebtsFraction")
				FillDateStructureHTML(sb, a, True, False)
				GenerateImage(sb, "tf37_1", a, False, True)
		End Select

		Return sb.ToString
	End Function

	''' <summary>
	''' Builds the TF38 chart from the receipt, variable cost and constant cost totals together with
	''' the unit. It does not check the state count first.
	''' </summary>
	Protected Function EvalOperatedActivity() As String
		' When images are not fully enabled this returns Nothing rather than an empty string, so
		' callers must accept Nothing.
		If ImageLevel = ImageGenerationLevel.All Then
			Dim sb As New Text.StringBuilder
			Dim a As New CrossValue(FinAnalyzer.GetTotalForZMU("NetReceipt"), _
									FinAnalyzer.GetTotalForZMU("VariableCost"), _
									FinAnalyzer.GetTotalForZMU("ConstantCost"), _
									FACache.Finanaliz(0).unit)
			sb.Append(Me.CreateImageTag(CreateD(" ", a, SupportFolderName, "tf38", False, False, False, True, True), 640, 480))
			Return sb.ToString
		End If
		Return Nothing
	End Function

	Protected Sub GenerateImage(ByVal output As Text.StringBuilder, _
						   ByVal name As String, _
						   ByVal data As DateValueSeries, _
						   Optional ByVal FormatWithScale As Boolean = False, _
						   Optional ByVal FormatAsPercent As Boolean = False)
		' A series with fewer than two points produces no chart, and output is left unchanged.
		If ImageLevel = ImageGenerationLevel.All AndAlso data.Count >= 2 Then
			output.Append(Me.CreateImageTag(CreateD(" ", data, SupportFolderName, name, _
											FormatWithScale, FormatAsPercent, _
											False, True, False), 640, 480))
		End If
	End Sub

	''' <summary>
	''' Returns one HTML row string per group of six periods for a single field. Each row starts
	''' with the caption cell, and the last group is padded when it is short. The special key
	''' "date_pick" yields the date header rows. The computed keys TF27_deb_zadolzh,
	''' TF28_loan_capital, TF36_VSEGO and TF37_VSEGO are derived from several columns, and any other
	''' name is read as a column of the period row.
	''' </summary>
	Public Function GetFormatedRows(ByVal fieldName1 As String, Optional ByVal caption As String = "Значение", Optional ByVal fmtFraction As Boolean = False, Optional ByVal fracBasename As String = "vsego") As ArrayList
		Dim rows As New ArrayList
		Dim curfld As FInanalizDataNbDS.FinanalizDataNbRow
		Dim val As String = ""
		Dim value As Double = 0.0
		Dim rc As Integer = 0
		val = "<tr><td class=inner width=100 align=center>" & caption & "</td>"
		For Each curfld In Me.FADataCache.FinanalizDataNb
			rc = rc + 1
			' b is True on every sixth period, which marks where the current row is closed and
			' stored.
			Dim b As Boolean = (rc Mod 6 = 0)
			Dim sEndline As String = "</tr>" & vbNewLine
			' Date cells use dd.MM.yy. The GoTo skips value formatting but still reaches the
			' row-closing logic at NoData.
			If fieldName1 = "date_pick" Then
				val = val & "<td class=inner width=100 align=center>" & curfld.date_pick.ToString("dd.MM.yy") & "</td>"
				' Date rows close themselves here. Value rows instead pass b to GetDateInHtml.
				If b Then
					val = val & sEndline
				End If
				GoTo NoData
			End If
			If fieldName1 = "TF27_deb_zadolzh" Then
				value = curfld.b1230
			ElseIf fieldName1 = "TF28_loan_capital" Then
				' Computed keys skip the rounding in the generic branch. Only TF37_VSEGO and
				' TF36_VSEGO map NaN or infinity to 0.
				value = curfld.b1400 + _
						curfld.b1500
			ElseIf fieldName1 = "TF37_VSEGO" Then
				value = curfld.b1520
				If (Double.IsNaN(value) OrElse Double.IsInfinity(value)) Then value = 0
			ElseIf fieldName1 = "TF36_VSEGO" Then
				value = curfld.b1410 + curfld.b1450 + curfld.b1510 + curfld.b1520 + curfld.b1530 _
				+ (curfld.b1540 + curfld.b1430) + curfld.b1550
				If (Double.IsNaN(value) OrElse Double.IsInfinity(value)) Then value = 0
			Else
				' The base names read as 0 here. They receive a real value only when fmtFraction
				' is True, so without fractions a "b1600" or "vsego" row shows 0 in every period.
				If fieldName1 = "vsego" OrElse fieldName1 = "b1600" Then
					value = 0.0
				Else
					' The field is read by column name from the period row, so the name must be an
					' existing column of that row.
					value = CType(curfld.Item(fieldName1), Double)
				End If
				If (Double.IsNaN(value) OrElse Double.IsInfinity(value)) Then value = 0
				' Values are rounded to 2 places after NaN and infinity have been turned into 0.
				value = Math.Round(value, 2)
			End If

			' The share is value as a percentage of the base field, rounded to 2 places. With
			' value 250 and b1600 = 1000 it shows 25.00. fracBasename "vsego" uses b1150 + b1130 + b1140 as
			' the base and "b1600" uses b1600. Any other name leaves the base at 0.
			If fmtFraction Then
				Dim valueD As Double = 0
				If (fracBasename = "vsego") Then
					valueD = curfld.b1150 + curfld.b1130 + curfld.b1140
				ElseIf (fracBasename = "b1600") Then
					valueD = curfld.b1600
				End If
				Dim v As Double = 100.0 * value / valueD
				' A zero base gives NaN or infinity, which is shown as a share of 0.
				If (Double.IsNaN(v) OrElse Double.IsInfinity(v)) Then v = 0
				v = Math.Round(v, 2)
				' For the base row itself, the computed share is overridden to 100 and the
				' displayed value becomes the base.
				If fieldName1 = "vsego" OrElse fieldName1 = "b1600" Then
					v = 100.0
					value = valueD
				End If
				val = val & GetDateInHtml(value, b, v)
			Else
				' -1.0 is passed as the share where no fraction is requested.
				val = val & GetDateInHtml(value, b, -1.0)
			End If
NoData:
			' After each sixth period, the finished row is stored and a new row is started with
			' the caption cell again.
			If b Then
				rows.Add(val)
				val = "<tr ><td class=inner width=100 align=center>" & caption & "</td>"
			End If
		Next
		' A trailing partial group is closed here. For example, 8 periods give one full row and
		' then 2 cells padded by a cell with colspan 4. With fewer than six periods in total no
		' padding is added. Zero periods return an empty list.
		If ((rc Mod 6) <> 0) Then
			If (rows.Count > 0) Then
				val = val & "<td class=inner colspan=" & CType((6 - (rc Mod 6)), String) & ">&nbsp;</td>"
			End If
               val = val & "</tr>" & vbNewLine
			rows.Add(val)
		End If
		Return rows
	End Function


End Class
