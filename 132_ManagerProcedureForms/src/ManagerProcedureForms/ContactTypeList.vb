' Shows the contacts of one contact type in a lookup grid, and creates contacts of that type
' either blank or from an analytics search result. The constructor fixes the type and, for some
' types, the analytics search category. LoadData filters by that type's guid, and
' CreateDialogNewObjectOfAnalytics stamps the same type on every row it builds. Rows built from a
' search result are saved and logged first, then optionally edited, and deleted again if the
' editor is cancelled.
Imports OBVEVO.Common.CS.UI.Grids
Imports Xceed.Grid
Imports OBVEVO.Common
Imports OBVEVO.Common.CS
Imports OBVEVO.Data
Imports OBVEVO.Data.BO
Imports OBVEVO.UIBase
Imports OBVEVO.UIBase.Forms
Imports OBVEVO.Analytics.Serialization

Namespace ManagerProcedureForms
Public Class ContactTypeList
    Inherits LookupFilterBase

    Private _contactType As DBCommon.ContactType

    Public Sub New(ByVal caption As String, ByVal contactType As DBCommon.ContactType)
        _contactType = contactType
        Title = caption
        IsCreateNewObject = True
        ' Other and SelfRegulatoryOrganization turn on analytics search without a category. Tax,
        ' Bank and Commissioner also set a search category name. Any type not listed leaves the
        ' base class settings untouched.
        Select Case contactType
            Case DBCommon.ContactType.Other
                Analytics.SearchInAnalytics = True
            Case DBCommon.ContactType.Tax
                Analytics.CategorySearch = DBCommon.AnalyticsSearchCategories.Предприятие.ToString
                Analytics.SearchInAnalytics = True
            Case DBCommon.ContactType.Bank
                Analytics.CategorySearch = DBCommon.AnalyticsSearchCategories.Банки.ToString
                Analytics.SearchInAnalytics = True

            Case DBCommon.ContactType.Commissioner
                Analytics.CategorySearch = DBCommon.AnalyticsSearchCategories.ГосударственныйОрган.ToString
                Analytics.SearchInAnalytics = True
            Case DBCommon.ContactType.SelfRegulatoryOrganization
                Analytics.SearchInAnalytics = True
        End Select


        Columns = New ColumnInfo() {New ColumnInfo("ContactFullName", "Наименование", 100, True, True, GridColumnTypes.String, SortDirection.Ascending, 0),
                                    New ColumnInfo("shortname"),
                                    New ColumnInfo("post_index"),
                                    New ColumnInfo("region1"),
                                    New ColumnInfo("city"),
                                    New ColumnInfo("a_address"),
                                    New ColumnInfo("inn"),
                                    New ColumnInfo("ogrn"),
                                    New ColumnInfo("post_index2"),
                                    New ColumnInfo("region2"),
                                    New ColumnInfo("city2"),
                                    New ColumnInfo("a_address2"),
                                    New ColumnInfo("lastname"),
                                    New ColumnInfo("firstname"),
                                    New ColumnInfo("middlename")}
    End Sub

    ''' <summary>
    ''' Loads context ids first, then fetches only the contacts whose type id matches the
    ''' constructor's type.
    ''' </summary>
    Public Overrides Function LoadData() As System.Data.DataTable
        LoadContextIds()
        Return ContactBO.GetByTypeId(DBCommon.GetGuid(_contactType), Guid.Empty).Contact
    End Function

    Public Overrides Function CreateDialogNewObject() As System.Windows.Forms.Form
        ' The blank editor is given this list's type.
        Return New ContactEditForm(_contactType)
    End Function

    Public Overrides Function CreateDialogNewObjectOfAnalytics(contactLite As ContactLite, forceEdit As Boolean,
                                                               Optional ByVal showEditor As Boolean = True) As System.Data.DataRow
        Dim contact As ContactFull = ResolveContact(contactLite)
        If Not IsNothing(contact) Then
            Dim isIP As Boolean = False
            Dim _cont = New ContactDS()
            Dim _row As ContactDS.ContactRow

            _row = ContactBO.NewContactRow(_cont)
            _row.email = contact.email
            _row.fax = contact.fax
            _row.fulladdress = contact.address
            _row.inn = contact.inn
            _row.director = contact.fio
            ' A kpp of 1 to 6 characters becomes empty; null, empty or longer values are copied as
            ' they are.
            If Not String.IsNullOrEmpty(contact.kpp) AndAlso contact.kpp.Length < 7 Then
                _row.kpp = String.Empty
            Else
                _row.kpp = contact.kpp
            End If
            _row.ogrn = contact.ogrn
            _row.phone = contact.phone

            SplitAddresses(contact, _row.post_index, _row.region1, _row.city, _row.a_address,
                       _row.post_index2, _row.region2, _row.city2, _row.a_address2)


            ' The type never depends on the inn here, so a Bank list always makes Bank rows,
            ' whatever length the inn has.
            _row.type_id = DBCommon.GetGuid(_contactType)

            Dim lastname As String
            ' The short title is preferred and the full title is the fallback, and the same uncut
            ' value fills both lastname and ContactFullName. With stitle empty and title set, both
            ' get title.
            If String.IsNullOrEmpty(contact.stitle) Then
                lastname = contact.title
            Else
                lastname = contact.stitle
            End If
            _row.lastname = lastname
            _row.ContactFullName = lastname

            ' Person and Bank rows need lastname and firstname, with Bank taking firstname from
            ' bank_bik and middlename from bank_korrschet. Every other type, Tax included, needs
            ' only lastname. A missing value turns on forceEdit for this call only, since the
            ' parameter is passed by value.
            If _row.type_id = DBCommon.GetGuid(DBCommon.ContactType.Person) OrElse _row.type_id = DBCommon.GetGuid(DBCommon.ContactType.Bank) Then
                If _row.type_id = DBCommon.GetGuid(DBCommon.ContactType.Bank) Then
                    _row.middlename = contact.bank_korrschet
                    _row.firstname = contact.bank_bik
                End If
                If String.IsNullOrEmpty(_row.lastname) OrElse String.IsNullOrEmpty(_row.firstname) Then
                    forceEdit = True
                End If
            Else
                If String.IsNullOrEmpty(_row.lastname) Then
                    forceEdit = True
                End If
            End If

            ' Saving before the editor lets the editor work on the stored contact_id. The creation
            ' log uses the controller's procedure id.
            _cont.Contact.AddContactRow(_row)
            ContactBO.Create(_cont, Nothing)

            ContactController.AddLogsForDataSet(_cont,
                    "Создана запись ",
                    DirectCast(AMABaseController.Instance, MainController).AMAState.ManProcId,
                    Nothing)

            If forceEdit Then
                isIP = forceEdit
            End If
            ' When the editor is shown and not confirmed with OK, the saved contact is deleted,
            ' the deletion is logged, and Nothing is returned. Otherwise the new row is returned.
            If showEditor AndAlso isIP Then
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
