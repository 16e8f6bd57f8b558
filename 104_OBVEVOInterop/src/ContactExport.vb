' Adapts contact rows of a ContactDS to the GALRIRIX economic-subject interfaces so an exporter
' can read people and organizations through them. Home is the entry point: each Add call creates a
' fresh row in its own private ContactDS, wraps it in an Organization or a Person, and appends the
' wrapper to one list that both EconomicItems and Contragents return. The wrappers read and write
' the row directly and build a new Address from the row's address columns on every read. Most
' other members answer with empty strings or Nothing, or do nothing, so transactions, duplicate
' search and custom fields have no effect here.
Imports System.Web
Imports OBVEVO.Common
Imports OBVEVO.Data
Imports OBVEVO.Common.CS.BLL
Imports Newtonsoft.Json
Imports GALRIRIX.Economic.Subjects

Namespace OBVEVO.Interop
    Public Class ContactExport
        ''' <summary>
        ''' Plain holder for the four address parts. Every field starts as an empty string rather
        ''' than Nothing, so an unset part reads as "".
        ''' </summary>
        Public Class Address
            Implements GALRIRIX.Economic.Subjects.IAddress
            Private _ZipCode As String = ""
            Private _AddressLine As String = ""
            Private _City As String = ""
            Private _Province As String = ""

            Public Property Province As String Implements GALRIRIX.Economic.Subjects.IAddress.Province
                Get
                    Return Me._Province
                End Get
                Set(ByVal Value As String)
                    Me._Province = Value
                End Set
            End Property


            Public Property AddressLine As String Implements GALRIRIX.Economic.Subjects.IAddress.AddressLine
                Get
                    Return Me._AddressLine
                End Get
                Set(ByVal Value As String)
                    Me._AddressLine = Value
                End Set
            End Property


            Public Property City As String Implements GALRIRIX.Economic.Subjects.IAddress.City
                Get
                    Return Me._City
                End Get
                Set(ByVal Value As String)
                    Me._City = Value
                End Set
            End Property


            Public Property ZipCode As String Implements GALRIRIX.Economic.Subjects.IAddress.ZipCode
                Get
                    Return Me._ZipCode
                End Get
                Set(ByVal Value As String)
                    Me._ZipCode = Value
                End Set
            End Property

        End Class

        Public Class Organization
            Implements GALRIRIX.Economic.Subjects.ILegalPerson


            ''' <summary>
            ''' The wrapped row, which every getter and setter uses directly, so writes through the
            ''' interface change the row itself. There is no null check, so a Nothing row fails on
            ''' first access.
            ''' </summary>
            Private mContactRow As ContactDS.ContactRow

            Public Sub New(ByVal contact_row As ContactDS.ContactRow)
                mContactRow = contact_row
            End Sub

            ''' <summary>
            ''' Name and ShortName both read ContactFullName but write lastname. After a set,
            ''' reading back returns whatever ContactFullName gives for the row, not necessarily the
            ''' value that was set.
            ''' </summary>
            Public Property Name As String Implements GALRIRIX.Economic.Subjects.ILegalPerson.Name
                Get
                    Return mContactRow.ContactFullName
                End Get
                Set(ByVal Value As String)
                    mContactRow.lastname = Value
                End Set
            End Property

            ''' <summary>
            ''' NameTo, Email and Note always read as empty and discard writes, since no column
            ''' backs them.
            ''' </summary>
            Public Property NameTo() As String Implements ILegalPerson.NameTo
                Get
                    Return String.Empty
                End Get
                Set(ByVal value As String)

                End Set
            End Property

            Public Property ShortName As String Implements GALRIRIX.Economic.Subjects.ILegalPerson.ShortName
                Get
                    Return mContactRow.ContactFullName
                End Get
                Set(ByVal Value As String)
                    mContactRow.lastname = Value
                End Set
            End Property


            Public Property Email As String Implements GALRIRIX.Economic.Subjects.ILegalPerson.Email
                Get
                    Return String.Empty
                End Get
                Set(ByVal Value As String)

                End Set
            End Property

            Public Property Note As String Implements GALRIRIX.Economic.Subjects.ILegalPerson.Note
                Get
                    Return String.Empty
                End Get
                Set(ByVal Value As String)

                End Set
            End Property


            ''' <summary>
            ''' Each read builds a new Address from post_index, city, region1 and a_address. Two
            ''' reads give two distinct objects, and edits to either are not written back to the
            ''' row.
            ''' </summary>
            Public ReadOnly Property Address As GALRIRIX.Economic.Subjects.IAddress Implements GALRIRIX.Economic.Subjects.ILegalPerson.Address
                Get
                    Dim addres As GALRIRIX.Economic.Subjects.IAddress
                    addres = New Address With {.ZipCode = mContactRow.post_index, .City = mContactRow.city, .Province = mContactRow.region1, .AddressLine = mContactRow.a_address}
                    Return addres
                End Get
            End Property

            ''' <summary>
            ''' Delete and StartEdit do nothing and ignore the transaction they receive.
            ''' </summary>
            Public Sub Delete(ByVal t As ITransaction) Implements GALRIRIX.Economic.Subjects.ILegalPerson.Delete

            End Sub

            ''' <summary>
            ''' Returns the runtime type of the wrapper rather than the interface type.
            ''' </summary>
            Public ReadOnly Property Type As System.Type Implements GALRIRIX.Economic.Subjects.ILegalPerson.Type
                Get
                    Return Me.GetType()
                End Get
            End Property

            Public Sub StartEdit(ByVal t As ITransaction) Implements ILegalPerson.StartEdit

            End Sub

            ''' <summary>
            ''' Returns Nothing rather than an empty list, so a caller that enumerates it has to
            ''' check for Nothing first.
            ''' </summary>
            Public ReadOnly Property CustomFields() As System.Collections.IList Implements ILegalPerson.CustomFields
                Get
                    Return Nothing
                End Get
            End Property
        End Class


        ''' <summary>
        ''' Wraps a row as a natural person. Unlike Organization, the three name properties map
        ''' one-to-one to the firstname, middlename and lastname columns in both directions.
        ''' </summary>
        Public Class Person
            Implements GALRIRIX.Economic.Subjects.INaturalPerson

            Private mContactRow As ContactDS.ContactRow

            Public Sub New(ByVal contact_row As ContactDS.ContactRow)
                mContactRow = contact_row
            End Sub

            Public Property FirstName() As String Implements GALRIRIX.Economic.Subjects.INaturalPerson.FirstName
                Get
                    Return mContactRow.firstname
                End Get
                Set(ByVal value As String)
                    mContactRow.firstname = value
                End Set
            End Property

            Public Property MiddleName() As String Implements GALRIRIX.Economic.Subjects.INaturalPerson.MiddleName
                Get
                    Return mContactRow.middlename
                End Get
                Set(ByVal value As String)
                    mContactRow.middlename = value
                End Set
            End Property

            Public Property LastName() As String Implements GALRIRIX.Economic.Subjects.INaturalPerson.LastName
                Get
                    Return mContactRow.lastname
                End Get
                Set(ByVal value As String)
                    mContactRow.lastname = value
                End Set
            End Property

            ''' <summary>
            ''' Like Organization's Email and Note, these read as empty and discard writes.
            ''' </summary>
            Public Property Email() As String Implements GALRIRIX.Economic.Subjects.INaturalPerson.Email
                Get
                    Return String.Empty
                End Get
                Set(ByVal value As String)

                End Set
            End Property

            Public Property Note() As String Implements GALRIRIX.Economic.Subjects.INaturalPerson.Note
                Get
                    Return String.Empty
                End Get
                Set(ByVal value As String)

                End Set
            End Property


            ''' <summary>
            ''' Built anew from the row on each read, as in Organization, so changes to the result
            ''' stay off the row.
            ''' </summary>
            Public ReadOnly Property Address() As GALRIRIX.Economic.Subjects.IAddress Implements GALRIRIX.Economic.Subjects.INaturalPerson.Address
                Get
                    Dim addres As GALRIRIX.Economic.Subjects.IAddress
                    addres = New Address With {.ZipCode = mContactRow.post_index, .City = mContactRow.city, .Province = mContactRow.region1, .AddressLine = mContactRow.a_address}
                    Return addres
                End Get
            End Property


            ''' <summary>
            ''' Delete and StartEdit are no-ops here too, and the transaction argument is unused.
            ''' </summary>
            Public Sub Delete(ByVal t As ITransaction) Implements GALRIRIX.Economic.Subjects.INaturalPerson.Delete

            End Sub

            Public ReadOnly Property Type As System.Type Implements GALRIRIX.Economic.Subjects.INaturalPerson.Type
                Get
                    Return Me.GetType()
                End Get
            End Property

            Public Sub StartEdit(ByVal t As ITransaction) Implements INaturalPerson.StartEdit

            End Sub

            ''' <summary>
            ''' Returns Nothing, not an empty list.
            ''' </summary>
            Public ReadOnly Property CustomFields() As System.Collections.IList Implements INaturalPerson.CustomFields
                Get
                    Return Nothing
                End Get
            End Property
        End Class

        Public Class Home
            Implements GALRIRIX.Economic.Subjects.IESHome
            ''' <summary>
            ''' mItems keeps the wrappers in the order they were added. mDS owns the rows they wrap,
            ''' so every row sits in this home's Contact table.
            ''' </summary>
            Private mItems As New ArrayList
            Private mDS As New ContactDS


            ''' <summary>
            ''' The row is made by ContactBO.NewContactRow against mDS and added to its Contact
            ''' table before wrapping; t is ignored. Two AddLegalPerson calls and one
            ''' AddNaturalPerson call give three rows and a list of Organization, Organization,
            ''' Person.
            ''' </summary>
            Public Function AddLegalPerson(ByVal t As ITransaction) As ILegalPerson Implements IESHome.AddLegalPerson
                Dim row As ContactDS.ContactRow = BO.ContactBO.NewContactRow(mDS)
                mDS.Contact.AddContactRow(row)
                Dim item As New Organization(row)
                mItems.Add(item)
                Return item
            End Function

            ''' <summary>
            ''' Follows the same path as AddLegalPerson, so the rows are alike and only the wrapper
            ''' class tells a person from an organization.
            ''' </summary>
            Public Function AddNaturalPerson(ByVal t As ITransaction) As INaturalPerson Implements IESHome.AddNaturalPerson
                Dim row As ContactDS.ContactRow = BO.ContactBO.NewContactRow(mDS)
                mDS.Contact.AddContactRow(row)
                Dim item As New Person(row)
                mItems.Add(item)
                Return item
            End Function

            ''' <summary>
            ''' Returns the live list, not a copy, so items added to it from outside have no row in
            ''' mDS.
            ''' </summary>
            Public ReadOnly Property EconomicItems() As System.Collections.IList Implements GALRIRIX.Economic.Subjects.IESHome.EconomicItems
                Get
                    Return mItems
                End Get
            End Property

            ''' <summary>The persons and organizations to export: the list EconomicItems hands the exporter.</summary>
            Public ReadOnly Property Contragents() As System.Collections.IList
                Get
                    Return mItems
                End Get
            End Property

            ''' <summary>
            ''' Always returns Nothing, so no incoming item is ever matched as a duplicate.
            ''' </summary>
            Public Function FindDuplicate(ByVal em As GALRIRIX.Economic.Import.IEconomicItem) As GALRIRIX.Economic.Import.IEconomicItem Implements GALRIRIX.Economic.Subjects.IESHome.FindDuplicate
                Return Nothing
            End Function

            ''' <summary>
            ''' Returns Nothing. None of the Add, Delete or StartEdit methods here uses its
            ''' transaction argument.
            ''' </summary>
            Public Function StartTransaction() As OBVEVO.Common.CS.BLL.ITransaction Implements GALRIRIX.Economic.Subjects.IESHome.StartTransaction
                Return Nothing
            End Function

            Public ReadOnly Property TimeProvider As OBVEVO.Common.CS.ITimeProvider Implements GALRIRIX.Economic.Subjects.IESHome.TimeProvider
                Get
                    ' Each read returns a new SimpleTimeProvider, and no provider is kept between
                    ' reads.
                    Return New OBVEVO.Common.CS.SimpleTimeProvider()
                End Get
            End Property

            ''' <summary>
            ''' Always reads False, and the setter discards the value.
            ''' </summary>
            Public Property UseInitialForDuplicates As Boolean Implements GALRIRIX.Economic.Subjects.IESHome.UseInitialForDuplicates
                Get
                    Return False
                End Get
                Set(ByVal Value As Boolean)
                End Set
            End Property

            Public ReadOnly Property CustomFields() As System.Collections.IList Implements IESHome.CustomFields
                Get
                    Return Nothing
                End Get
            End Property

            ''' <summary>
            ''' Stays Nothing even after Add calls, so new items are visible only through
            ''' EconomicItems and Contragents.
            ''' </summary>
            Public ReadOnly Property AddedItems() As System.Collections.IList Implements IESHome.AddedItems
                Get
                    Return Nothing
                End Get
            End Property

            ''' <summary>
            ''' Creates no custom field and returns Nothing for any item, name or value.
            ''' </summary>
            Public Function AddCustomField(ByVal em As GALRIRIX.Economic.Import.IEconomicItem, ByVal name As String, ByVal value As String) As GALRIRIX.Economic.Import.ICustomField Implements GALRIRIX.Economic.Subjects.IESHome.AddCustomField
                Return Nothing
            End Function

            ''' <summary>
            ''' PreviewRow and ChangeFields are no-ops, so previewing or changing fields leaves the
            ''' rows untouched.
            ''' </summary>
            Public Sub PreviewRow(ByVal row As GALRIRIX.Economic.Import.PreviewRowBase) Implements GALRIRIX.Economic.Subjects.IESHome.PreviewRow

            End Sub

            Public Sub ChangeFields(ByVal item As GALRIRIX.Economic.Import.IEconomicItem) Implements GALRIRIX.Economic.Subjects.IESHome.ChangeFields

            End Sub
        End Class

    End Class
End Namespace
