Imports OBVEVO.Data

''' <summary>
''' The SRO dialog of the manager's card (140 SroPropsForms.SroPropsForm) writes its data back to the manager row
''' (WriteToManagerRow) after OK: a manager without an SRO address, saved unedited, keeps his SRO data and load date.
''' </summary>
Public Class SroSaveTests

    <Fact>
    Public Sub The_SRO_dialog_saves_a_manager_without_an_SRO_address()
        Dim manager = New ManagerDS().Manager.NewManagerRow()
        manager.manager_id = Guid.NewGuid()
        manager.shortsro = "СРО АУ"
        manager.memberof = "Союз арбитражных управляющих"
        manager.sro_inn = "7700000000"
        manager.sro_ogrn = "1027700000000"
        manager.member_no = "0042"
        manager.sro_address_json = ""
        manager.datamart_sro_email = ""
        manager.datamart_sro_has_access = "False"
        manager.datamart_sro_access_load_date = New Date(2024, 1, 15)
        Using dialog As New SroPropsForms.SroPropsForm(manager)
            dialog.WriteToManagerRow(manager)
        End Using
        Assert.Equal("СРО АУ", manager.shortsro)
        Assert.True(manager.Issro_addressNull())
        Assert.Equal(New Date(2024, 1, 15), manager.datamart_sro_access_load_date)
    End Sub

End Class
