' Data contract for a debtor's registration identifiers and name, serialized under Russian member
' names rather than under the field names.
Imports System.Runtime.Serialization

Namespace ManagerProcedureForms
    <DataContract()>
    Public Class DebtorIdentity
        <DataMember(Name:="огрн")>
        Public Ogrn As String
        <DataMember(Name:="инн")>
        Public Inn As String
        <DataMember(Name:="снилс")>
        Public Snils As String
        <DataMember(Name:="наименование")>
        Public Name As String
    End Class
End Namespace
