' Data contracts for exchanging debt information: a request carries the holder's identifiers plus
' debts keyed by Guid, and the response returns help info under the same kind of keys. Serialized
' member names are set explicitly through DataMember Name.
Imports System.Runtime.Serialization

Namespace CreditorClaims

<DataContract>
Public Class DebtorInfo2
    <DataMember(Name:="огрн")>
    Public Ogrn As String
    <DataMember(Name:="инн")>
    Public Inn As String
    <DataMember(Name:="снилс")>
    Public Snils As String
    <DataMember(Name:="наименование")>
    Public DebtorName As String
End Class

<DataContract>
Public Class DebtsRequest
    ''' <summary>
    ''' DataContractSerializer does not run constructors when it deserializes, so these defaults
    ''' apply only to objects built in code.
    ''' </summary>
    Public Sub New()
        DebtorData = New DebtorInfo2()
        DebtList = New Dictionary(Of Guid, OBVEVO.DebtData)()
    End Sub

    <DataMember(Name:="долгодержатель")>
    Public Property DebtorData As DebtorInfo2

    <DataMember(Name:="задолженности")>
    Public Property DebtList As IDictionary(Of Guid, OBVEVO.DebtData)

    Public ReadOnly Property GetRequestHash As String
        Get
            Return String.Empty
        End Get
    End Property
End Class

<DataContract>
Public Class DebtsResponse
    Public Sub New()
        DebtList = New Dictionary(Of Guid, DebtHelpInfo)()
    End Sub

    ''' <summary>
    ''' With no Name given, this member is serialized as "DebtList", unlike the Russian-named
    ''' members elsewhere.
    ''' </summary>
    <DataMember>
    Public Property DebtList As IDictionary(Of Guid, DebtHelpInfo)
End Class

<DataContract>
Public Class DebtHelpInfo
    <DataMember(Name:="краткоеОписание")>
    Public Property ShortDescription As String

    <DataMember(Name:="ссылкаНаСправку")>
    Public Property MimelioUrl As String

    <DataMember(Name:="оценочнаяСтоимостьЗадолженности")>
    Public Property MimelioPrice As String
End Class

End Namespace
