' Turns a data name such as "contact.person" into a configured lookup form. The part before the
' first dot picks an InitLookup from a fixed table, except that "creditor" falls back to contacts
' for certain document ids. That initialiser's Create builds the LookupSettings, and Init stamps
' the caller's ids onto every filter. The private constructor then opens a standard or light form.
' Closing the form raises LookupPropsClosed, after which GetResult asks the same InitLookup to
' turn the selected item and rows into Guids.
Imports Microsoft.VisualBasic.FileIO
Imports OBVEVO.Data
Imports OBVEVO.UIBase.Lookup

Public Class LookupProps
	Public Property Lookup As BaseLookupForm

	Private Shared ReadOnly sepChar As Char() = {"."c}

	''' <summary>
	''' Lowercases the text before the first dot and looks for an entry in Inits with that Name, so
	''' "Contact.Person" matches "contact"; a name without a dot is compared whole.
	''' </summary>
	Public Shared Function IsContains(ByVal dataname As String) As Boolean
		Dim tmpName = dataname.Split(sepChar)(0).ToLower
		Return Inits.Count(Function(i) (i.Name = tmpName)) > 0
	End Function

	''' <summary>
	''' Delegates to the chosen initialiser, so the account initialisers report "account" and the
	''' others report the lowercased prefix of the data name.
	''' </summary>
	Public ReadOnly Property Type As String
		Get
			Return _init.Type
		End Get
	End Property

	Public Event LookupPropsClosed(ByVal props As LookupProps, ByVal e As EventArgs)

	''' <summary>
	''' select_item receives a boxed Guid and select_items an ArrayList of Guids, both read from the
	''' form's BaseState.
	''' </summary>
	Public Sub GetResult(ByRef select_item As Object, ByRef select_items As ICollection)
		_init.GetResult(Lookup.BaseState, select_item, select_items)
	End Sub

	''' <summary>
	''' Only the Lookup and LightLookup types create a form; the close handler is attached to
	''' whichever form was created.
	''' </summary>
	Private Sub New(ByVal settings As LookupSettings, ByVal init As InitLookup)
		Select Case settings.TypeOfLookup
			Case TypeLookup.Lookup
				Lookup = New StandartLookup.FormLookup(settings)
			Case TypeLookup.LightLookup
				Lookup = New LightLookup.FormLightLookup(settings)
		End Select
		_init = init
		AddHandler Lookup.FormClosed, AddressOf LookupFormClosed
	End Sub

	''' <summary>
	''' Re-raises the form's closing as LookupPropsClosed, so callers get this object back rather
	''' than the form; the EventArgs passed is Nothing.
	''' </summary>
	Private Sub LookupFormClosed(ByVal sender As Object, ByVal e As FormClosedEventArgs)
		RaiseEvent LookupPropsClosed(Me, Nothing)
	End Sub

	''' <summary>
	''' Init takes the first entry whose Name equals the lowercased prefix, so each Name here has to
	''' be lowercase and distinct.
	''' </summary>
	Private Shared Property Inits As InitLookup() = {New InitLookupContact, New InitLookupDebitor, _
			New InitLookupAllCreditor, New InitLookupDeptorCreditor, New InitLookupUchSobr, New InitLookupCreditor, _
			New InitLookupDebtorAccount, New InitLookupDebtorAccount2, New InitLookupDebtorMakingsAccount, _
			New InitLookupDebtorMortageAccount, New InitLookupConfiscatedBuildingAccount}

	''' <summary>
	''' Document ids, compared after Common.Util.ConvertGuidToLong converts DocId, for which a
	''' "creditor" data name opens a contact lookup.
	''' </summary>
	Private Shared Property NonCreditorNotificationIds As Long() = {412, 455, 456,
	10315, 10523, 10524, 10525, 10526, 10527, 10528, 10529, 10530, 10531, 10532, 10533, 10534}

	Private ReadOnly _init As InitLookup
	Public Shared Function Init(ByVal dataname As String, ByVal DocId As Guid,
								ByVal ManProcId As Guid, ByVal ManagerID As Guid,
								ByVal ProcedureID As Guid, ByVal DeptorID As Guid,
								Optional ByVal IsUnderTesting As Boolean = False) As LookupProps
		Dim tmpName = dataname.Split(sepChar)(0).ToLower
		Dim lookupInit As InitLookup
		' AndAlso means DocId is converted only for "creditor" names. In the fallback,
		' InitLookupContact sees the full name, so "creditor.person" yields the ContactsPerson
		' filter and "creditor.x" the general Contacts filter.
		If tmpName = "creditor" AndAlso NonCreditorNotificationIds.Contains(Common.Util.ConvertGuidToLong(DocId)) Then
			lookupInit = New InitLookupContact
		Else
			' First throws InvalidOperationException when no Name matches; IsContains tests the
			' same condition beforehand.
			lookupInit = Inits.First(Function(i) (i.Name = tmpName))
		End If
		Dim settings = lookupInit.Create(dataname)
        settings.IsUnderTesting = IsUnderTesting
        ' Multi-select ends up on only for "creditor". For every other name it is set off,
        ' replacing the True that the debitor, allcreditor, deptorcreditor and uchsobr
        ' initialisers put in their settings.
        settings.IsMultiSelect = tmpName = "creditor"
        If (Not settings Is Nothing) Then
            For Each filter As LookupFilter In settings.Filters
                filter.DocID = DocId
                filter.ManProcId = ManProcId
                filter.ManagerID = ManagerID
                filter.DeptorID = DeptorID
                filter.ProcedureID = ProcedureID
            Next
            Return New LookupProps(settings, lookupInit)
        End If
        Return Nothing
    End Function
End Class

''' <summary>
''' Subclasses call MyBase.Create first so the data name is stored for Type, then return their own
''' settings; the base version alone returns Nothing.
''' </summary>
Public MustInherit Class InitLookup
	Protected Shared ReadOnly SepChar() As Char = {"."c}
    Public MustOverride ReadOnly Property Name() As String
	Private _typeLookup As String
    Public Overridable Function Create(ByVal dataname As String) As LookupSettings
        _typeLookup = dataname
        Return Nothing
    End Function
	Public Overridable ReadOnly Property Type As String
		Get
			' For "Contact.Bank" this gives "contact"; it reads the name stored by Create.
			Return _typeLookup.Split(SepChar)(0).ToLower
		End Get
	End Property

	''' <summary>
	''' Maps each recognised typed row to its key column; any other object, including Nothing,
	''' yields Guid.Empty.
	''' </summary>
	Private Shared Function GetItemId(ByVal item As Object) As Guid
		If TypeOf item Is Data.ContactDS.ContactRow Then
            Return CType(item, ContactDS.ContactRow).contact_id
		ElseIf TypeOf item Is Data.DeptorsDebtDS.DeptorsDebtRow Then
			Return CType(item, DeptorsDebtDS.DeptorsDebtRow).ID
		ElseIf TypeOf item Is Data.AssemblyRepresentativeDS.AssemblyRepresentativeRow Then
			Return CType(item, AssemblyRepresentativeDS.AssemblyRepresentativeRow).repr_id
		ElseIf TypeOf item Is Data.DeptorAccountDS.DeptorAccountRow Then
			Return CType(item, DeptorAccountDS.DeptorAccountRow).deptor_account_id
		Else
            Return Guid.Empty
        End If
    End Function

	''' <summary>
	''' Builds one Guid per row returned by SelectRows(True), in that order, with Guid.Empty for
	''' unrecognised row types.
	''' </summary>
	Public Sub GetResult(ByVal MyState As ILookupState, ByRef select_item As Object, ByRef select_items As ICollection)
		select_item = GetItemId(MyState.SelectItem)
		Dim tmpArray As New ArrayList
		For Each row As DataRow In MyState.SelectRows(True)
			tmpArray.Add(GetItemId(row))
		Next
		select_items = tmpArray
	End Sub
End Class
Public Class InitLookupContact
	Inherits InitLookup

	Public Overrides ReadOnly Property Name() As String
        Get
            Return "contact"
        End Get
    End Property

	''' <summary>
	''' The data name needs a dot here, since part 1 is indexed; an unknown second part falls back
	''' to the general Contacts filter.
	''' </summary>
	Public Overrides Function Create(ByVal dataname As String) As LookupSettings
		MyBase.Create(dataname)
		Dim f As LookupFilter
		Dim t = TypeLookup.Lookup
        Select Case dataname.Split(SepChar)(1).ToLower
			Case "person"
				f = LFilters.ContactsPerson
			Case "company"
				f = LFilters.ContactsCompany
			Case "judg"
				f = LFilters.ContactsJudg
			Case "press"
				f = LFilters.ContactsPress
			Case "other"
				f = LSuiteFilters.ContactsAndChildren
			' Bank is the only contact kind shown in the light form.
			Case "bank"
				f = LFilters.ContactsBank
				t = TypeLookup.LightLookup
			Case "tax"
				f = LFilters.ContactsTax
			Case "commissioner"
				f = LFilters.ContactsCommissioner
			Case "selfcontrol"
                f = LFilters.ContactsSelfControl
            Case Else
                f = LFilters.Contacts
        End Select
        Return New LookupSettings("Выбор контрагента", New LookupFilter() {f}, t)
    End Function
End Class

Public Class InitLookupDebitor
    Inherits InitLookup

    Public Overrides ReadOnly Property Name() As String
        Get
            Return "debitor"
        End Get
    End Property
    Public Overrides Function Create(ByVal dataname As String) As LookupSettings
        MyBase.Create(dataname)
        Return New LookupSettings("Выбор дебитора", New LookupFilter() {LFilters.Debitor}, TypeLookup.Lookup) With {.IsMultiSelect = True}
    End Function
End Class

Public Class InitLookupAllCreditor
    Inherits InitLookup

    Public Overrides ReadOnly Property Name() As String
        Get
            Return "allcreditor"
        End Get
    End Property
    ''' <summary>
    ''' Same title and filters as InitLookupDeptorCreditor and InitLookupCreditor; the three differ
    ''' only in Name.
    ''' </summary>
    Public Overrides Function Create(ByVal dataname As String) As LookupSettings
        MyBase.Create(dataname)
        Return New LookupSettings("Выбор кредитора", New LookupFilter() {LFilters.CreditorsRTK, LFilters.CreditorsTT, LSuiteFilters.ContactsAndChildren}, TypeLookup.Lookup) With {.IsMultiSelect = True}
    End Function
End Class
Public Class InitLookupDeptorCreditor
    Inherits InitLookup

    Public Overrides ReadOnly Property Name() As String
        Get
            Return "deptorcreditor"
        End Get
    End Property
    Public Overrides Function Create(ByVal dataname As String) As LookupSettings
        MyBase.Create(dataname)
        Return New LookupSettings("Выбор кредитора", New LookupFilter() {LFilters.CreditorsRTK, LFilters.CreditorsTT, LSuiteFilters.ContactsAndChildren}, TypeLookup.Lookup)  With {.IsMultiSelect = True}
    End Function
End Class
Public Class InitLookupUchSobr
    Inherits InitLookup

    Public Overrides ReadOnly Property Name() As String
        Get
            Return "uchsobr"
        End Get
    End Property
    Public Overrides Function Create(ByVal dataname As String) As LookupSettings
        MyBase.Create(dataname)
        ' Uses the Repr2 filter in place of the two creditor filters, so GetResult's
        ' AssemblyRepresentativeRow branch is the likely match.
        Return New LookupSettings("Выбор кредитора", New LookupFilter() {LFilters.Repr2, LSuiteFilters.ContactsAndChildren}, TypeLookup.Lookup)  With {.IsMultiSelect = True}
    End Function
End Class
Public Class InitLookupCreditor
	Inherits InitLookup

	Public Overrides ReadOnly Property Name() As String
		Get
			Return "creditor"
		End Get
	End Property
	Public Overrides Function Create(ByVal dataname As String) As LookupSettings
		MyBase.Create(dataname)
        Return New LookupSettings("Выбор кредитора", New LookupFilter() {LFilters.CreditorsRTK, LFilters.CreditorsTT, LSuiteFilters.ContactsAndChildren}, TypeLookup.Lookup) With { _
            .IsMultiSelect = True}
    End Function
End Class

Public Class InitLookupDebtorAccount
	Inherits InitLookup

	Public Overrides ReadOnly Property Name() As String
		Get
			Return "debtoraccount"
		End Get
	End Property

	''' <summary>
	''' Fixed to "account" whatever data name Create recorded; the other account initialisers do the
	''' same.
	''' </summary>
	Public Overrides ReadOnly Property Type As String
		Get
			Return "account"
		End Get
	End Property

	Public Overrides Function Create(ByVal dataname As String) As LookupSettings
		MyBase.Create(dataname)
		Return New LookupSettings("Выбор банковского счета", New LookupFilter() {LFilters.DeptorAccount}, TypeLookup.LightLookup)
	End Function
End Class

Public Class InitLookupDebtorMakingsAccount
	Inherits InitLookup

	Public Overrides ReadOnly Property Name() As String
		Get
			Return "makingsaccount"
		End Get
	End Property

	Public Overrides ReadOnly Property Type As String
		Get
			Return "account"
		End Get
	End Property

	''' <summary>
	''' Identical settings to InitLookupDebtorAccount; only Name differs.
	''' </summary>
	Public Overrides Function Create(ByVal dataname As String) As LookupSettings
		MyBase.Create(dataname)
		Return New LookupSettings("Выбор банковского счета", New LookupFilter() {LFilters.DeptorAccount}, TypeLookup.LightLookup)
	End Function
End Class

Public Class InitLookupDebtorMortageAccount
	Inherits InitLookup

	Public Overrides ReadOnly Property Name() As String
		Get
			Return "mortageaccount"
		End Get
	End Property

	Public Overrides ReadOnly Property Type As String
		Get
			Return "account"
		End Get
	End Property

	Public Overrides Function Create(ByVal dataname As String) As LookupSettings
		MyBase.Create(dataname)
		Return New LookupSettings("Выбор банковского счета", New LookupFilter() {LFilters.DeptorAccount}, TypeLookup.LightLookup)
	End Function
End Class

Public Class InitLookupConfiscatedBuildingAccount
	Inherits InitLookup

    Public Overrides ReadOnly Property Name() As String
        Get
			Return "confiscatedbuilding"
        End Get
    End Property

	Public Overrides ReadOnly Property Type As String
		Get
			Return "account"
		End Get
	End Property

    Public Overrides Function Create(ByVal dataname As String) As LookupSettings
        MyBase.Create(dataname)
        Return New LookupSettings("Выбор банковского счета", New LookupFilter() {LFilters.DeptorAccount}, TypeLookup.LightLookup)
    End Function
End Class

''' <summary>
''' Inherits Create and Type from InitLookupDebtorAccount, so "debtoraccountany" opens the same
''' light account lookup under another name.
''' </summary>
Public Class InitLookupDebtorAccount2
	Inherits InitLookupDebtorAccount

	Public Overrides ReadOnly Property Name() As String
		Get
			Return "debtoraccountany"
		End Get
	End Property

End Class
