' Adapts a contact data row to the economic-subject interfaces used during import, so reading or
' writing a property reads or writes a column of that row directly. The base class covers phone,
' email, note, tax number and addresses. The legal-person subclass adds name, short name, KPP,
' OGRN and flat bank columns, and the natural-person subclass adds first, middle and last names
' and a passport. Address and passport wrappers are created on first access, cached in fields, and
' share the person's row. Several interface members return fixed empty values and discard
' assignments, so data given to them is not stored.
Imports System.Collections.Generic
Imports OBVEVO.Data.ContactDS
Imports OBVEVO.Data.CommitmentDS

Namespace OBVEVO.Interop
''' <summary>
''' Base wrapper for both person kinds; Delete and StartEdit accept a transaction but perform no
''' work here.
''' </summary>
Public Class ContactPerson
    Implements GALRIRIX.Economic.Subjects.IPhoned, GALRIRIX.Economic.Subjects.IFullAddressed, GALRIRIX.Economic.Import.ICustomFields, GALRIRIX.Economic.Import.INoteable, GALRIRIX.Economic.Subjects.ISubject, GALRIRIX.Economic.Subjects.IRussianTaxInfo, GALRIRIX.Economic.Subjects.IManaged

    ''' <summary>
    ''' Shared with subclasses and with the wrappers built from it, so every property change lands
    ''' in this one row.
    ''' </summary>
    Protected _contact As OBVEVO.Data.ContactDS.ContactRow
    ''' <summary>
    ''' Cached on first read of LegalAddress or RealAddress, so both properties return the same
    ''' object.
    ''' </summary>
    Protected _address_legal As ContactAddressLegal
    Protected _address_post As ContactAddressPost

    Public Sub New(ByVal contact As OBVEVO.Data.ContactDS.ContactRow)
        _contact = contact
        ' Wrapping a row has a side effect: bank_is_structured becomes True at once, even if no
        ' bank property is ever touched.
        _contact.bank_is_structured = True
    End Sub


    Public Sub Delete(ByVal t As OBVEVO.Common.CS.BLL.ITransaction) Implements GALRIRIX.Economic.Subjects.ISubject.Delete

    End Sub

    Public Sub StartEdit(ByVal t As OBVEVO.Common.CS.BLL.ITransaction) Implements GALRIRIX.Economic.Subjects.ISubject.StartEdit

    End Sub

#Region "PhonedImplementation"
    Public Property Phone() As String Implements GALRIRIX.Economic.Subjects.IPhoned.Phone
        Get
            Return _contact.phone
        End Get
        Set(ByVal value As String)
            _contact.phone = value
        End Set
    End Property

#End Region

#Region "IFullAddressedImplementation"
    ''' <summary>
    ''' Address maps to the second set of address columns (region2, a_address2, city2, post_index2),
    ''' while LegalAddress uses the unsuffixed ones.
    ''' </summary>
    Public ReadOnly Property Address() As GALRIRIX.Economic.Subjects.IAddress Implements GALRIRIX.Economic.Subjects.IFullAddressed.Address
        Get
            If _address_post Is Nothing Then
                _address_post = New ContactAddressPost(_contact)
            End If
            Return _address_post
        End Get
    End Property

    Public ReadOnly Property LegalAddress() As GALRIRIX.Economic.Subjects.IAddress Implements GALRIRIX.Economic.Subjects.IFullAddressed.LegalAddress
        Get
            If _address_legal Is Nothing Then
                _address_legal = New ContactAddressLegal(_contact)
            End If
            Return _address_legal
        End Get
    End Property

    ''' <summary>
    ''' RealAddress shares the cached legal-address wrapper, so writes through it change the same
    ''' columns as LegalAddress.
    ''' </summary>
    Public ReadOnly Property RealAddress() As GALRIRIX.Economic.Subjects.IAddress Implements GALRIRIX.Economic.Subjects.IFullAddressed.RealAddress
        Get
            If _address_legal Is Nothing Then
                _address_legal = New ContactAddressLegal(_contact)
            End If
            Return _address_legal
        End Get
    End Property

#End Region

#Region "ICustomFieldsImplementation"
    Public ReadOnly Property CustomFields() As System.Collections.IList Implements GALRIRIX.Economic.Import.ICustomFields.CustomFields
        Get
            ' A new empty list is built on every read, so items added to it are not kept and
            ' nothing reaches the row.
            Dim _result As New System.Collections.ArrayList()
            Return _result
        End Get
    End Property

#End Region

#Region "NoteableImplementation"
    Public Property Note() As String Implements GALRIRIX.Economic.Import.INoteable.Note
        Get
            Return _contact.description
        End Get
        Set(ByVal Value As String)
            _contact.description = Value
        End Set
    End Property

#End Region

#Region "ISubjectImplementation"
    Public Property Email() As String Implements GALRIRIX.Economic.Subjects.ISubject.Email
        Get
            Return _contact.email
        End Get
        Set(ByVal value As String)
            _contact.email = value
        End Set
    End Property

    Public ReadOnly Property Type() As System.Type Implements GALRIRIX.Economic.Subjects.ISubject.Type
        Get
            ' Returns the runtime type, so callers see LegalPerson or NaturalPerson rather than
            ' the base class.
            Return Me.GetType()
        End Get
    End Property

#End Region

#Region "IRussianTaxInfoImplementation"

    Public Property INN() As String Implements GALRIRIX.Economic.Subjects.IRussianTaxInfo.INN
        Get
            Return _contact.inn
        End Get
        Set(ByVal value As String)
            _contact.inn = value
        End Set
    End Property

    ''' <summary>
    ''' OKFS, and likewise OKOPF, OKPO and OKVED below, always read as an empty string and discard
    ''' assigned values.
    ''' </summary>
    Public Property OKFS() As String Implements GALRIRIX.Economic.Subjects.IRussianTaxInfo.OKFS
        Get
            Return String.Empty
        End Get
        Set(ByVal value As String)

        End Set
    End Property

    Public Property OKOPF() As String Implements GALRIRIX.Economic.Subjects.IRussianTaxInfo.OKOPF
        Get
            Return String.Empty
        End Get
        Set(ByVal value As String)

        End Set
    End Property

    Public Property OKPO() As String Implements GALRIRIX.Economic.Subjects.IRussianTaxInfo.OKPO
        Get
            Return String.Empty
        End Get
        Set(ByVal value As String)

        End Set
    End Property

    Public Property OKVED() As String Implements GALRIRIX.Economic.Subjects.IRussianTaxInfo.OKVED
        Get
            Return String.Empty
        End Get
        Set(ByVal value As String)

        End Set
    End Property

    Public ReadOnly Property Chief() As Economic.Subjects.IChiefInfo Implements Economic.Subjects.IManaged.Chief
        Get
            ' A fresh mock object is returned on each read, so anything set on it is not retained
            ' between reads.
            Return New GALRIRIX.Economic.Subjects.Mock.ChiefInfo
        End Get
    End Property

#End Region

End Class

''' <summary>
''' Legal-entity view of a contact row, adding naming, legal tax identifiers and bank details to the
''' base members.
''' </summary>
Public Class LegalPerson
    Inherits ContactPerson
    Implements GALRIRIX.Economic.Subjects.ILegalPerson, GALRIRIX.Economic.Subjects.IRussianTaxInfoLegalPerson, GALRIRIX.Economic.Subjects.IBankAccounted, GALRIRIX.Economic.Subjects.IAdditionalDataLegalPerson

#Region "ILegalPersonImplementation"
    ''' <summary>
    ''' Name is stored in lastname, the same column NaturalPerson exposes as LastName.
    ''' </summary>
    Public Property Name() As String Implements GALRIRIX.Economic.Subjects.ILegalPerson.Name
        Get
            Return _contact.lastname
        End Get
        Set(ByVal value As String)
            _contact.lastname = value
        End Set
    End Property

    Public Property ShortName() As String Implements GALRIRIX.Economic.Subjects.ILegalPerson.ShortName
        Get
            Return _contact.shortname
        End Get
        Set(ByVal value As String)
            _contact.shortname = value
        End Set
    End Property

    Public Property NameTo() As String Implements GALRIRIX.Economic.Subjects.ILegalPerson.NameTo
        Get
            ' NameTo always reads as empty and ignores assignments.
            Return String.Empty
        End Get
        Set(ByVal value As String)
        End Set
    End Property

    Public Property KPP() As String Implements GALRIRIX.Economic.Subjects.IRussianTaxInfoLegalPerson.KPP
        Get
            Return _contact.kpp
        End Get
        Set(ByVal value As String)
            _contact.kpp = value
        End Set
    End Property

    Public Property OGRN() As String Implements GALRIRIX.Economic.Subjects.IRussianTaxInfoLegalPerson.OGRN
        Get
            Return _contact.ogrn
        End Get
        Set(ByVal value As String)
            _contact.ogrn = value
        End Set
    End Property

    ''' <summary>
    ''' Created lazily by BankAccounts and not backed by the row; AddBankAccount neither adds to it
    ''' nor returns an account.
    ''' </summary>
    Private _BankAccounts As System.Collections.IList

    Public Function AddBankAccount(ByVal b As GALRIRIX.Economic.Subjects.IBank) As GALRIRIX.Economic.Subjects.IBankAccount Implements GALRIRIX.Economic.Subjects.IBankAccounted.AddBankAccount
        Return Nothing
    End Function

    Public ReadOnly Property BankAccounts() As System.Collections.IList Implements GALRIRIX.Economic.Subjects.IBankAccounted.BankAccounts
        Get
            If _BankAccounts Is Nothing Then
                _BankAccounts = New System.Collections.ArrayList()
            End If
            Return _BankAccounts
        End Get
    End Property

    Public Property MainBankAccount() As GALRIRIX.Economic.Subjects.IBankAccount Implements GALRIRIX.Economic.Subjects.IBankAccounted.MainBankAccount
        Get
            ' Always Nothing, and assigned values are discarded; bank details are carried by the
            ' flat Bank properties below instead.
            Return Nothing
        End Get
        Set(ByVal value As GALRIRIX.Economic.Subjects.IBankAccount)

        End Set
    End Property

    ''' <summary>
    ''' The Bank properties have no Implements clause, so callers must hold a LegalPerson to reach
    ''' them; each maps one bank column of the row.
    ''' </summary>
    Public Property BankName() As String
        Get
            Return _contact.bank_name
        End Get
        Set(ByVal value As String)
            _contact.bank_name = value
        End Set
    End Property


    Public Property BankBranchName() As String
        Get
            Return _contact.bank_branch_name
        End Get
        Set(ByVal value As String)
            _contact.bank_branch_name = value
        End Set
    End Property


    Public Property BankBIK() As String
        Get
            Return _contact.bank_bik
        End Get
        Set(ByVal value As String)
            _contact.bank_bik = value
        End Set
    End Property

    ''' <summary>
    ''' KS is stored in bank_korrschet and RS in bank_schet.
    ''' </summary>
    Public Property BankKS() As String
        Get
            Return _contact.bank_korrschet
        End Get
        Set(ByVal value As String)
            _contact.bank_korrschet = value
        End Set
    End Property

    Public Property BankRS() As String
        Get
            Return _contact.bank_schet
        End Get
        Set(ByVal value As String)
            _contact.bank_schet = value
        End Set
    End Property

#End Region

    Public Sub New(ByVal contact As OBVEVO.Data.ContactDS.ContactRow)
        MyBase.New(contact)
    End Sub

End Class

''' <summary>
''' Individual's view of a contact row, adding name parts and a passport to the base members.
''' </summary>
Public Class NaturalPerson
    Inherits ContactPerson
    Implements GALRIRIX.Economic.Subjects.INaturalPerson, GALRIRIX.Economic.Subjects.INaturalPersonPassported, GALRIRIX.Economic.Subjects.IBorn, GALRIRIX.Economic.Subjects.IEmployee

#Region "INaturalPersonPassportedImplementation"
    ''' <summary>
    ''' Created on first read of Passport and reused afterwards, so all passport writes go through
    ''' one wrapper over the same row.
    ''' </summary>
    Private _passport As ContactPassport

    Public ReadOnly Property Passport() As GALRIRIX.Economic.Subjects.INaturalPersonPassportInfo Implements GALRIRIX.Economic.Subjects.INaturalPersonPassported.Passport
        Get
            If _passport Is Nothing Then
                _passport = New ContactPassport(_contact)
            End If
            Return _passport
        End Get
    End Property

#End Region

#Region "INaturalPersonImplementation"
    Public Property FirstName() As String Implements GALRIRIX.Economic.Subjects.INaturalPerson.FirstName
        Get
            Return _contact.firstname
        End Get
        Set(ByVal value As String)
            _contact.firstname = value
        End Set
    End Property

    Public Property LastName() As String Implements GALRIRIX.Economic.Subjects.INaturalPerson.LastName
        Get
            Return _contact.lastname
        End Get
        Set(ByVal value As String)
            _contact.lastname = value
        End Set
    End Property

    Public Property MiddleName() As String Implements GALRIRIX.Economic.Subjects.INaturalPerson.MiddleName
        Get
            Return _contact.middlename
        End Get
        Set(ByVal value As String)
            _contact.middlename = value
        End Set
    End Property


    Public Property BirthDate() As Date? Implements GALRIRIX.Economic.Subjects.IBorn.BirthDate
        Get
            ' BirthDate, BirthPlace, Organization and Position return Nothing or an empty string
            ' and drop assigned values.
            Return Nothing
        End Get
        Set(ByVal value As Date?)

        End Set
    End Property


    Public Property BirthPlace() As String Implements GALRIRIX.Economic.Subjects.IBorn.BirthPlace
        Get
            Return String.Empty
        End Get
        Set(ByVal value As String)

        End Set
    End Property

    Public Property Organization() As String Implements GALRIRIX.Economic.Subjects.IEmployee.Organization
        Get
            Return String.Empty
        End Get
        Set(ByVal value As String)

        End Set
    End Property


    Public Property Position() As String Implements GALRIRIX.Economic.Subjects.IEmployee.Position
        Get
            Return String.Empty
        End Get
        Set(ByVal value As String)

        End Set
    End Property
#End Region

    Public Sub New(ByVal contact As OBVEVO.Data.ContactDS.ContactRow)
        MyBase.New(contact)
    End Sub

End Class

''' <summary>
''' Exposes the passport columns of a contact row; issue date and issuer are both folded into the
''' single passport_given text column.
''' </summary>
Public Class ContactPassport
    Implements GALRIRIX.Economic.Subjects.INaturalPersonPassportInfo

    Private _contact As OBVEVO.Data.ContactDS.ContactRow

    Public Sub New(ByVal contact As OBVEVO.Data.ContactDS.ContactRow)
        Me._contact = contact
    End Sub

    Public Property DateOfIssuance() As Date? Implements GALRIRIX.Economic.Subjects.INaturalPersonPassportInfo.DateOfIssuance
        Get
            ' The issue date is never read back as a date; it survives only as text inside
            ' passport_given.
            Return Nothing
        End Get
        Set(ByVal value As Date?)
            ' Nothing and Date.MinValue are skipped, so an empty date from the source adds nothing
            ' to the column.
            If value.HasValue AndAlso value.Value > Date.MinValue Then
                ' The date, formatted with the current culture's short date pattern, goes in front
                ' of the existing text. For example, with passport_given "Office A", the column
                ' becomes "<date> Office A". Each assignment prepends again.
                _contact.passport_given = (value.Value.ToShortDateString & " " & _contact.passport_given).Trim
            End If
        End Set
    End Property

    Public Property Number() As String Implements GALRIRIX.Economic.Subjects.INaturalPersonPassportInfo.Number
        Get
            Return _contact.passport_number
        End Get
        Set(ByVal value As String)
            _contact.passport_number = value
        End Set
    End Property

    Public Property Series() As String Implements GALRIRIX.Economic.Subjects.INaturalPersonPassportInfo.Series
        Get
            Return _contact.passport_series
        End Get
        Set(ByVal value As String)
            _contact.passport_series = value
        End Set
    End Property

    Public Property WhoIssued() As String Implements GALRIRIX.Economic.Subjects.INaturalPersonPassportInfo.WhoIssued
        Get
            Return _contact.passport_given
        End Get
        Set(ByVal value As String)
            ' Appends rather than replaces: with passport_given "Office A", assigning "Office B"
            ' gives "Office A Office B", and Trim removes the separator when the column was empty.
            ' Because dates are prepended and issuers appended, the date ends up first in either
            ' call order.
            _contact.passport_given = (_contact.passport_given & " " & value).Trim
        End Set
    End Property

End Class

''' <summary>
''' Legal address view over region1, a_address, city and post_index.
''' </summary>
Public Class ContactAddressLegal
    Implements GALRIRIX.Economic.Subjects.IAddress

    Private _contact As OBVEVO.Data.ContactDS.ContactRow

    Public Sub New(ByVal contact As OBVEVO.Data.ContactDS.ContactRow)
        Me._contact = contact
    End Sub

    Public Property Province() As String Implements GALRIRIX.Economic.Subjects.IAddress.Province
        Get
            Return _contact.region1
        End Get
        Set(ByVal value As String)
            ' Null or empty input is ignored, so an import with a blank field keeps the row's
            ' existing value instead of clearing it; every setter in both address classes follows
            ' this rule.
            If Not String.IsNullOrEmpty(value) Then
                _contact.region1 = value
            End If
        End Set
    End Property

    Public Property AddressLine() As String Implements GALRIRIX.Economic.Subjects.IAddress.AddressLine
        Get
            Return _contact.a_address
        End Get
        Set(ByVal value As String)
            If Not String.IsNullOrEmpty(value) Then
                _contact.a_address = value
            End If
        End Set
    End Property

    Public Property City() As String Implements GALRIRIX.Economic.Subjects.IAddress.City
        Get
            Return _contact.city
        End Get
        Set(ByVal value As String)
            If Not String.IsNullOrEmpty(value) Then
                _contact.city = value
            End If
        End Set
    End Property

    Public Property ZipCode() As String Implements GALRIRIX.Economic.Subjects.IAddress.ZipCode
        Get
            Return _contact.post_index
        End Get
        Set(ByVal value As String)
            If Not String.IsNullOrEmpty(value) Then
                _contact.post_index = value
            End If
        End Set
    End Property
End Class

''' <summary>
''' Postal address view over the columns suffixed with 2, with the same rule that blank input leaves
''' the stored value unchanged.
''' </summary>
Public Class ContactAddressPost
    Implements GALRIRIX.Economic.Subjects.IAddress

    Private _contact As OBVEVO.Data.ContactDS.ContactRow

    Public Sub New(ByVal contact As OBVEVO.Data.ContactDS.ContactRow)
        Me._contact = contact
    End Sub

    Public Property Province() As String Implements GALRIRIX.Economic.Subjects.IAddress.Province
        Get
            Return _contact.region2
        End Get
        Set(ByVal value As String)
            If Not String.IsNullOrEmpty(value) Then
                _contact.region2 = value
            End If
        End Set
    End Property

    Public Property AddressLine() As String Implements GALRIRIX.Economic.Subjects.IAddress.AddressLine
        Get
            Return _contact.a_address2
        End Get
        Set(ByVal value As String)
            If Not String.IsNullOrEmpty(value) Then
                _contact.a_address2 = value
            End If
        End Set
    End Property

    Public Property City() As String Implements GALRIRIX.Economic.Subjects.IAddress.City
        Get
            Return _contact.city2
        End Get
        Set(ByVal value As String)
            If Not String.IsNullOrEmpty(value) Then
                _contact.city2 = value
            End If
        End Set
    End Property

    Public Property ZipCode() As String Implements GALRIRIX.Economic.Subjects.IAddress.ZipCode
        Get
            Return _contact.post_index2
        End Get
        Set(ByVal value As String)
            If Not String.IsNullOrEmpty(value) Then
                _contact.post_index2 = value
            End If
        End Set
    End Property
End Class

End Namespace
