' Computes a manager's fee for three procedure types and renders the calculation as an XML
' fragment. Callers fill an Input and call CalculateFee or GetManagerFeeFormulaXml.
' CalculateBySFOMSFORM picks one of three calculators by procedure-type GUID, and each writes the
' unrounded fee, a readable formula and the base amounts into an Output. The liquidation and
' bankruptcy paths read creditor claims and payments through the data-layer BO classes, using a
' calculation date as the cut-off. The class has no instance fields, so the lazily created
' singleton and any separately constructed instance behave the same.
Imports OBVEVO.Data
Imports OBVEVO.Data.BO
Imports OBVEVO.Common
Imports OBVEVO.Common.CS

Public Class ManagerFeeN

#Region "Singleton"
    Public Sub New()
    End Sub
    ''' <summary>
    ''' The instance is created on first access. The public constructor still allows other
    ''' instances, which carry no state of their own.
    ''' </summary>
    Public Shared ReadOnly Property Instance() As ManagerFeeN
        Get
            If _instance Is Nothing Then _instance = New ManagerFeeN()
            Return _instance
        End Get
    End Property
    Private Shared _instance As ManagerFeeN = Nothing
#End Region

    'Вознаграждение ССУ (фиксированная сумма)
    Private Const feeSimple As Double = 30000.0
    'ССУ при реструктуризации
    Private Const feeResoluteSimple As Double = 30000.0
    'Вознаграждение ССУ для банкротов (фиксированная сумма)
    Private Const feeBankrupt As Double = 45000.0
    'Процентная ставка для Застройщиков
    Private Const feeManagerPercent As Double = 0.04

    ''' <summary>
    ''' These are the marginal rates for the CalculateFLBankrupt tiers: ID7 (2%), ID8 (1%) and ID9
    ''' (0.5%) are applied to the amount above each tier's lower bound.
    ''' </summary>
    Private Const feeSberClaimID7 As Double = 0.02
    Private Const feeSberClaimID8 As Double = 0.01
    Private Const feeSberClaimID9 As Double = 0.005
    Private Const feeSberClaimID10 As Double = 0.003
    Private Const feeSberClaimID11 As Double = 0.002
    Private Const feeSberClaimID12 As Double = 0.0001
    Private Const feeSberClaimID13 As Double = 0.00001

    ''' <summary>
    ''' CalculateLiquidationOrg picks among Op to Op4 by claim percent. CalculateBankrupt uses Op5
    ''' after a bankruptcy declaration and Op4 for any other outcome.
    ''' </summary>
    Private Const feePercentOp As Double = 0.07
    Private Const feePercentOp2 As Double = 0.06
    Private Const feePercentOp3 As Double = 0.045
    Private Const feePercentOp4 As Double = 0.03
    Private Const feePercentOp5 As Double = 0.08
    Private Const feePercentOp6 As Double = 0.03

    ''' <summary>Минимальная сумма по ставке 4%</summary>
    Private Const feeMinSumm4Percent As Double = 250000.0
    ''' <summary>Минимальная сумма по ставке 1,9%</summary>
    Private Const feeMinSummSber1_9 As Double = 1000000.0
    ''' <summary>Минимальная сумма по ставке 1,1%</summary>
    Private Const feeMinSummSber1_1 As Double = 3000000.0
    ''' <summary>Минимальная сумма по ставке 0,9%</summary>
    Private Const feeMinSummSber0_9 As Double = 10000000.0
    ''' <summary>Минимальная сумма по ставке 0,5%</summary>
    Private Const feeMinSummSber0_5 As Double = 100000000.0
    ''' <summary>Минимальная сумма по ставке 0,3%</summary>
    Private Const feeMinSummSber0_3 As Double = 300000000.0
    ''' <summary>Минимальная сумма по ставке 0,2%</summary>
    Private Const feeMinSummSber0_2 As Double = 1000000000.0

    ''' <summary>Выплаты по ставке 2% и больше, но меньше 1,9% (для 1 млн)</summary>
    Private Const feeSbPaid1 As Double = 10000.0
    ''' <summary>Выплаты по ставке 1,9% и больше 2,1% (для 10 млн)</summary>
    Private Const feeSbPaid2 As Double = 25000.0
    ''' <summary>Выплаты по ставке 0,9% и больше 1,1% (для 300 млн)</summary>
    Private Const feeSbPaid3 As Double = 45000.0
    ''' <summary>Выплаты по ставке 0,5% и больше 0,9% (для 700 млн)</summary>
    Private Const feeSbPaid4 As Double = 80000.0
    ''' <summary>Выплаты по ставке 0,3% и больше 0,5% (для 700 млн)</summary>
    Private Const feeSbPaid5 As Double = 350000.0
    ''' <summary>Выплаты по ставке 0,3% и больше 0,5% (для 700 млн)</summary>
    Private Const feeSbPaid6 As Double = 750000.0
    ''' <summary>Выплаты по ставке 0,3% и больше 0,5% (для 700 млн)</summary>
    Private Const feeSbPaid7 As Double = 820000.0

    ''' <summary>
    ''' These thresholds are compared with Output.ClaimPercent on a 0–100 scale, checked from the
    ''' highest down.
    ''' </summary>
    Private Const percentSBForClaimPercent7 As Double = 75.0
    Private Const percentSBForClaimPercent8 As Double = 50.0
    Private Const percentSBForClaimPercent9 As Double = 25.0


    ''' <summary>
    ''' Input carries the calculation inputs. Which fields must be set depends on the route taken:
    ''' the liquidation path needs either _ManProcedure or _Percent, and the XML
    ''' property-realization branch needs _ManProcedure.
    ''' </summary>
    Public Class Input
        Public _Summ As Double
        Public _ProcedureId As Guid
        Public _ProcedureResult As VUProcedureResult
        Public _ManProcedure As ManagerProcedureDS.ManagerProcedureRow
        Public _Percent As Double
        ''' <summary>
        ''' No constructor sets this field, so the caller must assign it. The FL and liquidation
        ''' paths copy it to Output.DateCalc, and the liquidation path also uses it as the cut-off
        ''' for claim lookups.
        ''' </summary>
        Public _Date As Date

        Sub New(ByVal summ As Double, ByVal procedureId As Guid)
            _Summ = summ
            _ProcedureId = procedureId
        End Sub

        Sub New(ByVal summ As Double, ByVal procedureId As Guid, ByVal manproc As ManagerProcedureDS.ManagerProcedureRow)
            _Summ = summ
            _ProcedureId = procedureId
            _ManProcedure = manproc
        End Sub

        Sub New(ByVal summ As Double, ByVal procedureId As Guid, ByVal procedureresult As VUProcedureResult, ByVal manproc As ManagerProcedureDS.ManagerProcedureRow)
            _Summ = summ
            _ProcedureId = procedureId
            _ProcedureResult = procedureresult
            _ManProcedure = manproc
        End Sub

        ''' <summary>
        ''' This constructor derives the paid share as a rounded percentage: summ 30 of summIncl 120
        ''' gives 25.00. When summ is 0 the share stays 0 and no division happens.
        ''' </summary>
        Sub New(ByVal summ As Double, ByVal procedureId As Guid, ByVal summIncl As Double)
            _Summ = summ
            _ProcedureId = procedureId
            _Percent = 0
            If summ <> 0 Then
                _Percent = Math.Round(100 * summ / summIncl, 2)
            End If
        End Sub

    End Class

    ''' <summary>
    ''' Output is filled by one calculator and then finished by CalculateFee.
    ''' </summary>
    Public Class Output

        ''' <summary>
        ''' RawFee holds the unrounded result. Fee is left at 0 by the calculators and is only
        ''' filled by CalculateFee.
        ''' </summary>
        Public RawFee As Double = 0
        Public Formula As String
        Public Fee As Double = 0
        Public SumForPercent As Double = 0
        Public ClaimPercent As Double = 0
        ''' <summary>
        ''' Date.MinValue is the same value as Nothing for a Date, which the XML builder checks to
        ''' decide whether a calculation date was set.
        ''' </summary>
        Public DateCalc As Date = Date.MinValue
    End Class


    ''' <summary>
    ''' Any procedure GUID other than these three returns an Output with RawFee 0 and no formula.
    ''' </summary>
    Private Function CalculateBySFOMSFORM(ByVal params As Input) As Output
        Dim result As New Output
        Select Case params._ProcedureId
            Case DBCommon.GetGuid(DBCommon.ManagerProcedureType.PropertyRealization)
                CalculateFLBankrupt(params, result)
            Case DBCommon.GetGuid(DBCommon.ManagerProcedureType.ExternalManagementNew)
                CalculateLiquidationOrg(params, result)
            Case DBCommon.GetGuid(DBCommon.ManagerProcedureType.CompetitiveProceedingsNew)
                CalculateBankrupt(params, result)
        End Select
        Return result
    End Function

    Public Function CalculateFee([params] As Input) As Output
        Dim res = CalculateBySFOMSFORM([params])
        res.Fee = res.RawFee
        ' Math.Round on a Double rounds halves to the nearest even number, so 12500.5 becomes
        ' 12500 and 12501.5 becomes 12502.
        res.Fee = Math.Round(res.Fee)
        Return res
    End Function

    ''' <summary>
    ''' The XML always has BaseFee, Formula and Result. Extra elements depend on the procedure type,
    ''' and only the competitive-proceedings branch adds a bankrupt or procstop marker element.
    ''' </summary>
    Public Function GetManagerFeeFormulaXml([params] As Input) As String
        Dim result = CalculateFee([params])
        Dim xmlDoc As New Xml.XmlDocument
        Dim node = xmlDoc.AppendChild(xmlDoc.CreateElement("FeeFormula"))
        ' BaseFee comes from GetFeeSimple, not from the calculation, so it shows the fixed amount
        ' for the procedure type.
        node.AppendChild(xmlDoc.CreateElement("BaseFee")).AppendChild(xmlDoc.CreateCDataSection(GetFeeSimple([params]).ToString))
        node.AppendChild(xmlDoc.CreateElement("Formula")).AppendChild(xmlDoc.CreateCDataSection(result.Formula))
        node.AppendChild(xmlDoc.CreateElement("Result")).AppendChild(xmlDoc.CreateCDataSection(result.Fee.ToString))
        If [params]._ProcedureId = DBCommon.GetGuid(DBCommon.ManagerProcedureType.CompetitiveProceedingsNew) Then
            node.AppendChild(xmlDoc.CreateElement("SumForPercent")).AppendChild(xmlDoc.CreateCDataSection(result.SumForPercent.ToString))

            ' The date is written only when a calculator set it. In competitive proceedings it is
            ' set only after a bankruptcy declaration with a procedure row present.
            If result.DateCalc <> Nothing Then
                node.AppendChild(xmlDoc.CreateElement("DateCalc")).AppendChild(xmlDoc.CreateCDataSection(StringUtil.FormatDateLong(result.DateCalc)))
            End If
            If [params]._ProcedureResult = VUProcedureResult.DeclarationBankrupt Then
                node.AppendChild(xmlDoc.CreateElement("bankrupt"))
            Else
                node.AppendChild(xmlDoc.CreateElement("procstop"))
            End If
        ElseIf [params]._ProcedureId = DBCommon.GetGuid(DBCommon.ManagerProcedureType.ExternalManagementNew) Then
            node.AppendChild(xmlDoc.CreateElement("SumForPercent")).AppendChild(xmlDoc.CreateCDataSection(result.SumForPercent.ToString))
            node.AppendChild(xmlDoc.CreateElement("ClaimPercent")).AppendChild(xmlDoc.CreateCDataSection(result.ClaimPercent.ToString))

            If result.DateCalc <> Nothing Then
                node.AppendChild(xmlDoc.CreateElement("DateCalc")).AppendChild(xmlDoc.CreateCDataSection(StringUtil.FormatDateLong(result.DateCalc)))
            End If

        ElseIf [params]._ProcedureId = DBCommon.GetGuid(DBCommon.ManagerProcedureType.PropertyRealization) Then
            ' The start date prefers proc_start_resolute and the finish date prefers
            ' procedure_continue, each falling back to the original procedure date when the
            ' preferred column is null.
            Dim pdate_start As Date = If([params]._ManProcedure.Isproc_start_resoluteNull, [params]._ManProcedure.procedure_start, [params]._ManProcedure.proc_start_resolute)
            Dim pdate_finish As Date = If([params]._ManProcedure.Isprocedure_continueNull, [params]._ManProcedure.procedure_finish, [params]._ManProcedure.procedure_continue)

            Dim sum As Double = GetRewardSumWithEnding(pdate_start, pdate_finish)
            ' The amount is formatted with group separators and two decimals in the current
            ' culture. The noun form is chosen from the amount converted by CInt, which also
            ' rounds halves to even.
            node.AppendChild(xmlDoc.CreateElement("RewardSumWithEnding")).AppendChild(xmlDoc.CreateCDataSection($"{sum:#,0.00} {StringUtils.GetWordEnding(CInt(sum), "рубль", "рубля", "рублей")}"))
            node.AppendChild(xmlDoc.CreateElement("DateProcStart")).AppendChild(xmlDoc.CreateCDataSection(pdate_start.ToShortDateString))
            node.AppendChild(xmlDoc.CreateElement("DateProcFinish")).AppendChild(xmlDoc.CreateCDataSection(pdate_finish.ToShortDateString))
        End If
        Return xmlDoc.OuterXml
    End Function

    ''' <summary>
    ''' Рассчитывает вознаграждение за указанный период с учетом неполных месяцев
    ''' </summary>
    ''' <param name="pDateBegin">Дата начала</param>
    ''' <param name="pDateEnd">Дата окончания</param>
    ''' <returns></returns>
    Private Function GetRewardSumWithEnding(pDateBegin As Date, pDateEnd As Date) As Double
        ' The method walks every month the Util helper yields between the two dates. Inner months
        ' get the full fixed fee, and the start and end months get a share of it per day.
        Dim fullSum As Decimal
        For Each item In Util.GetMonthsBetweenTwoDate(pDateBegin, pDateEnd)
            ' A month counts as inner only when it matches neither the start month nor the finish
            ' month.
            If (item.Year <> pDateBegin.Year OrElse item.Month <> pDateBegin.Month) _
                AndAlso
                (item.Year <> pDateEnd.Year OrElse item.Month <> pDateEnd.Month) _
                Then
                'если выбраны даты разных месяцев то билагодарность полность за все месяца в промежутке
                fullSum += feeSimple
                Continue For
            End If
            Dim sum As Decimal
            'если выбран один месяц, то расчитываем с учетом дней
            If item.Year = pDateBegin.Year AndAlso item.Month = pDateBegin.Month Then
                ' The start month is prorated over the days from the start date through month
                ' end inclusive, or up to the finish date when both fall in that month, so a
                ' start of 10 March gives 30000 / 31 * 22 ≈ 21290.32.
                sum = (feeSimple / DateTime.DaysInMonth(item.Year, item.Month)) _
                        * If(item.Year = pDateEnd.Year AndAlso item.Month = pDateEnd.Month,
                             pDateEnd.Day - pDateBegin.Day,
                             DateTime.DaysInMonth(pDateBegin.Year, pDateBegin.Month) - pDateBegin.Day + 1)
            Else
                ' This branch handles a finish month that differs from the start month. It pays
                ' for the days before the finish day, so the finish day itself is excluded:
                ' finishing on 15 May gives 30000 / 31 * 14 ≈ 13548.39.
                sum = (feeSimple / DateTime.DaysInMonth(item.Year, item.Month)) * (pDateEnd.Day - 1)
            End If
            ' When the finish falls on the 1st of its month, that month's share is not added.
            If item.Year <> pDateEnd.Year OrElse item.Month <> pDateEnd.Month OrElse pDateEnd.Day <> 1 Then
                fullSum += sum
            End If
        Next

        ' The Decimal total is returned widened to Double.
        Return fullSum
    End Function

    ''' <summary>
    ''' This is the fixed amount reported as BaseFee: 30000 for property realization and external
    ''' management, 45000 for competitive proceedings, and 0 for any other type.
    ''' </summary>
    Private Function GetFeeSimple([param] As Input) As Double
        Select Case [param]._ProcedureId
            Case DBCommon.GetGuid(DBCommon.ManagerProcedureType.PropertyRealization)
                Return feeSimple
            Case DBCommon.GetGuid(DBCommon.ManagerProcedureType.ExternalManagementNew)
                Return feeSimple
            Case DBCommon.GetGuid(DBCommon.ManagerProcedureType.CompetitiveProceedingsNew)
                Return feeBankrupt
            Case Else
                Return 0
        End Select
    End Function

    ''' <summary>
    ''' The fee uses cumulative tiers, where each tier's base equals the previous tier's fee at its
    ''' boundary, so the fee is continuous. For example, 200000 gives 0.04 × 200000 = 8000, and
    ''' 600000 gives 10000 + 0.02 × 350000 = 17000.
    ''' </summary>
    Private Sub CalculateFLBankrupt(ByVal params As Input, ByVal result As Output)
        result.DateCalc = params._Date
        Dim summ As Double = params._Summ
        If summ < feeMinSumm4Percent Then
            result.Formula = [String].Format("{0} * {1}", feeManagerPercent.ToString("F6"), summ.ToString("F2"))
            result.RawFee = feeManagerPercent * summ
        Else
            If summ < feeMinSummSber1_9 Then
                result.Formula = [String].Format("{0} + {1} * ( {2} - {3} )", feeSbPaid1.ToString("F2"), feeSberClaimID7.ToString("F6"), summ.ToString("F2"), feeMinSumm4Percent.ToString("F2"))
                result.RawFee = feeSbPaid1 + feeSberClaimID7 * (summ - feeMinSumm4Percent)
            Else
                ' At exactly 1000000 the previous tier would give 10000 + 0.02 × 750000 = 25000,
                ' which matches feeSbPaid2.
                If summ < feeMinSummSber1_1 Then
                    result.Formula = [String].Format("{0} + {1} * ( {2} - {3} )", feeSbPaid2.ToString("F2"), feeSberClaimID8.ToString("F6"), summ.ToString("F2"), feeMinSummSber1_9.ToString("F2"))
                    result.RawFee = feeSbPaid2 + feeSberClaimID8 * (summ - feeMinSummSber1_9)
                Else
                    ' Every amount from 3000000 upward falls into this last tier: 5000000 gives
                    ' 45000 + 0.005 × 2000000 = 55000.
                    result.Formula = [String].Format("{0} + {1} * ( {2} - {3} )", feeSbPaid3.ToString("F2"), feeSberClaimID9.ToString("F6"), summ.ToString("F2"), feeMinSummSber1_1.ToString("F2"))
                    result.RawFee = feeSbPaid3 + feeSberClaimID9 * (summ - feeMinSummSber1_1)
                End If
            End If
        End If
    End Sub

    Private Sub CalculateLiquidationOrg(ByVal params As Input, ByVal result As Output)
        result.DateCalc = params._Date
        ' Without a procedure row, the paid sum and the percentage come straight from the Input,
        ' normally from the summIncl constructor. With a row, both are rebuilt from the claim
        ' registry as of DateCalc.
        If params._ManProcedure Is Nothing Then
            result.ClaimPercent = params._Percent
            result.SumForPercent = params._Summ
        Else
            ' Debtors flagged as builders also include queue 10 in both the paid and included
            ' totals. The literal 0 passed as the ByRef count means that tally is discarded.
            Dim isBuilder As Boolean = Data.BO.DeptorBO.IsBuilder(params._ManProcedure.deptor_id, Nothing)
            Dim fullSum As Decimal = 0
            Dim summIncl As Decimal = 0
            'Удовлетворенные ИА по стадии 1-я очередь  1-я часть
            CalcByQueuePart(1, 0, params._ManProcedure, result.DateCalc, summIncl, fullSum, 0)
            'Удовлетворенные ИА по стадии 2-я очередь  1-я часть
            CalcByQueuePart(2, 0, params._ManProcedure, result.DateCalc, summIncl, fullSum, 0)
            'Удовлетворенные ИА по стадии 3-я очередь  1-я часть
            CalcByQueuePart(3, 1, params._ManProcedure, result.DateCalc, summIncl, fullSum, 0)
            If isBuilder Then
                'Удовлетворенные ИА по стадии Дом РФ 10-я очередь  1-я часть
                CalcByQueuePart(10, 0, params._ManProcedure, result.DateCalc, summIncl, fullSum, 0)
            End If

            result.SumForPercent = fullSum
            ' If no claims were included, ClaimPercent stays 0, which selects the lowest rate.
            If summIncl <> 0 Then
                result.ClaimPercent = Math.Round((100 * fullSum) / summIncl, 2)
            End If
        End If

        ' The rate is chosen by the share of included claims that has been paid. For example,
        ' 600000 paid of 1000000 included is 60%, giving 0.06 × 600000 = 36000.
        If result.ClaimPercent >= percentSBForClaimPercent7 Then
            result.Formula = feePercentOp.ToString("F6") + " * " + result.SumForPercent.ToString("F2")
            result.RawFee = feePercentOp * result.SumForPercent
        ElseIf result.ClaimPercent >= percentSBForClaimPercent8 Then
            result.Formula = feePercentOp2.ToString("F6") + " * " + result.SumForPercent.ToString("F2")
            result.RawFee = feePercentOp2 * result.SumForPercent
        ElseIf result.ClaimPercent >= percentSBForClaimPercent9 Then
            result.Formula = feePercentOp3.ToString("F6") + " * " + result.SumForPercent.ToString("F2")
            result.RawFee = feePercentOp3 * result.SumForPercent
        Else
            result.Formula = feePercentOp4.ToString("F6") + " * " + result.SumForPercent.ToString("F2")
            result.RawFee = feePercentOp4 * result.SumForPercent
        End If
    End Sub

    ''' <summary>
    ''' The method adds to the caller's running totals rather than resetting them, so callers must
    ''' initialise the ByRef values. Every listed claim's sum goes into summIncl, while only claims
    ''' with a positive paid total add to summContent and countContent.
    ''' </summary>
    Public Sub CalcByQueuePart(queue As Integer, part As Integer, manproc As ManagerProcedureDS.ManagerProcedureRow, DateCalc As Date, ByRef summIncl As Decimal, ByRef summContent As Decimal, ByRef countContent As Int32)
        Dim claimsDS As New CreditorRegistryDS
        Call CreditorClaimBO.GetListByDate(manproc.manproc_id, queue, DateCalc, part, 0, claimsDS)
        For Each claim In claimsDS.CreditorClaim
            'Поиск суммы погашений 
            Dim histSumPaid As Decimal = 0
            ' History rows are loaded into the same dataset on each pass. The filter keeps only
            ' rows for the current claim whose hist_id equals root_id before summing sum_paid.
            CreditorClaimHistoryBO.GetListByClaimID(claim.root_id, DateCalc, claimsDS, Nothing)
            For Each hist In claimsDS.CreditorClaimHistory.Where(Function(x) x.claim_id = claim.root_id AndAlso x.hist_id = x.root_id).ToArray()
                histSumPaid += hist.sum_paid
            Next
            summIncl += claim.claim_sum
            If histSumPaid > 0 Then
                summContent += histSumPaid
                countContent += 1
            End If
        Next
    End Sub

    ''' <summary>
    ''' After a bankruptcy declaration, the base is the registry's paid total at 8%. For any other
    ''' outcome, the base is Input._Summ at 3%: 500000 gives 15000.
    ''' </summary>
    Private Sub CalculateBankrupt(ByVal params As Input, ByVal result As Output)
        If params._ProcedureResult = VUProcedureResult.DeclarationBankrupt Then
            Dim basefee As Double = calcfeebyresult7and8(params._ManProcedure, result)
            result.Formula = feePercentOp5.ToString("F6") + " * " + basefee.ToString("F2")
            result.RawFee = feePercentOp5 * basefee
            result.SumForPercent = basefee
        Else
            result.Formula = feePercentOp4.ToString("F6") + " * " + params._Summ.ToString("F2")
            result.RawFee = feePercentOp4 * params._Summ
            result.SumForPercent = params._Summ
        End If
    End Sub

    ''' <summary>
    ''' Without a procedure row this returns 0 and leaves DateCalc unset. Otherwise the cut-off date
    ''' is registryclose_date when present, else procedure_finish, and paid totals are summed for 1,
    ''' 2, 3 and, for builders, 10.
    ''' </summary>
    Private Function calcfeebyresult7and8(manproc As ManagerProcedureDS.ManagerProcedureRow, result As Output) As Double
        Dim total As Double = 0
        If manproc IsNot Nothing Then
            result.DateCalc = manproc.procedure_finish
            If Not manproc.Isregistryclose_dateNull Then result.DateCalc = manproc.registryclose_date
            Dim isBuilder As Boolean = Data.BO.DeptorBO.IsBuilder(manproc.deptor_id, Nothing)
            total = Data.BO.CreditorClaimHistoryBO.GetTotalSumPaidByDateAndPartIncluded(manproc.manproc_id, 1, result.DateCalc)
            total += Data.BO.CreditorClaimHistoryBO.GetTotalSumPaidByDateAndPartIncluded(manproc.manproc_id, 2, result.DateCalc)
            total += Data.BO.CreditorClaimHistoryBO.GetTotalSumPaidByDateAndPartIncluded(manproc.manproc_id, 3, result.DateCalc)
            If isBuilder Then
                total += Data.BO.CreditorClaimHistoryBO.GetTotalSumPaidByDateAndPartIncluded(manproc.manproc_id, 10, result.DateCalc)
            End If
        End If
        Return total
    End Function

End Class
