Namespace Model

    ''' <summary>
    ''' An address kept as the JSON of the address page (OBVEVO.Domain.Address.AddressModel, as
    ''' Manager.sro_address_json holds it), read into the parts of an Address.
    ''' </summary>
    Public Class ExtendedAddress
        Inherits OBVEVO.Domain.Address.Address

        Public Sub New(ByVal addressJson As String)
            Dim model As New OBVEVO.Domain.Address.AddressModel(addressJson)
            PostIndex = model.индекс
            Subject = model.субъект.text
            Area = model.район.text
            City = model.город.text
            Street = model.улица.text
            House = model.дом
            Building = model.корпус
            Office = model.квартира
            AddressString = model.полныйАдрес
        End Sub

    End Class

End Namespace
