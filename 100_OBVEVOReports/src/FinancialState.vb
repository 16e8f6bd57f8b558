' Computes named balance-sheet and income figures and the solvency ratios derived from them for
' one financial-analysis row taken at a single date. GetParameter maps a parameter name to sums of
' the row's b-prefixed columns, and ratio names call GetParameter again for their numerator and
' denominator. Each ratio returns 0 when its denominator is 0 and is rounded to 2 or 4 decimals.
' GetAccountValue reads any column by name, and AtDate supplies the row's date for the monthly
' average.
Imports OBVEVO.Data
Imports OBVEVO.Common
Public Class FinancialState
    Private Const MinimumShortTermInvestments As Double = 0
    Private Const MinimumCashAndCashEquivalents As Double = 0
    ''' <summary>
    ''' This is the only state: every result is recomputed from this row on each call, and nothing
    ''' is cached.
    ''' </summary>
    Private _datarow As FinanalizDataNbDS.FinanalizDataNbRow
    Public Sub New(ByVal _datarow As FinanalizDataNbDS.FinanalizDataNbRow)
        Me._datarow = _datarow
    End Sub

    Friend ReadOnly Property AtDate() As DateTime
        Get
            Return _datarow.date_pick
        End Get
    End Property

    ''' <summary>
    ''' Indexes the row by column name and converts the returned Object to Double, so accNum must be
    ''' an existing column name.
    ''' </summary>
    Friend Function GetAccountValue(ByVal accNum As String) As Double
        Return _datarow(accNum)
    End Function
    ''' <summary>
    ''' Names are matched case-sensitively by Select Case. Several names map to the same column:
    ''' FloatingAssets and CorrectedFloatingAssets both give b1200, and LongtermReceivableAccounts,
    ''' ShorttermReceivableAccounts and ReceivableAccounts all give b1230.
    ''' </summary>
    Friend Function GetParameter(ByVal ParameterName As String) As Double
        Dim param As Double
        With _datarow
            Select Case ParameterName
                Case "TotalAssets"
                    param = .b1600
                Case "ExtrafloatingAssets"
                    param = .b1100
                Case "CorrectedExtrafloatingAssets"
                    param = .b1110 + .b1150 + .b1160 + .b1170 + .b1190
                Case "FloatingAssets"
                    param = .b1200
                Case "CorrectedFloatingAssets"
                    param = .b1200
                Case "PermanentAssets"
                    param = .b1300
                Case "Resources"
                    param = .b1210
                Case "NDS"
                    param = .b1220
                Case "LongtermReceivableAccounts"
                    param = .b1230
                Case "ShortTermInvestments"
                    param = .b1240
                Case "Funds"
                    param = .b1250
                Case "QuickAssets"
                    param = .b1230 + .b1240 + .b1250 + .b1260
                Case "QuickFloatingAssets"
                    ' This can be negative. For example, b1240=100, b1250=200 and b1320=500 give
                    ' -200, so AbsoluteLiquidityCoef can also be negative.
                    param = .b1240 + .b1250 - .b1320
                Case "ShorttermReceivableAccounts"
                    param = .b1230
                Case "ReceivableAccounts"
                    param = .b1230
                Case "PotentiallyReturnableFloatingAssets"
                    param = 0
                Case "InternalFunds"
                    ' Math.Round without a digit count rounds to a whole number using banker's
                    ' rounding, so 2.5 becomes 2 and 3.5 becomes 4.
                    param = Math.Round(.b1300 + .b1530 + .b1540 + .b1430 - .lease - .b1320)

                    'obligations
                Case "LoanCapital"
                    param = .b1400 + .b1500
                Case "MiscLiabilities"
                    param = .b1500 - .b1520
                Case "Obligations"
                    ' Obligations sums the long-term and current groups below, so it always equals
                    ' LongtermObligations plus CurrentObligations.
                    param = .b1410 + .b1450 + .b1510 + .b1520 + .b1550
                Case "LongtermObligations"
                    param = .b1410 + .b1450
                Case "CurrentObligations"
                    param = .b1510 + .b1520 + .b1550

                    'netprofit
                Case "NetReceipt"
                    param = .b2110
                Case "PrimeCost"
                    param = .b2120 + .b2210 + .b2220
                Case "ConstantCost"
                    param = .b2210 + .b2220
                Case "VariableCost"
                    param = .b2120
                Case "GrossReceipt"
                    ' cr90 is used only when it is positive; zero or negative falls back to b2110.
                    If .cr90 > 0 Then
                        param = .cr90
                    Else
                        param = .b2110
                    End If
                    param = Math.Round(param, 2)
                Case "MonthlyAveragedReceipt"
                    ' The divisor is the month number of AtDate, except that January uses 12. A
                    ' date in March with GrossReceipt 90000 gives 90000/3 = 30000, and a January
                    ' date gives 90000/12 = 7500.
                    Dim m As Integer = 12
                    If Me.AtDate.Month > 1 Then
                        m = Me.AtDate.Month
                    End If
                    param = Math.Round(Me.GetParameter("GrossReceipt") / m, 2)
                Case "NetProfit"
                    param = .b2400
                    'coefs
                Case "AbsoluteLiquidityCoef"
                    ' The ratio cases below share one pattern: fetch the denominator first,
                    ' default to 0, and divide only when it is nonzero. For example,
                    ' QuickFloatingAssets 250 over CurrentObligations 500 gives 0.5.
                    With Me
                        Dim obligations As Double = .GetParameter("CurrentObligations")
                        param = 0
                        If obligations <> 0 Then
                            param = Math.Round(.GetParameter("QuickFloatingAssets") / obligations, 2)
                        End If
                    End With
                Case "CurrentLiquidityCoef"
                    With Me
                        Dim obligations As Double = .GetParameter("CurrentObligations")
                        param = 0
                        If obligations <> 0 Then
                            param = Math.Round(.GetParameter("QuickAssets") / obligations, 2)
                        End If
                    End With
                Case "ObligationSecurityCoef"
                    With Me
                        Dim obligations As Double = .GetParameter("Obligations")
                        param = 0
                        If obligations <> 0 Then
                            param = Math.Round((.GetParameter("CorrectedExtrafloatingAssets") + .GetParameter("QuickAssets")) / obligations, 2)
                        End If
                    End With
                ' CurrentObligations divided by MonthlyAveragedReceipt expresses debt in months of
                ' receipts. For example, 60000 over 30000 gives 2.
                Case "CurrentSolvencyCoef"
                    With Me
                        Dim monthaverag As Double = .GetParameter("MonthlyAveragedReceipt")
                        param = 0
                        If monthaverag <> 0 Then
                            param = Math.Round(.GetParameter("CurrentObligations") / monthaverag, 2)
                        End If
                    End With
                Case "AutonomyCoef"
                    With Me
                        Dim totalAssets As Double = .GetParameter("TotalAssets")
                        param = 0
                        If totalAssets <> 0 Then
                            param = Math.Round(.GetParameter("InternalFunds") / totalAssets, 2)
                        End If
                    End With
                Case "InternalFundsSecurityCoef"
                    With Me
                        Dim floatingAssets As Double = .GetParameter("FloatingAssets")
                        param = 0
                        If floatingAssets <> 0 Then
                            param = Math.Round((.GetParameter("InternalFunds") - .GetParameter("CorrectedExtrafloatingAssets")) / floatingAssets, 2)
                        End If
                    End With
                ' ExpiredDebtsFraction, DebtsFraction and ShorttermDebtsFraction all compute
                ' b1520/b1700 to 4 decimals. For example, 250 over 1000 gives 0.25.
                Case "ExpiredDebtsFraction"
                    With Me
                        Dim debt As Double = _datarow.b1700
                        param = 0
                        If debt <> 0 Then
                            param = Math.Round(_datarow.b1520 / debt, 4)
                        End If
                    End With
                Case "ReceivableAccountsFraction"
                    With Me
                        Dim totalAssets As Double = .GetParameter("TotalAssets")
                        param = 0
                        If totalAssets <> 0 Then
                            param = Math.Round(.GetParameter("LongtermReceivableAccounts") / totalAssets, 2)
                        End If
                    End With
                Case "ROA"
                    With Me
                        Dim totalAssets As Double = .GetParameter("TotalAssets")
                        param = 0
                        If totalAssets <> 0 Then
                            param = Math.Round(.GetParameter("NetProfit") / totalAssets, 4)
                        End If
                    End With
                Case "NetProfitNorm"
                    With Me
                        Dim netReceipt As Double = .GetParameter("NetReceipt")
                        param = 0
                        If netReceipt <> 0 Then
                            param = Math.Round(.GetParameter("NetProfit") / netReceipt, 4)
                        End If
                    End With
                Case "ObligationsSecurityTotalCoef"
                    ' The denominator here is built from columns directly rather than from the
                    ' named obligation groups: it uses b1400 as a whole in place of b1410+b1450.
                    Dim Obligations = _datarow.b1520 + _datarow.b1510 + _datarow.b1550 + _datarow.b1400
                    param = 0
                    If Obligations <> 0 Then
                        param = Math.Round(Me.GetParameter("TotalAssets") / Obligations, 2)
                    End If
                Case "ObligationsSecurityFloatingCoef"
                    Dim Obligations = _datarow.b1520 + _datarow.b1510 + _datarow.b1550 + _datarow.b1400
                    param = 0
                    If Obligations <> 0 Then
                        ' Total assets less b1220 (the NDS figure) form the numerator. For
                        ' example, (1000-100)/450 = 2.
                        param = Math.Round((_datarow.b1600 - _datarow.b1220) / Obligations, 2)
                    End If
                Case "NetAssets"
                    ' For example, b1600=1000, b1170=50, b1400=200, b1500=300 and b1530=100 give
                    ' 1000-50-(200+300-100) = 550.
                    param = Math.Round(_datarow.b1600 - _datarow.b1170 - (_datarow.b1400 + _datarow.b1500 - _datarow.b1530), 2)
                Case "DebtsFraction"
                    With Me
                        Dim debt As Double = _datarow.b1700
                        param = 0
                        If debt <> 0 Then
                            param = Math.Round(_datarow.b1520 / _datarow.b1700, 4)
                        End If
                    End With
                Case "ShorttermDebtsFraction"
                    param = 0
                    If _datarow.b1700 <> 0 Then
                        param = Math.Round(_datarow.b1520 / _datarow.b1700, 4)
                    End If
                Case "BankruptEstate"
                    param = _datarow.b1600

                ' An unknown name passes an exception naming it to Alert.ShowErrorBox. If that
                ' call returns, param was never assigned, so the method yields 0.
                Case Else
                    Alert.ShowErrorBox(New Exception("FinancialState.GetParameter: illegal parameter name " & ParameterName), Nothing)
            End Select
        End With
        Return param
    End Function
End Class
