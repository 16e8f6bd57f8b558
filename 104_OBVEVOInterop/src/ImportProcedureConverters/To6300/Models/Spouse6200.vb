' Describes one spouse as it appears in the spouses array of the debtor JSON. Newtonsoft fills it
' by the JsonProperty names through ToObject in the 6.3.0 converter, which maps each instance onto
' a DebtorFamily row. Name history, marriage, passport, address and death data use their own
' nested model types.
Namespace OBVEVO.Interop.ImportProcedureConverters.To6300.Models

    ''' <summary>
    ''' Данные об отдельном супруге должника, которые прнимаются из платформы 1С.
    ''' Структура версии 6.2.0
    ''' </summary>
    Friend Class Spouse6200

        <Newtonsoft.Json.JsonProperty("lastName")>
        Public Property LastName As String

        <Newtonsoft.Json.JsonProperty("firstName")>
        Public Property FirstName As String

        <Newtonsoft.Json.JsonProperty("middleName")>
        Public Property MiddleName As String

        <Newtonsoft.Json.JsonProperty("previousFio")>
        Public Property PreviousFio As IList(Of SpousePreviousFio6200) = New List(Of SpousePreviousFio6200)

        <Newtonsoft.Json.JsonProperty("marriage")>
        Public Property Marriage As Marriage6200

        '(Не применяется в 6.6.1.0)
        <Newtonsoft.Json.JsonProperty("certificate")>
        Public Property Certificate As String

        '(Не применяется в 6.6.1.0)
        <Newtonsoft.Json.JsonProperty("certificateNumber")>
        Public Property CertificateNumber As String

        '(Не применяется в 6.6.1.0)
        <Newtonsoft.Json.JsonProperty("certificateSerial")>
        Public Property CertificateSerial As String

        '(Не применяется в 6.6.1.0)
        <Newtonsoft.Json.JsonProperty("certificateIssued")>
        Public Property CertificateIssued As String

        <Newtonsoft.Json.JsonProperty("passport")>
        Public Property Passport As SpousePassport6200

        <Newtonsoft.Json.JsonProperty("birthDate")>
        Public Property BirthDate As String

        <Newtonsoft.Json.JsonProperty("birthPlace")>
        Public Property BirthPlace As String

        <Newtonsoft.Json.JsonProperty("inn")>
        Public Property INN As String

        <Newtonsoft.Json.JsonProperty("snils")>
        Public Property SNILS As String

        <Newtonsoft.Json.JsonProperty("address")>
        Public Property Address As SpouseAddress6200

        'GUID
        <Newtonsoft.Json.JsonProperty("id")>
        Public Property ID As String

#Region "Смерть супруга"
        <Newtonsoft.Json.JsonProperty("deathDataEntry")>
        Public Property DeathDataEntry As SpouseDeathDataEntryModel6200 = New SpouseDeathDataEntryModel6200
#End Region
    End Class

End Namespace
