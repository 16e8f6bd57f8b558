''' <summary>
''' Supplies values for report parameters of the FICTBANKRUPT document kind by overriding the base
''' generator's per-parameter hook. Each parameter row is matched by its upper-cased data name.
''' Period bounds go to EvalBaseParams, and the TF17–TF20 names go to EvalSolvencyCoef. The
''' liquidity, obligation-security and solvency names are computed here from FinAnalyzer, and any
''' other name is handed to the base class. A value produced in this class is stored as a new row in
''' the prepared properties table.
''' </summary>
Public Class FBGenerator
    Inherits FABaseGenerator

    ''' <summary>
    ''' Passes the arguments on with Common.Settings.FICTBANKRUPT in front. The base receives the
    ''' debtor ID before the procedure ID, which is the reverse of this signature's order.
    ''' </summary>
    Public Sub New(ByVal AManProcID As Guid, _
                   ByVal AManagerID As Guid, _
                   ByVal AProcedureID As Guid, _
                   ByVal ADeptorID As Guid, _
                   ByVal AFinanalizID As Guid)
        MyBase.New(Common.Settings.FICTBANKRUPT, AManProcID, AManagerID, ADeptorID, AProcedureID, AFinanalizID)
    End Sub

    Protected Overrides Sub PreparePreconstructedParameterEx(ByVal ADocumentID As Guid, _
                                                             ByVal PreparedParameters As OBVEVO.Data.InternalDS.PropsDataTable, _
                                                             ByVal row As OBVEVO.Data.ParamsDS.ParamsRow)
        ' Only the upper-cased copy is compared, so matching ignores case, while the stored row
        ' keeps its original dataname.
        Dim name_up As String = row.dataname.ToUpper
        Dim sret As String = String.Empty
        Select Case name_up
            Case "FINANALIZ.PERIOD.BEGIN", _
                 "FINANALIZ.PERIOD.END"
                sret = EvalBaseParams(name_up)
            Case "FINANALIZ.TF17", _
                "FINANALIZ.TF18", _
                "FINANALIZ.TF19", _
                "FINANALIZ.TF20"
                sret = EvalSolvencyCoef(name_up)
            ' Every name in this group needs a matching case in AbsLiquidCashTotRiskyAssetsCoef;
            ' otherwise its value becomes the name followed by "-- Not implemented".
            Case "FICTBANKRUPT.KABL.MAX", _
                 "FICTBANKRUPT.KABL.BEGIN", _
                 "FICTBANKRUPT.KABL.END", _
                 "FICTBANKRUPT.KABL.RATE.DESC", _
                 "FICTBANKRUPT.KABL.RATE.VALUE", _
                 "FICTBANKRUPT.KABL.END_PERCENT", _
                 "FICTBANKRUPT.KCURL.BEGIN", _
                 "FICTBANKRUPT.KCURL.END", _
                 "FICTBANKRUPT.KCURL.CONCLUSION", _
                 "FICTBANKRUPT.KCURL.RATE.DESC", _
                 "FICTBANKRUPT.KCURL.RATE.VALUE", _
                 "FICTBANKRUPT.KOBLIGATION_SECURITY.BEGIN", _
                 "FICTBANKRUPT.KOBLIGATION_SECURITY.END", _
                 "FICTBANKRUPT.KOBLIGATION_SECURITY.RATE.DESC", _
                 "FICTBANKRUPT.KOBLIGATION_SECURITY.RATE.VALUE", _
                 "FICTBANKRUPT.KOBLIGATION_SECURITY.CONCLUSION", _
                 "FICTBANKRUPT.KURRENT_SOLVENCY.BEGIN", _
                 "FICTBANKRUPT.KURRENT_SOLVENCY.RATE.CHANGED", _
                 "FICTBANKRUPT.KURRENT_SOLVENCY.END", _
                 "FICTBANKRUPT.KURRENT_SOLVENCY.RATE.DESC", _
                 "FICTBANKRUPT.KURRENT_SOLVENCY.RATE.VALUE"
                sret = AbsLiquidCashTotRiskyAssetsCoef(name_up)
            Case Else
                ' The Return skips the AddPropsRow below and leaves this row entirely to the base
                ' implementation.
                MyBase.PreparePreconstructedParameterEx(ADocumentID, PreparedParameters, row)
                Return
        End Select
        ' Copies the row's metadata and stores the computed text as the value. The True argument
        ' is fixed for every row produced here.
        PreparedParameters.AddPropsRow(ADocumentID, row.datasource, row.dataname, row.name, row.type, sret, row.param_id, True, row.visible)
    End Sub

    ''' <summary>
    ''' Builds the text for one liquidity or solvency parameter. When FinAnalyzer reports no states,
    ''' the result is an empty string for any name, not a value and not the not-implemented marker.
    ''' </summary>
    Private Function AbsLiquidCashTotRiskyAssetsCoef(ByVal name_up As String) As String
        Dim sret As New System.Text.StringBuilder
        If FinAnalyzer.GetStatesCount > 0 Then
            Select Case name_up
                Case "FICTBANKRUPT.KABL.MAX"
                    ' Numbers are appended through StringBuilder.Append, which formats them with
                    ' the current culture's default formatting.
                    sret.Append(FinAnalyzer.GetMaxValue("AbsoluteLiquidityCoef"))
                Case "FICTBANKRUPT.KABL.BEGIN"
                    sret.Append(FinAnalyzer.GetStartValue("AbsoluteLiquidityCoef"))
                Case "FICTBANKRUPT.KABL.END"
                    sret.Append(FinAnalyzer.GetEndValue("AbsoluteLiquidityCoef"))
                Case "FICTBANKRUPT.KABL.END_PERCENT"
                    ' Gives the end coefficient as a percentage rounded to two decimals; an end
                    ' value of 0.2, for example, gives 20.
                    sret.Append(Math.Round(100 * FinAnalyzer.GetEndValue("AbsoluteLiquidityCoef"), 2))
                Case "FICTBANKRUPT.KABL.RATE.DESC"
                    AppendRateDescText(sret, "AbsoluteLiquidityCoef")
                Case "FICTBANKRUPT.KABL.RATE.VALUE"
                    sret.Append(FinAnalyzer.GetRightWidth("AbsoluteLiquidityCoef"))
                Case "FICTBANKRUPT.KCURL.BEGIN"
                    sret.Append(FinAnalyzer.GetStartValue("CurrentLiquidityCoef"))
                Case "FICTBANKRUPT.KCURL.END"
                    sret.Append(FinAnalyzer.GetEndValue("CurrentLiquidityCoef"))
                Case "FICTBANKRUPT.KCURL.RATE.DESC"
                    AppendRateDescText(sret, "CurrentLiquidityCoef")
                Case "FICTBANKRUPT.KCURL.RATE.VALUE"
                    sret.Append(FinAnalyzer.GetRightWidth("CurrentLiquidityCoef"))
                Case "FICTBANKRUPT.KCURL.CONCLUSION"
                    ' A coefficient of exactly 1 selects the sufficiency word, and anything below
                    ' 1 selects the shortage word.
                    If FinAnalyzer.GetEndValue("CurrentLiquidityCoef") >= 1 Then
                        sret.Append("достаточности")
                    Else
                        sret.Append("нехватке")
                    End If
                Case "FICTBANKRUPT.KOBLIGATION_SECURITY.BEGIN"
                    sret.Append(FinAnalyzer.GetStartValue("ObligationSecurityCoef"))
                Case "FICTBANKRUPT.KOBLIGATION_SECURITY.END"
                    sret.Append(FinAnalyzer.GetEndValue("ObligationSecurityCoef"))
                Case "FICTBANKRUPT.KOBLIGATION_SECURITY.RATE.DESC"
                    AppendRateDescText(sret, "ObligationSecurityCoef")
                Case "FICTBANKRUPT.KOBLIGATION_SECURITY.RATE.VALUE"
                    sret.Append(FinAnalyzer.GetRightWidth("ObligationSecurityCoef"))
                Case "FICTBANKRUPT.KOBLIGATION_SECURITY.CONCLUSION"
                    ' Uses the same threshold of 1 as the current-liquidity conclusion, with
                    ' adjective forms instead.
                    If FinAnalyzer.GetEndValue("ObligationSecurityCoef") >= 1 Then
                        sret.Append("достаточной")
                    Else
                        sret.Append("недостаточной")
                    End If
                Case "FICTBANKRUPT.KURRENT_SOLVENCY.BEGIN"
                    sret.Append(FinAnalyzer.GetStartValue("CurrentSolvencyCoef"))
                Case "FICTBANKRUPT.KURRENT_SOLVENCY.END"
                    sret.Append(FinAnalyzer.GetEndValue("CurrentSolvencyCoef"))
                ' Only the current solvency coefficient has a changed-text parameter, and it is
                ' based on GetRelWidth rather than GetRightWidth.
                Case "FICTBANKRUPT.KURRENT_SOLVENCY.RATE.CHANGED"
                    AppendRateChangedtext(sret, "CurrentSolvencyCoef")
                Case "FICTBANKRUPT.KURRENT_SOLVENCY.RATE.DESC"
                    AppendRateDescText(sret, "CurrentSolvencyCoef")
                Case "FICTBANKRUPT.KURRENT_SOLVENCY.RATE.VALUE"
                    sret.Append(FinAnalyzer.GetRightWidth("CurrentSolvencyCoef"))
                Case Else
                    ' Reached only for a name that the caller routes here but that has no case
                    ' above; the marker then appears in the document text.
                    sret.Append(name_up & "-- Not implemented")
            End Select
        End If
        Return sret.ToString
    End Function

    ''' <summary>
    ''' Appends the growth word when GetRightWidth is 100 or more and the decline word otherwise, so
    ''' exactly 100 reads as growth and 99.9 as decline.
    ''' </summary>
    Private Sub AppendRateDescText(ByVal builder As System.Text.StringBuilder, ByVal arg As String)
        builder.Append(IIf(FinAnalyzer.GetRightWidth(arg) >= 100, "роста", "снижения"))
    End Sub

    ''' <summary>
    ''' Follows the pattern of AppendRateDescText but uses GetRelWidth with a threshold of zero: 0
    ''' gives the increased form and any negative value gives the decreased form.
    ''' </summary>
    Friend Sub AppendRateChangedtext(ByVal builder As System.Text.StringBuilder, ByVal arg As String)
        builder.Append(IIf(FinAnalyzer.GetRelWidth(arg) >= 0, "возрос", "снизился"))
    End Sub

End Class
