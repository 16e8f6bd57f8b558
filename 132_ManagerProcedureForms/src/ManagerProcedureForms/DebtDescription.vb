' Maps a serialized debt record (short description, reference link, estimated price) onto three
' string properties, using the data contract serializer's attribute-driven member naming.
Imports System.Runtime.Serialization

Namespace ManagerProcedureForms
    ''' <summary>
    ''' All three values are strings, including the price, so nothing here parses or checks them.
    ''' Absent members deserialize as Nothing.
    ''' </summary>
    <DataContract()>
    Public Class DebtDescription
        ''' <summary>
        ''' Backing fields for the properties below, which only read and write them.
        ''' </summary>
        Private mShortDescription As String
        Private mMimelioUrl As String
        Private mMimelioPrice As String

        ''' <summary>
        ''' The serialized key comes from Name, not the property name, so renaming the property is
        ''' harmless but changing Name breaks existing payloads.
        ''' </summary>
        <DataMember(Name:="краткоеОписание")>
        Public Property ShortDescription() As String
            Get
                Return mShortDescription
            End Get
            Set(ByVal value As String)
                mShortDescription = value
            End Set
        End Property

        <DataMember(Name:="ссылкаНаСправку")>
        Public Property MimelioUrl() As String
            Get
                Return mMimelioUrl
            End Get
            Set(ByVal value As String)
                mMimelioUrl = value
            End Set
        End Property

        ''' <summary>
        ''' The payload name, not the property name, decides which incoming member fills this price.
        ''' </summary>
        <DataMember(Name:="оценочнаяСтоимостьЗадолженности")>
        Public Property MimelioPrice() As String
            Get
                Return mMimelioPrice
            End Get
            Set(ByVal value As String)
                mMimelioPrice = value
            End Set
        End Property
    End Class
End Namespace
