' Sets up the Excel contact import and supplies the storage it writes into. ImportContacts
' prepares the wizard settings: it prunes the shared possibilities list, wires a ContactsHome
' bound to the global connection and a field-length checker, and shows the wizard with a conflict
' resolver. During the import, ContactsHome.StartTransaction creates a fresh ContactDS and a
' ContactTransaction, and AddLegalPerson and AddNaturalPerson append rows to that dataset.
' FindDuplicate searches existing contacts by name and then by INN, and committing the transaction
' writes the dataset. StartTransaction must run before any Add call, since ContactData is unset
' until then.
Imports GALRIRIX.Economic.Import
Imports GALRIRIX.Economic.Subjects.Import
Imports OBVEVO.Data.BO
Imports GALRIRIX.Economic.Import.Xls
Imports GALRIRIX.Economic.Subjects.Currency
Imports GALRIRIX.Objects
Imports GALRIRIX.Economic.Subjects.Smart

Namespace OBVEVO.Interop
Public Class ImportContacts
    Inherits ImportFromExcel

    ''' <summary>
    ''' Built once when the class is first used and shared by every instance.
    ''' </summary>
    Friend Shared DefaultChecker As LengthFieldsChecker = CreateChecker()
    Sub New(owner_form As Form)
        MyBase.New(owner_form)
    End Sub
    ''' <summary>
    ''' Removes in place every entry of the static possibilities list that is not a Specification,
    ''' so later readers of that list see the change too. The index advances only when an item is
    ''' kept. For [Spec, A, B, Spec], index 1 removes A, then B shifts into index 1 and is removed
    ''' too, and the last Spec is kept.
    ''' </summary>
    Protected Overrides Function Init() As ImportSettings
        Dim poss As ArrayList = Settings.PossibilitiesStatic
        Dim i As Integer = 0
        While i < poss.Count
            Dim item As Object = poss(i)
            If Not TypeOf item Is Specification Then
                poss.RemoveAt(i)
            Else
                i = i + 1
            End If
        End While
        Dim import_settings As New ImportSettings() With {.Home = New ContactsHome(DB.g_Connection),
                                                          .SelectPanelItem = New Subjects.Import.SelectPanelItem(),
                                                          .Checker = DefaultChecker, _
                                                         .TitleWizard = "Импорт контрагентов"}
        Return import_settings
    End Function
    Protected Overrides Function ShowDialog(import_settings As ImportSettings) As DialogResult
        Using form As New Subjects.Import.WizardFormGARTARO(import_settings)
            ' Merges go through ConflictResover, whose ResolveMerge returns Nothing.
            form.m_ConflictResolver = New ConflictResover
            Return form.ShowDialog(_owner_form)
        End Using
    End Function
    ''' <summary>
    ''' Assembles a composite checker from per-section checkers and returns it wrapped in the Smart
    ''' checker. The maximum lengths are assigned after the wrapper is built, on the same checker
    ''' objects that were passed into it.
    ''' </summary>
    Public Shared Function CreateChecker() As LengthFieldsChecker
        Dim ADDRESS As New AddressLengthFieldsChecker(), LP As New LegalPersonLengthFieldsChecker(), _
                                           NP As New NaturalPersonLengthFieldsChecker(), _
                                           ANP As New AdditinalDataNaturalPersonFieldsChecker(), _
                                           ALP As New AdditionalDataLegalPersonFieldsChecker(), _
                                           OBJ As New CustomFieldsChecker()

        Dim checker As New Subjects.LengthFieldsChecker(ADDRESS, LP, NP, ALP, ANP, OBJ)
        Dim smart As New Subjects.Smart.LengthFieldsChecker(checker)

        ADDRESS.MaxLength_AddresLine = 255
        ADDRESS.MaxLength_City = 100
        ADDRESS.MaxLength_Province = 255
        ADDRESS.MaxLength_ZipCode = 6

        LP.MaxLength_Name = 255
        LP.MaxLength_ShortName = 200
        NP.MaxLength_FirstName = 50
        NP.MaxLength_LastName = 50
        NP.MaxLength_MiddleName = 50


        checker.MaxLength_EMail = 255
        checker.MaxLength_Note = 255
        checker.MaxLength_Phone = 100

        Return smart
    End Function
End Class

Public Class ConflictResover
    Implements IResolver

    Public Function ResolveMerge(ByVal t As ITransaction, ByVal old As IEconomicItem, ByVal merged As IEconomicItem) As IEconomicItem Implements IResolver.ResolveMerge
        Return Nothing
    End Function
End Class

Public Class ContactsHome
    Implements Subjects.IESHome

    Private _connection As IDbConnection
    Public ContactData As ContactDS
    Private _provider As SimpleTimeProvider = New SimpleTimeProvider()
    Sub New(connection As IDbConnection)
        _connection = connection
    End Sub

    Public Function StartTransaction() As ITransaction Implements IHome.StartTransaction
        ' Each new transaction starts from an empty dataset, dropping any rows added under a
        ' previous one.
        ContactData = New ContactDS()
        Return New App.CreditorImport.ContactTransaction(Me, _connection)
    End Function

    Public ReadOnly Property TimeProvider As OBVEVO.Common.CS.ITimeProvider Implements Subjects.IESHome.TimeProvider
        Get
            Return _provider
        End Get
    End Property

    Public ReadOnly Property CustomFields As System.Collections.IList Implements Subjects.IESHome.CustomFields
        Get
            Return Nothing
        End Get
    End Property

    Function AddLegalPerson(tr As OBVEVO.Common.CS.BLL.ITransaction) As Subjects.ILegalPerson Implements Subjects.IESHome.AddLegalPerson
        ' The row is created from ContactData, which StartTransaction must have set, and is marked
        ' as a company before being added; the returned LegalPerson wraps that row.
        Dim row As ContactDS.ContactRow = BO.ContactBO.NewContactRow(ContactData)
        row.type_id = DBCommon.GetGuid(DBCommon.ContactType.Company)
        ContactData.Contact.AddContactRow(row)
        Return New LegalPerson(row)
    End Function

    Function AddNaturalPerson(tr As OBVEVO.Common.CS.BLL.ITransaction) As Subjects.INaturalPerson Implements Subjects.IESHome.AddNaturalPerson
        Dim row As ContactDS.ContactRow = BO.ContactBO.NewContactRow(ContactData)
        row.type_id = DBCommon.GetGuid(DBCommon.ContactType.Person)
        ContactData.Contact.AddContactRow(row)
        Return New NaturalPerson(row)
    End Function

    ''' <summary>
    ''' The wrapper type follows the imported item's type, not the stored row's contact type, so a
    ''' natural person that matches a company row is still returned as a NaturalPerson.
    ''' </summary>
    Function FindDuplicate(em As IEconomicItem) As IEconomicItem Implements Subjects.IESHome.FindDuplicate
        Dim isNP As Boolean = GetType(INaturalPerson).IsAssignableFrom(em.Type)
        Dim name As String = String.Empty
        Dim INN As String = String.Empty
        GetItemNameKey(em, name, INN)
        Dim NPexsist As ContactDS.ContactRow = ExsitPerson(name, INN)
        If NPexsist Is Nothing Then
            Return Nothing
        ElseIf isNP Then
            Return New NaturalPerson(NPexsist)
        Else
            Return New LegalPerson(NPexsist)
        End If

    End Function
    ''' <summary>
    ''' Builds the search key. For a natural person, the name is the last, first and middle names,
    ''' each trimmed and joined by spaces, with empty parts skipped. LastName " Ivanov ", FirstName
    ''' "Petr" and no middle name give "Ivanov Petr". With no last name, the final Trim removes the
    ''' leading space left by the join.
    ''' </summary>
    Private Sub GetItemNameKey(item As Subjects.ISubject, ByRef name As String, ByRef inn As String)
        If Not GetType(INaturalPerson).IsAssignableFrom(item.Type) Then
            Dim lp As ILegalPerson = item
            name = lp.Name
            inn = CType(lp, IRussianTaxInfo).INN
        Else
            Dim np As INaturalPerson = item
            If (Not String.IsNullOrEmpty(np.LastName)) Then name = np.LastName.Trim()
            If (Not String.IsNullOrEmpty(np.FirstName)) Then name += " " + np.FirstName.Trim()
            If (Not String.IsNullOrEmpty(np.MiddleName)) Then name += " " + np.MiddleName.Trim()
            name = name.Trim()
            inn = CType(np, IRussianTaxInfo).INN
        End If
    End Sub
    ''' <summary>
    ''' Searches by name first, and by INN only when the name gives no match and the INN is not
    ''' blank. When several rows match, the first is returned; when neither search finds one, the
    ''' result is Nothing.
    ''' </summary>
    Private Function ExsitPerson(name As String, INN As String) As ContactDS.ContactRow
        Dim ds As ContactDS = BO.ContactBO.ExistsByName(name, Guid.Empty, Nothing)
        If ds Is Nothing OrElse ds.Contact.Count = 0 Then
            If INN IsNot Nothing AndAlso INN.Trim().Length > 0 Then
                ds = BO.ContactBO.ExistsByINN(INN, Guid.Empty)
            End If
        End If
        If ds Is Nothing OrElse ds.Contact.Count = 0 Then
            Return Nothing
        Else
            Return ds.Contact(0)
        End If
    End Function

    Public ReadOnly Property EconomicItems As IList Implements Subjects.IESHome.EconomicItems
        Get
            Return Nothing
        End Get
    End Property

    ''' <summary>
    ''' Always reports True; assigned values are ignored.
    ''' </summary>
    Public Property UseInitialForDuplicates As Boolean Implements Subjects.IESHome.UseInitialForDuplicates
        Get
            Return True
        End Get
        Set(value As Boolean)

        End Set
    End Property

    Public ReadOnly Property AddedItems As IList Implements Subjects.IESHome.AddedItems
        Get
            Return Nothing
        End Get
    End Property

    Public Function AddCustomField(em As Import.IEconomicItem, name As String, value As String) As Import.ICustomField Implements Subjects.IESHome.AddCustomField
        Return Nothing
    End Function

    Public Sub PreviewRow(row As Import.PreviewRowBase) Implements Subjects.IESHome.PreviewRow
    End Sub

    ''' <summary>
    ''' Copies the first bank account of a LegalPerson from this namespace onto its flat bank
    ''' fields. RS is always copied, the bank name when a bank is set, and BIK, KS and RKC only when
    ''' bank info exists. Other items, and legal persons without accounts, are left unchanged.
    ''' </summary>
    Public Sub ChangeFields(item As IEconomicItem) Implements Subjects.IESHome.ChangeFields
        If TypeOf item Is OBVEVO.Interop.LegalPerson Then
            Dim lp As LegalPerson = item
            If LP.BankAccounts.Count > 0 Then
                Dim acc As Subjects.IBankAccount = lp.BankAccounts(0)
                LP.BankRS = acc.RS
                If Not acc.Bank Is Nothing Then
                    LP.BankName = acc.Bank.Name
                    If Not acc.Bank.BankInfo Is Nothing Then
                        LP.BankBIK = acc.Bank.BankInfo.BIK
                        LP.BankKS = acc.Bank.BankInfo.KS
                        LP.BankBranchName = acc.Bank.BankInfo.RKC
                    End If
                End If
            End If
        End If

    End Sub
End Class
End Namespace
