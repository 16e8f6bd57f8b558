' Lists every contact in a lookup grid sorted by full name, and creates contacts either through a
' blank editor or from an analytics search result. A search result goes through
' CreateDialogNewObjectOfAnalytics. That method copies the result's fields into a new ContactDS
' row, picks the contact type, then saves and logs the row and may open the editor on it. A
' cancelled editor deletes the saved row again. The type given to the public constructor is the
' fallback type for these rows.
Imports OBVEVO.Common.CS.UI.Grids
Imports Xceed.Grid
Imports OBVEVO.Data
Imports OBVEVO.Data.BO
Imports OBVEVO.Common
Imports OBVEVO.UIBase
Imports OBVEVO.UIBase.Forms
Imports OBVEVO.Analytics.Serialization

Namespace ManagerProcedureForms
Public Class ContactList
    Inherits LookupFilterBase

    Private _contactType As DBCommon.ContactType

    ''' <summary>
    ''' Private, so every instance goes through the public constructor, which chains here for the
    ''' title, the create flag and the column set.
    ''' </summary>
    Private Sub New()
        Title = "Все контрагенты"
        IsCreateNewObject = True
        Columns = New ColumnInfo() {New ColumnInfo("ContactFullName", "Наименование", 100, True, True, GridColumnTypes.String, SortDirection.Ascending, 0), _
         New ColumnInfo("shortname"), New ColumnInfo("post_index"), New ColumnInfo("region1"), New ColumnInfo("city"), New ColumnInfo("a_address"), _
         New ColumnInfo("inn"), New ColumnInfo("ogrn"), _
         New ColumnInfo("post_index2"), New ColumnInfo("region2"), New ColumnInfo("city2"), New ColumnInfo("a_address2"), _
         New ColumnInfo("lastname"), New ColumnInfo("firstname"), New ColumnInfo("middlename")}
    End Sub

    Public Sub New(ByVal contactType As DBCommon.ContactType)
        Me.New()
        _contactType = contactType
        Analytics.SearchInAnalytics = True

    End Sub

    ''' <summary>
    ''' Loads context ids before querying, then returns all contacts with an empty filter string.
    ''' </summary>
    Public Overrides Function LoadData() As System.Data.DataTable
        LoadContextIds()
        Return ContactBO.GetAll("", Nothing).Contact
    End Function

    Public Overrides Function CreateDialogNewObject() As System.Windows.Forms.Form
        Return New ContactEditForm()
    End Function

    Public Overrides Function CreateDialogNewObjectOfAnalytics(contactLite As ContactLite, forceEdit As Boolean, Optional showEditor As Boolean = True) As System.Data.DataRow
        Dim Contact As ContactFull = ResolveContact(contactLite)
        If Not IsNothing(Contact) Then
            Dim isIP As Boolean = False
            Dim _cont = New ContactDS()
            Dim _row As ContactDS.ContactRow
            _row = ContactBO.NewContactRow(_cont)
            _row.email = Contact.email
            _row.fax = Contact.fax
            _row.fulladdress = Contact.address

            _row.inn = Contact.inn
            _row.director = Contact.fio

            ' A kpp of 1 to 6 characters is stored empty: a 5-character value becomes empty, while
            ' a 9-character value is kept. A null or empty kpp is copied unchanged.
            If Not String.IsNullOrEmpty(Contact.kpp) AndAlso Contact.kpp.Length < 7 Then
                _row.kpp = String.Empty
            Else
                _row.kpp = Contact.kpp
            End If
            _row.ogrn = Contact.ogrn

            _row.phone = Contact.phone
            With Contact
                SplitAddresses(Contact, _row.post_index, _row.region1, _row.city, _row.a_address, _row.post_index2, _row.region2, _row.city2, _row.a_address2)
            End With

            ' An inn of exactly 10 characters forces the Company type, whatever was passed to the
            ' constructor. A 12-character inn or a null inn takes the constructor's type.
            If Not _row.IsinnNull AndAlso _row.inn.Length = 10 Then
                _row.type_id = DBCommon.GetGuid(DBCommon.ContactType.Company)
            Else
                _row.type_id = DBCommon.GetGuid(_contactType)
            End If
            ' Titles longer than 255 characters are cut for lastname and shortname, but
            ' ContactFullName keeps the whole title. A 300-character title gives a 255-character
            ' lastname and a 300-character full name.
            If Not String.IsNullOrEmpty(Contact.title) AndAlso Contact.title.Length > 255 Then
                _row.lastname = Contact.title.Substring(0, 255)
            Else
                _row.lastname = Contact.title
            End If
            If Not String.IsNullOrEmpty(Contact.stitle) AndAlso Contact.stitle.Length > 255 Then
                _row.shortname = Contact.stitle.Substring(0, 255)
            Else
                _row.shortname = Contact.stitle
            End If

            _row.ContactFullName = Contact.title
            ' Person, Bank and Tax rows need both lastname and firstname. Only Bank fills
            ' firstname and middlename here, from bank_bik and bank_korrschet. Any other type
            ' needs only lastname, and a missing required name turns on forceEdit for this call.
            If _row.type_id = DBCommon.GetGuid(DBCommon.ContactType.Person) OrElse _row.type_id = DBCommon.GetGuid(DBCommon.ContactType.Bank) _
                OrElse _row.type_id = DBCommon.GetGuid(DBCommon.ContactType.Tax) Then
                If _row.type_id = DBCommon.GetGuid(DBCommon.ContactType.Bank) Then
                    _row.middlename = Contact.bank_korrschet
                    _row.firstname = Contact.bank_bik
                End If
                If String.IsNullOrEmpty(_row.lastname) OrElse String.IsNullOrEmpty(_row.firstname) Then
                    forceEdit = True
                End If
            Else
                If String.IsNullOrEmpty(_row.lastname) Then
                    forceEdit = True
                End If
            End If

            ' The row is saved and logged before any editor opens, so the editor receives the
            ' contact_id of a stored contact.
            _cont.Contact.AddContactRow(_row)
            ContactBO.Create(_cont, Nothing)

            ContactController.AddLogsForDataSet(_cont,
                    "Создана запись ",
                    DirectCast(AMABaseController.Instance, MainController).AMAState.ManProcId,
                    Nothing)

            If forceEdit Then
                isIP = forceEdit
            End If
            ' The editor opens only when showEditor is set and a required name is missing or the
            ' caller forced editing. If it is not closed with OK, the stored contact is deleted,
            ' the deletion is logged, and Nothing is returned.
            If showEditor AndAlso isIP = True Then
                Dim deptorFolder As New ContactEditForm(True, _row.contact_id, ManProcId, False, False)
                If deptorFolder.ShowDialog() <> Windows.Forms.DialogResult.OK Then
                    ContactBO.Delete(_row.contact_id)
                    ContactController.AddLogsForDataSet(_cont,
                            "Удалена запись ",
                            ManProcId,
                            Nothing)
                    Return Nothing
                End If
            End If
            Dim Row As System.Data.DataRow = _row
            Return Row
        End If
        Return Nothing
    End Function
End Class
End Namespace
