' Fills report parameters for a financial-analysis generator that is built with
' Settings.FINANALIZ_CODE_2, by routing each parameter row's upper-cased dataname to an evaluation
' helper. A recognised name yields a string value, which is appended to PreparedParameters as a
' new row for the document, followed by one step event. Any other name is handed unchanged to the
' base implementation, which then decides what to add. The routing table is the only place that
' ties a dataname to its helper.
Imports System.Drawing.Drawing2D
Imports Xceed.Chart.Core

Imports OBVEVO.Common
Imports OBVEVO.Data
Imports OBVEVO.Data.InternalDS
Imports OBVEVO.Data.ParamsDS

Public Class FAGeneratorNG
    Inherits FABaseGenerator

    Public Sub New(ByVal AManProcID As Guid, ByVal AManagerID As Guid, ByVal AProcedureID As Guid, ByVal ADeptorID As Guid, ByVal AFinanalizID As Guid)
        MyBase.New(Settings.FINANALIZ_CODE_2, AManProcID, AManagerID, ADeptorID, AProcedureID, AFinanalizID)
    End Sub

    Protected Overrides Sub PreparePreconstructedParameterEx(ADocumentID As System.Guid, PreparedParameters As OBVEVO.Data.InternalDS.PropsDataTable, row As OBVEVO.Data.ParamsDS.ParamsRow)
        Dim dataname As String = row.dataname.ToUpper
        Dim res As String = String.Empty

        ' Matching is case-insensitive because the name is upper-cased before comparison, and the
        ' helpers receive that upper-cased form through dataname.
        Select Case row.dataname.ToUpper
            Case "FINANALIZ.UNIT",
                 "FINANALIZ.GENONDATE",
                 "FINANALIZ.PERIOD.BEGIN",
                 "FINANALIZ.PERIOD.END",
                 "FINANALIZ.REQUIREDACTIVES",
                 "FINANALIZ.NDS",
                 "FINANALIZ.DEBITORDEBTS",
                 "FINANALIZ.PROPERTYTOSELL",
                 "FINANALIZ.COST",
                 "FINANALIZ.VARIABLE_COST",
                 "FINANALIZ.CONSTANT_COST",
                 "FINANALIZ.RECEIPTS"
                res = EvalBaseParams(dataname)
            Case "FINANALIZ.BALANCE"
                ' Reads b1130 from the last entry of FADataCache.FinanalizDataNb, so the cache
                ' must hold at least one entry before this parameter is requested.
                res = CStr(FADataCache.FinanalizDataNb(FADataCache.FinanalizDataNb.Count - 1).b1130)
            Case "FINANALIZ.TF1",
                 "FINANALIZ.TF2",
                 "FINANALIZ.TF3",
                 "FINANALIZ.TF4",
                 "FINANALIZ.TF5",
                 "FINANALIZ.TF6",
                 "FINANALIZ.TF7",
                 "FINANALIZ.TF8",
                 "FINANALIZ.TF9",
                 "FINANALIZ.TF10",
                 "FINANALIZ.TF11",
                 "FINANALIZ.TF12",
                 "FINANALIZ.TF13",
                 "FINANALIZ.TF14",
                 "FINANALIZ.TF15",
                 "FINANALIZ.TF16"
                res = EvalBaseCoef(dataname)
            Case "FINANALIZ.TF17",
                 "FINANALIZ.TF18",
                 "FINANALIZ.TF19",
                 "FINANALIZ.TF20"
                res = EvalSolvencyCoef(dataname)
            Case "FINANALIZ.TF21",
                 "FINANALIZ.TF22",
                 "FINANALIZ.TF23",
                 "FINANALIZ.TF24"
                res = EvalStabilityCoef(dataname)
            Case "FINANALIZ.TF25",
                 "FINANALIZ.TF26"
                res = EvalActivityCoef(dataname)
            Case "FINANALIZ.TF30",
                 "FINANALIZ.TF31",
                 "FINANALIZ.TF32"
                res = EvalFictbankruptCoef(dataname)
            Case "FINANALIZ.TF27",
                 "FINANALIZ.TF28",
                 "FINANALIZ.TF29",
                 "FINANALIZ.TF33"
                res = EvalAssets(dataname)
            Case "FINANALIZ.TF34",
                 "FINANALIZ.TF35",
                 "FINANALIZ.TF36",
                 "FINANALIZ.TF36_1",
                 "FINANALIZ.TF37",
                 "FINANALIZ.TF37_1"
                res = EvalLiabilities(dataname)
            Case "FINANALIZ.TF38"
                res = EvalOperatedActivity()
            Case Else
                ' The sub exits here so the base call's handling is not followed by a second row
                ' and an extra step event.
                MyBase.PreparePreconstructedParameterEx(ADocumentID, PreparedParameters, row)
                Exit Sub
        End Select

        ' The new row copies source, name, type, id and visibility from the parameter row and
        ' carries the computed value.
        PreparedParameters.AddPropsRow(ADocumentID, row.datasource, row.dataname, row.name, row.type, res, row.param_id, True, row.visible)
        RaiseStepEvent()
    End Sub

End Class
