Imports System.Reflection
Imports System.Runtime.Serialization
Imports System.Windows.Forms
Imports CreditorClaims
Imports OBVEVO.Data

''' <summary>
''' The estate item form (140 ItemEditForm) cannot be created under Mono: its exposure tab's texts are hidden strings
''' (README, "Not runnable here"). Its region combo is therefore given to the form without its constructor, filled as
''' the form's Load fills it, and the stored region selected and read back through the form's own steps.
''' </summary>
Public Class EstateItemFormTests

    <Fact>
    Public Sub TheRegionLoadedIntoTheFormIsSavedUnderItsCode()
        Dim form = CType(FormatterServices.GetUninitializedObject(GetType(ItemEditForm)), ItemEditForm)
        Using combo As New ComboBox()
            combo.Items.AddRange(RegionAddressDictionary.AllAddressRegion.Select(Function(item) item).ToArray())
            GetType(ItemEditForm).GetProperty("cmbRegion", BindingFlags.NonPublic Or BindingFlags.Instance).SetValue(form, combo)
            Dim run = Function(name As String, args As Object()) GetType(ItemEditForm).GetMethod(name, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(form, args)
            ' LoadItemData: the row's region_code as the region's name.
            run("SelectRegion", {RegionAddressHelper.RegionByCode("50")})
            ' SaveItemData: the chosen region back as the row's region_code.
            Assert.Equal(50S, run("SelectedRegionCode", {}))
        End Using
    End Sub

End Class
