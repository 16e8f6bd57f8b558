' Describes a contact reused by the court, judge, declarant, newspaper and registry holder shapes.
' Every string starts as String.Empty, so an unfilled contact serializes with empty strings rather
' than nulls.
Imports Newtonsoft.Json

Namespace OBVEVO.ManagerProcedureSerialization
    Public Class ManProcContact

        <JsonProperty("title")>
        Public Title As String = String.Empty

        <JsonProperty("contactId")>
        Public ContactId As Guid

        <JsonProperty("contactType")>
        Public ContactType As String = String.Empty

        <JsonProperty("shortName")>
        Public ShortName As String = String.Empty

        <JsonProperty("inn")>
        Public INN As String = String.Empty

        <JsonProperty("ogrn")>
        Public OGRN As String = String.Empty

        <JsonProperty("kpp")>
        Public KPP As String = String.Empty

        <JsonProperty("bik")>
        Public BIK As String = String.Empty

        ''' <summary>
        ''' The JSON key here is korrscher while the field is Korrschet; the attribute decides the
        ''' key, so readers of the JSON must use korrscher.
        ''' </summary>
        <JsonProperty("korrscher")>
        Public Korrschet As String = String.Empty

        <JsonProperty("address")>
        Public Address As String = String.Empty

        <JsonProperty("addressf")>
        Public Addressf As String = String.Empty

        <JsonProperty("phone")>
        Public Phone As String = String.Empty

        <JsonProperty("director")>
        Public Director As String = String.Empty

    End Class
End Namespace
