' Wraps the rows of a financial-data dataset as an ordered list of FinancialState objects and
' derives per-field figures from them: first and last values, sums, maxima, growth rates and
' date/value series. "First" and "last" mean positions in dataset row order, not earliest or
' latest date, because the constructor keeps the rows in the order it receives them. GetTF35
' separately builds an HTML table of creditor claims by registry part. It first computes totals
' with GetLineValue, then emits rows through fillTF35, and both read the class-wide registry
' cut-off date.
Imports System.Text

Public Class FinancialAnalyzer
    ''' <summary>
    ''' Holds FinancialState objects in dataset row order, and every per-field calculation below
    ''' walks this list.
    ''' </summary>
    Private fStates As ArrayList
    ''' <summary>
    ''' Cut-off date for registry queries, one day short of the largest Date, so in practice every
    ''' claim entry is included.
    ''' </summary>
    Private _EndRegistryDate As Date = Date.MaxValue.AddDays(-1)

    Public Sub New(ByVal _ds As Data.FInanalizDataNbDS)
        Dim d As Data.FInanalizDataNbDS.FinanalizDataNbRow
        ' Capacity is presized to the row count, and the loop appends each row in turn without
        ' sorting.
        fStates = New ArrayList(_ds.FinanalizDataNb.Count)
        For Each d In _ds.FinanalizDataNb
            Dim ds As New FinancialState(d)
            fStates.Add(ds)
        Next
    End Sub

    Friend Function GetStatesCount() As Integer
        Return fStates.Count
    End Function

    'Первое состояние
    Friend Function GetStartValue(ByVal field As String) As Double
        ' Returns 0 for an empty list. The value is rounded to two decimals, so derived figures
        ' like growth work on the rounded numbers.
        Return If(fStates.Count > 0, Math.Round(CType(fStates(0), FinancialState).GetParameter(field), 2), 0.0R)
    End Function

    'Последнее состояние
    Friend Function GetEndValue(ByVal field As String) As Double
        Dim cCount As Integer = fStates.Count

        Return If(cCount > 0, Math.Round(CType(fStates(cCount - 1), FinancialState).GetParameter(field), 2), 0.0R)
    End Function

    Friend Function GetTotalForState(ByVal field As String) As Double
        Dim Result As Double = 0.0R
        For Each ds As FinancialState In fStates
            Result += ds.GetParameter(field)
        Next
        ' Rounding is applied once to the full sum, not per state, unlike GetTotalForZMU.
        Result = Math.Round(Result, 2)
        Return Result
    End Function

    Friend Function GetMaxValue(ByVal field As String) As Double
        ' Starting from 0 means an empty list, or one where every value is negative, yields 0.
        Dim Result As Double = 0.0R
        For Each ds As FinancialState In fStates
            Result = Math.Max(ds.GetParameter(field), Result)
        Next
        Result = Math.Round(Result, 2)
        Return Result
    End Function

    'Процент прироста
    Friend Function GetRightWidth(ByVal field As String) As Double
        Dim isk As Integer = fStates.Count
        Dim startValue As Double = GetStartValue(field)
        Dim endValue As Double = GetEndValue(field)
        Dim Res As Double = 0.0
        If (isk > 1) AndAlso (startValue <> 0.0R) Then
            ' Average growth factor per interval between neighbouring states, times 100. For 3
            ' states with start 100 and end 121 it gives (1.21)^(1/2) = 1.1, returned as 110,
            ' not 10. With fewer than two states or a zero start value it returns 0.
            Res = ((endValue / startValue) ^ (1 / (isk - 1)))
        End If
        Res = Math.Round(100 * Res, 2)
        Return Res
    End Function

    'Прирост
    Friend Function GetAbsWidth(ByVal field As String) As Double
        Dim startValue As Double = GetStartValue(field)
        Dim endValue As Double = GetEndValue(field)

        ' Both inputs are already rounded. For example, start 100.25 and end 130.5 give 30.25.
        Return Math.Round(endValue - startValue, 2)
    End Function

    'Процент прироста (доли)
    Friend Function GetRelWidth(ByVal field As String) As Double
        Dim startValue As Double = GetStartValue(field)
        Dim endValue As Double = GetEndValue(field)
        Dim Res As Double
        ' A zero start returns 0 rather than dividing by zero. Otherwise start 200 and end 250
        ' give 25, a percentage rather than a fraction.
        If startValue <> 0.0R Then
            Res = 100 * (endValue - startValue) / startValue
        Else
            Res = 0.0R
        End If
        Res = Math.Round(Res, 2)
        Return Res
    End Function

    Friend Function GetTotalCurvePoints(ByVal field As String) As DateValueSeries
        Dim cPoints As New DateValueSeries
        For Each ds As FinancialState In fStates
            ' Adds one point per state in list order, using the state's date and its raw,
            ' unrounded value.
            cPoints.Add(ds.AtDate, ds.GetParameter(field))
        Next
        Return cPoints
    End Function

    ''' <summary>
    ''' Requires at least one state, because indexing an empty ArrayList throws.
    ''' </summary>
    Friend ReadOnly Property BeginAnalisysDate() As Date
        Get
            Return CType(fStates(0), FinancialState).AtDate
        End Get
    End Property

    Friend ReadOnly Property EndAnalisysDate() As Date
        Get
            Return CType(fStates(fStates.Count - 1), FinancialState).AtDate
        End Get
    End Property

    Public Function GetTF35(ByVal ManProcID As System.Guid) As StringBuilder
        ' Builder debtors get an extra registry part, 10, which shifts the numbering of the later
        ' sections in the table.
        Dim deptorIsBuilder As Boolean = Data.BO.DeptorBO.IsBuilder(Data.BO.ManagerProcedureBO.GetByManProcId(ManProcID).ManagerProcedure(0).deptor_id, Nothing)
        Dim res As New StringBuilder
        res.Append("<table border=""1"" cellspacing=""0"" cellpadding=""3"">")
        res.Append("<tr align=""center""><td width=""40%"">Наименование</td><td width=""15%"">Сумма задолженности (руб.)</td>" & _
                   "<td width=""15%"">Доля в общей задолженности (%)</td><td width=""15%"">Доля в общей задолженности с учетом" & _
                   " штрафов и пеней (%)</td></tr>")

        'Общая задолженность с учетом штрафов и пеней
        Dim TotalDebt As Double = 0
        Dim TotalDebtWithPenalties As Double = 0

        Dim RegTotArgs As New Data.RegistryTotalsArgs(ManProcID, Nothing)
        Dim RegTotCalc As New Data.RegistryTotalsCalculator(RegTotArgs)
        Dim providers As List(Of Global.Reports.Outcome) = Global.Reports.Outcome.GetListByManagerProcedure(Data.DB.g_Connection, ManProcID)

        ' Sums claim type 0 for parts 1, 2 and 3, plus 10 for builders, each net of payments up to
        ' the cut-off.
        TotalDebt += GetLineValue(RegTotArgs, 1, 0, _EndRegistryDate, providers)
        TotalDebt += GetLineValue(RegTotArgs, 2, 0, _EndRegistryDate, providers)
        TotalDebt += GetLineValue(RegTotArgs, 3, 0, _EndRegistryDate, providers)
        If deptorIsBuilder Then
            TotalDebt += GetLineValue(RegTotArgs, 10, 0, _EndRegistryDate, providers)
        End If

        ' Sums claim type 4 amounts only for parts 3 and 10.
        TotalDebtWithPenalties += GetLineValue(RegTotArgs, 3, 4, _EndRegistryDate, providers)
        If deptorIsBuilder Then
            TotalDebtWithPenalties += GetLineValue(RegTotArgs, 10, 4, _EndRegistryDate, providers)
        End If
        ' After these two lines, TotalDebt excludes the type 4 amounts and TotalDebtWithPenalties
        ' holds the original full sum. For example, 1000 overall with 200 penalties gives 800 and
        ' 1000.
        TotalDebt -= TotalDebtWithPenalties
        TotalDebtWithPenalties += TotalDebt

        ' Each section passes both totals so fillTF35 can work out every row's share of the debt.
        fillTF35(res, ManProcID, 1, 0, 0, TotalDebt, TotalDebtWithPenalties, "Первая очередь", providers)
        fillTF35(res, ManProcID, 2, 0, 0, TotalDebt, TotalDebtWithPenalties, "Вторая очередь", providers)
        If deptorIsBuilder Then
            fillTF35(res, ManProcID, 10, 4, 0, TotalDebt, TotalDebtWithPenalties, "Третья очередь", providers)
            ' Penalty rows pass 0 as the plain total and set the flag, so AddStringSmart receives
            ' no base for the share that excludes penalties.
            fillTF35(res, ManProcID, 10, 0, 4, 0, TotalDebtWithPenalties, "Третья очередь, штрафные санкции", providers, True)
        End If
        ' Part 3 is labelled the fourth section for builders and the third otherwise, matching the
        ' extra part 10 section above it.
        Dim lastPartTitle As String = IIf(deptorIsBuilder, "Четвертая очередь", "Третья очередь")
        fillTF35(res, ManProcID, 3, 4, 0, TotalDebt, TotalDebtWithPenalties, lastPartTitle, providers)
        fillTF35(res, ManProcID, 3, 0, 4, 0, TotalDebtWithPenalties, String.Format("{0}, штрафные санкции", lastPartTitle), providers, True)

        ' The summary row appears only when some debt exists. It shows the full sum and,
        ' separately, the difference between the two totals as fines and penalties.
        If ((TotalDebt + TotalDebtWithPenalties) > 0) Then
            res.Append("<tr><td><b>ВСЕГО</b></td>")
            res.Append("<td><b>")
            res.Append(Common.Util.FormatCurrency(TotalDebtWithPenalties))
            res.Append(", в том числе штрафы и пени ")
            res.Append(Common.Util.FormatCurrency(TotalDebtWithPenalties - TotalDebt))
            res.Append("</b></td>")
            res.Append("<td><b>100%</b></td><td><b>100%</b></td></tr>")
        End If
        res.Append("</table>")
        Return res
    End Function

    Private Shared Function GetLineValue(ByVal args As Data.RegistryTotalsArgs, ByVal RegistryClaimPart As Byte, ByVal ClaimType As Byte, _
                                         ByVal ActualDate As Date, ByVal providers As IEnumerable(Of Global.Reports.Outcome)) As Decimal
        ' Fetches the claims for the part and converted claim type up to the given date, then
        ' keeps only root claims so that amounts are not counted twice.
        Dim requirments As IEnumerable(Of Data.CreditorRegistryDS.CreditorClaimRow) = _
            Data.RegistryFacade.GetRootClaims( _
                Global.Reports.RegistryReport.GetCreditorClaimList( _
                    args, RegistryClaimPart, Data.BO.CreditorClaimBO.ConvertClaimPart(RegistryClaimPart, ClaimType), ActualDate, False _
                ))
        Dim totalSum As Decimal = Global.Reports.RegistryReport.TotalClaimSum(requirments)
        ' Payments are subtracted from the claimed sum. The mixed Decimal and Double arithmetic is
        ' converted back to Decimal at the end.
        Dim reductionSum As Double = Global.Reports.RegistryReport.TotalSumPaid(args, RegistryClaimPart, ClaimType, ActualDate, requirments, providers)
        Return CDec(totalSum - reductionSum)
    End Function

    Private Overloads Sub fillTF35(ByVal sb As StringBuilder, ByVal ManProcID As Guid, _
                                   ByVal type As Byte, ByVal claimPartId As Byte, _
                                   ByVal claimType As Byte, ByVal total As Double, _
                                   ByVal TotalWithPenalties As Double, ByVal RowText As String, _
                                   ByVal providers As IEnumerable(Of Global.Reports.Outcome), _
                                   Optional ByVal addPenalties As Boolean = False)
        Dim ds As New Data.CreditorRegistryDS
        Data.BO.CreditorClaimBO.GetListByDate(ManProcID, type, _EndRegistryDate, claimPartId, claimType, ds)
        ' Keeps claims whose status is null or anything other than 1. A section header is written
        ' only when at least one claim survives.
        Dim pritems = (From c In ds.CreditorClaim Where c.IsstatusNull OrElse Not c.status = 1).ToList

        If pritems.Count > 0 Then
            Dim processedclaimTypes As New List(Of Guid)
            sb.AppendFormat("<tr align=""center""><td colspan=""4""><b>{0}</b></td></tr>", RowText)
            For Each pritem As Data.CreditorRegistryDS.CreditorClaimRow In pritems
                Dim temp As String = String.Empty

                ' Claims sharing a group id produce a single row. For rows A and B in group G, the
                ' row at A lists both creditor names joined by a line break, and B is later
                ' skipped.
                If Not pritem.Isclaim_group_idNull Then
                    Dim claimGroupId As Guid = pritem.claim_group_id
                    ' The list records each group already emitted, so later members of the same
                    ' group are skipped.
                    If processedclaimTypes.FindIndex(Function(e) e = claimGroupId) <> -1 Then
                        Continue For
                    End If
                    processedclaimTypes.Add(claimGroupId)

                    For Each item As Data.CreditorRegistryDS.CreditorClaimRow In _
                        pritems.FindAll(Function(e) (Not e.Isclaim_group_idNull) AndAlso e.claim_group_id.Equals(pritem.claim_group_id))

                        Dim newCreditor As String = BaseGenerator.GetCreditorName(item._contact_id, True, False)
                        If String.IsNullOrEmpty(temp) Then
                            temp = newCreditor
                        Else
                            temp = String.Format("{0}<br>{1}", temp, newCreditor)
                        End If
                    Next
                End If

                If String.IsNullOrEmpty(temp) Then
                    temp = BaseGenerator.GetCreditorName(pritem._contact_id, True, False)
                End If

                ' The amount comes from the current row only, its claim sum minus payments up to
                ' the cut-off, even when the row stands for a whole group.
                Dim debitorDirty As Double = pritem.claim_sum - Global.Reports.RegistryReport.GetClaimSumPaid(pritem.claim_id, _EndRegistryDate, providers)

                If addPenalties Then
                    FAHelper.AddStringSmart(sb, temp, debitorDirty, 0, TotalWithPenalties, True)
                Else
                    FAHelper.AddStringSmart(sb, temp, debitorDirty, total, TotalWithPenalties, False)
                End If

            Next
        End If
    End Sub

    Friend Function GetTotalForZMU(ByVal field As String) As Double
        Dim Result As Double = 0.0R
        If (fStates.Count > 1) Then
            For Index As Integer = 0 To fStates.Count - 2
                Dim ds As FinancialState = DirectCast(fStates.Item(Index), FinancialState)
                ' Only states dated on the first day of a year count, and the last state is left
                ' out of this loop because it is always added below.
                If ds.AtDate.DayOfYear = 1 Then
                    Result += Math.Round(ds.GetParameter(field), 2)
                End If
            Next Index
        End If
        ' Adds the last state's rounded value unconditionally. For values 10 (first of a year), 5
        ' (mid-year) and 7 (last), the result is 17, and an empty list gives 0.
        Return If(fStates.Count > 0, Result + Math.Round(DirectCast(fStates.Item(fStates.Count - 1), FinancialState).GetParameter(field), 2), Result)
    End Function
End Class
