' Fills the two list attributes with HTML that KMObjectsText and PersonalItemsText generate for
' the generator's ManProcID, then runs the base parameter pass; it is compiled only when BSP is
' defined.
Imports Microsoft.Office.Interop
Imports Microsoft.Office.Interop.Word
Imports OBVEVO.Reports.CS.ReportLib
#If BSP Then
<CS.ReportLib.OfficeAddin.Action("Имущество", "Имущество")>
Public Class EItemList : Inherits AMAElement

<AMAAttribute(875, "Список_имущества_КМ")>
<OfficeAddin.Action("Список имущества КМ")>
Protected kmList As Attribute


<AMAAttribute(876, "Список_имущества_ИГ")>
<OfficeAddin.Action("Список имущества ИГ")>
Protected personalItemList As Attribute

Protected Friend Shared _ParamIdentities() As Long = New Long() {875, 876}

Protected Overrides Sub _Eval(ByVal context As Object)
    ' TryCast yields Nothing for any other context, so HTML generation is skipped but the base
    ' parameter pass still runs.
    Dim gen As DocumentGenerator = TryCast(context, DocumentGenerator)
    If Not gen Is Nothing Then
        Dim kmObjectsText As New KMObjectsText
        kmList.Value = kmObjectsText.GenerateHtml(gen.ManProcID)
        ' Normalised so the attribute never holds Nothing after generation.
        If kmList.Value Is Nothing Then kmList.Value = String.Empty


        Dim ImText As New PersonalItemsText
        personalItemList.Value = ImText.GenerateHtml(gen.ManProcID)
        If personalItemList.Value Is Nothing Then personalItemList.Value = String.Empty

    End If

    MyBase._Eval(context)
End Sub
Public Sub New()
    MyBase.New("Имущество", ElementKind.Body, "Имущество")
End Sub
End Class
#End If
