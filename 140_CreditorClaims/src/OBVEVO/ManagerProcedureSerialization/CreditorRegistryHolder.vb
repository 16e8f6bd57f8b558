' Extends the contact shape with an ownerInfo object; its RegistryOwner starts as Nothing.
Imports Newtonsoft.Json
Imports OBVEVO.Domain.Procedures

Namespace OBVEVO.ManagerProcedureSerialization
    Public Class CreditorRegistryHolder
        Inherits ManProcContact


        <JsonProperty("ownerInfo")>
        Public RegistryOwner As RegistryOwner

    End Class
End Namespace
