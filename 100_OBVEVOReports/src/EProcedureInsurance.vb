' Binds the inherited insurer and requisities attributes of EInsurance to parameter ids 284 and
' 285 for an additional liability insurance contract.
Imports OBVEVO.Reports.CS.ReportLib.OfficeAddin
Imports OBVEVO.Reports.CS.ReportLib

<Action("Дополнительный договор страхования", "Страховка")>
Public Class EProcedureInsurance
    Inherits EInsurance

    Protected Friend Shared _ParamIdentities As Long() = {284, 285}

    Sub New()
        MyBase.New("Страховка", ElementKind.Group, "Дополнительный договор страхования ответственности")

        Me.insurer.Tag = 284
        Me.requisities.Tag = 285

    End Sub

End Class
