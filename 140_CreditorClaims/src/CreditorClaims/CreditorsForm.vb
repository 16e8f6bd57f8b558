' Grid classes that list creditors, representatives and meeting participants for the current
' procedure, each built on ContactFilterBase. Every constructor sets a Title and a Columns layout.
' Every LoadData calls LoadContext before reading a context property (DeptorID, ManProcId or
' ProcedureID), then returns one DataTable from a business-object call. The creditor grids return
' a ContactDS.Contact table, while the representative and meeting grids return
' AssemblyRepresentative tables with only name and address columns. Two grids also override
' CreateDialogNewObjectOfAnalytics: it saves a new contact first, may then show ContactEditForm,
' and deletes the saved contact when that dialog is not confirmed.
Option Strict Off

Imports OBVEVO
Imports OBVEVO.Analytics.Serialization
Imports OBVEVO.Common.CS.UI.Grids
Namespace CreditorClaims
''' <summary>
''' Таблица с кредиторами
''' </summary>
Public Class DeptorCreditorsGrid : Inherits ContactFilterBase

    ''' <summary>
    ''' Of the grids here, only this one sets IsCreateNewObject to True in its constructor.
    ''' </summary>
    Public Sub New()
        Me.IsCreateNewObject = True
        Me.Title = "Кредиторы"
        ' Only the first column has a caption and a sort (ascending, last argument 0). The other
        ' thirteen use an empty caption and False as the fifth argument. The field names match the
        ' contact properties that the creation code in this file assigns, such as inn, ogrn and
        ' the two address groups.
        Me.Columns = New Common.CS.UI.Grids.ColumnInfo() _
        {New Common.CS.UI.Grids.ColumnInfo("ContactFullName", "Наименование", 100, True, True, GridColumnTypes.String, Xceed.Grid.SortDirection.Ascending, 0), _
            New Common.CS.UI.Grids.ColumnInfo("post_index", String.Empty, 100, True, False, GridColumnTypes.String), _
            New Common.CS.UI.Grids.ColumnInfo("region1", String.Empty, 100, True, False, GridColumnTypes.String), _
            New Common.CS.UI.Grids.ColumnInfo("city", String.Empty, 100, True, False, GridColumnTypes.String), _
            New Common.CS.UI.Grids.ColumnInfo("a_address", String.Empty, 100, True, False, GridColumnTypes.String), _
            New Common.CS.UI.Grids.ColumnInfo("inn", String.Empty, 100, True, False, GridColumnTypes.String), _
            New Common.CS.UI.Grids.ColumnInfo("ogrn", String.Empty, 100, True, False, GridColumnTypes.String), _
            New Common.CS.UI.Grids.ColumnInfo("post_index2", String.Empty, 100, True, False, GridColumnTypes.String), _
            New Common.CS.UI.Grids.ColumnInfo("region2", String.Empty, 100, True, False, GridColumnTypes.String), _
            New Common.CS.UI.Grids.ColumnInfo("city2", String.Empty, 100, True, False, GridColumnTypes.String), _
            New Common.CS.UI.Grids.ColumnInfo("a_address2", String.Empty, 100, True, False, GridColumnTypes.String), _
            New Common.CS.UI.Grids.ColumnInfo("lastname", String.Empty, 100, True, False, GridColumnTypes.String), _
            New Common.CS.UI.Grids.ColumnInfo("firstname", String.Empty, 100, True, False, GridColumnTypes.String), _
            New Common.CS.UI.Grids.ColumnInfo("middlename", String.Empty, 100, True, False, GridColumnTypes.String)}

    End Sub

    Public Overrides Function LoadData() As DataTable
        ' LoadContext runs before DeptorID is read, the same order that every LoadData here keeps.
        Me.LoadContext()
        Dim Ds As New Data.ContactDS
        ' The call fills the dataset passed to it instead of returning one, so Ds must exist
        ' first. Its Contact table is returned even when nothing was added, which gives an empty
        ' grid.
        Data.BO.ContactBO.GetCreditorsByDeptorID(Ds, Me.DeptorID)
        Return Ds.Contact
    End Function

End Class
''' <summary>
''' Таблица с кредиторами
''' </summary>
Public Class CreditorsFullNameGrid : Inherits ContactFilterBase

    ''' <summary>
    ''' Same fourteen columns as DeptorCreditorsGrid, but IsCreateNewObject is not set here.
    ''' </summary>
    Public Sub New()
        Me.Title = "Кредиторы"
        Me.Columns = New Common.CS.UI.Grids.ColumnInfo() _
        {New Common.CS.UI.Grids.ColumnInfo("ContactFullName", "Наименование", 100, True, True, GridColumnTypes.String, Xceed.Grid.SortDirection.Ascending, 0), _
            New Common.CS.UI.Grids.ColumnInfo("post_index", String.Empty, 100, True, False, GridColumnTypes.String), _
            New Common.CS.UI.Grids.ColumnInfo("region1", String.Empty, 100, True, False, GridColumnTypes.String), _
            New Common.CS.UI.Grids.ColumnInfo("city", String.Empty, 100, True, False, GridColumnTypes.String), _
            New Common.CS.UI.Grids.ColumnInfo("a_address", String.Empty, 100, True, False, GridColumnTypes.String), _
            New Common.CS.UI.Grids.ColumnInfo("inn", String.Empty, 100, True, False, GridColumnTypes.String), _
            New Common.CS.UI.Grids.ColumnInfo("ogrn", String.Empty, 100, True, False, GridColumnTypes.String), _
            New Common.CS.UI.Grids.ColumnInfo("post_index2", String.Empty, 100, True, False, GridColumnTypes.String), _
            New Common.CS.UI.Grids.ColumnInfo("region2", String.Empty, 100, True, False, GridColumnTypes.String), _
            New Common.CS.UI.Grids.ColumnInfo("city2", String.Empty, 100, True, False, GridColumnTypes.String), _
            New Common.CS.UI.Grids.ColumnInfo("a_address2", String.Empty, 100, True, False, GridColumnTypes.String), _
            New Common.CS.UI.Grids.ColumnInfo("lastname", String.Empty, 100, True, False, GridColumnTypes.String), _
            New Common.CS.UI.Grids.ColumnInfo("firstname", String.Empty, 100, True, False, GridColumnTypes.String), _
            New Common.CS.UI.Grids.ColumnInfo("middlename", String.Empty, 100, True, False, GridColumnTypes.String)}
    End Sub

    Public Overrides Function LoadData() As DataTable

        Me.LoadContext()
        ' Unlike the other creditor grids, this list is keyed on ManProcId rather than DeptorID,
        ' and the dataset comes back from the call. True and Date.MinValue are passed as fixed
        ' arguments.
        Dim Ds = Data.BO.CreditorBO.GetListByDeptorEx(Me.ManProcId, True, Date.MinValue)
        ' FillContactFullName runs on the whole dataset before Contact is returned, so the grid
        ' only receives rows after that step.
        Data.BO.ContactBO.FillContactFullName(Ds)
        Return Ds.Contact

    End Function

End Class
''' <summary>
''' Таблица с кредиторами РТК
''' </summary>
Public Class RtkCreditorsGrid : Inherits ContactFilterBase


    ''' <summary>
    ''' Thirteen columns: the middlename column that the other creditor grids have is left out here
    ''' and in TtCreditorsGrid.
    ''' </summary>
    Public Sub New()
        Me.Title = "Кредиторы РТК"
        Me.Columns = New Common.CS.UI.Grids.ColumnInfo() _
        {New Common.CS.UI.Grids.ColumnInfo("ContactFullName", "Наименование", 100, True, True, GridColumnTypes.String, Xceed.Grid.SortDirection.Ascending, 0), _
            New Common.CS.UI.Grids.ColumnInfo("post_index", String.Empty, 100, True, False, GridColumnTypes.String), _
            New Common.CS.UI.Grids.ColumnInfo("region1", String.Empty, 100, True, False, GridColumnTypes.String), _
            New Common.CS.UI.Grids.ColumnInfo("city", String.Empty, 100, True, False, GridColumnTypes.String), _
            New Common.CS.UI.Grids.ColumnInfo("a_address", String.Empty, 100, True, False, GridColumnTypes.String), _
            New Common.CS.UI.Grids.ColumnInfo("inn", String.Empty, 100, True, False, GridColumnTypes.String), _
            New Common.CS.UI.Grids.ColumnInfo("ogrn", String.Empty, 100, True, False, GridColumnTypes.String), _
            New Common.CS.UI.Grids.ColumnInfo("post_index2", String.Empty, 100, True, False, GridColumnTypes.String), _
            New Common.CS.UI.Grids.ColumnInfo("region2", String.Empty, 100, True, False, GridColumnTypes.String), _
            New Common.CS.UI.Grids.ColumnInfo("city2", String.Empty, 100, True, False, GridColumnTypes.String), _
            New Common.CS.UI.Grids.ColumnInfo("a_address2", String.Empty, 100, True, False, GridColumnTypes.String), _
            New Common.CS.UI.Grids.ColumnInfo("lastname", String.Empty, 100, True, False, GridColumnTypes.String), _
            New Common.CS.UI.Grids.ColumnInfo("firstname", String.Empty, 100, True, False, GridColumnTypes.String)}
    End Sub

    Public Overrides Function LoadData() As DataTable
        Me.LoadContext()

        ' Ds collects the contacts, and crDs holds the registry rows that point at them.
        Dim Ds As New Data.ContactDS, crDs As New Data.CreditorRegistryDS

        Data.BO.CreditorRegistryBO.GetAllByManProcIdRTK(Me.ManProcId, crDs)

        ' There is one GetById call per registry row that has a contact_id. Example: three
        ' registry rows, one with a null contact_id, give two lookups and at most two merged
        ' results.
        For Each Row As Data.CreditorRegistryDS.CreditorRegistryRow In crDs.CreditorRegistry
            ' The null check is needed because reading contact_id on a typed row whose value is
            ' DBNull throws.
            If Not Row.Iscontact_idNull Then
                Dim contactDs As Data.ContactDS = Data.BO.ContactBO.GetById(Row.contact_id, Nothing)

                ' A lookup that returns Nothing is skipped, so a registry row whose contact cannot
                ' be loaded adds nothing to the grid.
                If Not contactDs Is Nothing Then
                    ' DataSet.Merge matches rows by primary key when the table has one. Without
                    ' one, two registry rows for the same contact would give two grid rows.
                    Ds.Merge(contactDs)
                End If
            End If
        Next

        ' With no registry rows, or none with a contact, an empty Contact table is returned, not
        ' Nothing.
        Return Ds.Contact

    End Function

End Class
''' <summary>
''' Таблица с кредиторами ТТ
''' </summary>
Public Class TtCreditorsGrid : Inherits ContactFilterBase

    ''' <summary>
    ''' Same thirteen columns as RtkCreditorsGrid.
    ''' </summary>
    Public Sub New()
        Me.Title = "Кредиторы ТТ"
        Me.Columns = New Common.CS.UI.Grids.ColumnInfo() _
        {New Common.CS.UI.Grids.ColumnInfo("ContactFullName", "Наименование", 100, True, True, GridColumnTypes.String, Xceed.Grid.SortDirection.Ascending, 0), _
            New Common.CS.UI.Grids.ColumnInfo("post_index", String.Empty, 100, True, False, GridColumnTypes.String), _
            New Common.CS.UI.Grids.ColumnInfo("region1", String.Empty, 100, True, False, GridColumnTypes.String), _
            New Common.CS.UI.Grids.ColumnInfo("city", String.Empty, 100, True, False, GridColumnTypes.String), _
            New Common.CS.UI.Grids.ColumnInfo("a_address", String.Empty, 100, True, False, GridColumnTypes.String), _
            New Common.CS.UI.Grids.ColumnInfo("inn", String.Empty, 100, True, False, GridColumnTypes.String), _
            New Common.CS.UI.Grids.ColumnInfo("ogrn", String.Empty, 100, True, False, GridColumnTypes.String), _
            New Common.CS.UI.Grids.ColumnInfo("post_index2", String.Empty, 100, True, False, GridColumnTypes.String), _
            New Common.CS.UI.Grids.ColumnInfo("region2", String.Empty, 100, True, False, GridColumnTypes.String), _
            New Common.CS.UI.Grids.ColumnInfo("city2", String.Empty, 100, True, False, GridColumnTypes.String), _
            New Common.CS.UI.Grids.ColumnInfo("a_address2", String.Empty, 100, True, False, GridColumnTypes.String), _
            New Common.CS.UI.Grids.ColumnInfo("lastname", String.Empty, 100, True, False, GridColumnTypes.String), _
            New Common.CS.UI.Grids.ColumnInfo("firstname", String.Empty, 100, True, False, GridColumnTypes.String)}
    End Sub

    Public Overrides Function LoadData() As DataTable
        Me.LoadContext()

        Dim Ds As New Data.ContactDS, crDs As New Data.CreditorRegistryDS

        ' The only difference from RtkCreditorsGrid.LoadData is this call, GetAllByManProcIdRTT
        ' instead of GetAllByManProcIdRTK. The merge loop below behaves the same.
        Data.BO.CreditorRegistryBO.GetAllByManProcIdRTT(Me.ManProcId, crDs)

        For Each Row As Data.CreditorRegistryDS.CreditorRegistryRow In crDs.CreditorRegistry
            ' Same guard as in RtkCreditorsGrid: rows with a null contact_id are skipped instead
            ' of read.
            If Not Row.Iscontact_idNull Then
                Dim contactDs As Data.ContactDS = Data.BO.ContactBO.GetById(Row.contact_id, Nothing)

                If Not contactDs Is Nothing Then
                    Ds.Merge(contactDs)
                End If
            End If
        Next

        ' Returns an empty Contact table when nothing was merged.
        Return Ds.Contact
    End Function

End Class
''' <summary>
''' Таблица с кредиторами (КредитойРегистр)
''' </summary>
Public Class ProcedureCreditorsGrid : Inherits ContactFilterBase

    Public Sub New()
        Me.Title = "Кредиторы"
        ' Same fourteen columns as DeptorCreditorsGrid.
        Me.Columns = New Common.CS.UI.Grids.ColumnInfo() _
        {New Common.CS.UI.Grids.ColumnInfo("ContactFullName", "Наименование", 100, True, True, GridColumnTypes.String, Xceed.Grid.SortDirection.Ascending, 0), _
            New Common.CS.UI.Grids.ColumnInfo("post_index", String.Empty, 100, True, False, GridColumnTypes.String), _
            New Common.CS.UI.Grids.ColumnInfo("region1", String.Empty, 100, True, False, GridColumnTypes.String), _
            New Common.CS.UI.Grids.ColumnInfo("city", String.Empty, 100, True, False, GridColumnTypes.String), _
            New Common.CS.UI.Grids.ColumnInfo("a_address", String.Empty, 100, True, False, GridColumnTypes.String), _
            New Common.CS.UI.Grids.ColumnInfo("inn", String.Empty, 100, True, False, GridColumnTypes.String), _
            New Common.CS.UI.Grids.ColumnInfo("ogrn", String.Empty, 100, True, False, GridColumnTypes.String), _
            New Common.CS.UI.Grids.ColumnInfo("post_index2", String.Empty, 100, True, False, GridColumnTypes.String), _
            New Common.CS.UI.Grids.ColumnInfo("region2", String.Empty, 100, True, False, GridColumnTypes.String), _
            New Common.CS.UI.Grids.ColumnInfo("city2", String.Empty, 100, True, False, GridColumnTypes.String), _
            New Common.CS.UI.Grids.ColumnInfo("a_address2", String.Empty, 100, True, False, GridColumnTypes.String), _
            New Common.CS.UI.Grids.ColumnInfo("lastname", String.Empty, 100, True, False, GridColumnTypes.String), _
            New Common.CS.UI.Grids.ColumnInfo("firstname", String.Empty, 100, True, False, GridColumnTypes.String), _
            New Common.CS.UI.Grids.ColumnInfo("middlename", String.Empty, 100, True, False, GridColumnTypes.String)}

    End Sub

    Public Overrides Function LoadData() As DataTable
        Me.LoadContext()
        Dim Ds As New Data.ContactDS
        ' ProcedureID and DeptorID both go into the filter, together with an empty string, an
        ' empty ArrayList and True. The call fills Ds in place.
        Data.BO.ContactBO.GetByFilter(Ds, Me.ProcedureID, Me.DeptorID, String.Empty, New ArrayList(), True)
        Return Ds.Contact
    End Function

    ''' <summary>
    ''' Creates a contact from a ContactLite and returns its row, or returns Nothing when the
    ''' contact cannot be resolved or the edit dialog is cancelled. The contact is written before
    ''' any dialog, so ContactEditForm opens an existing contact_id. Cancelling removes it again
    ''' with Delete and a second log entry. Callers therefore get either a saved row or Nothing,
    ''' never an unsaved row.
    ''' </summary>
    Public Overrides Function CreateDialogNewObjectOfAnalytics(contactItem As ContactLite, showForms As Boolean,
                                                        Optional forcedShowForms As Boolean = True) As DataRow
        ' ResolveContact produces the data copied below. If it returns Nothing, the call ends with
        ' no row created and no log written.
        Dim contactData = ResolveContact(contactItem)
        If Not IsNothing(contactData) Then
            ' eEfrsb only matters in the dialog check further down.
            Dim eEfrsb = False
            Dim ds As New Data.ContactDS
            Dim row As Data.ContactDS.ContactRow = Data.BO.ContactBO.NewContactRow(ds)
            row.email = contactData.email
            row.fax = contactData.fax
            row.fulladdress = contactData.address
            row.inn = contactData.inn
            row.director = contactData.fio
            ' A non-empty kpp shorter than 7 characters is stored as an empty string. For example,
            ' "12345" (5 characters) becomes "", while a 9-character value, or an empty or null
            ' one, is assigned unchanged.
            If (Not String.IsNullOrEmpty(contactData.kpp)) AndAlso contactData.kpp.Length < 7 Then
                row.kpp = String.Empty
            Else
                row.kpp = contactData.kpp
            End If
            row.ogrn = contactData.ogrn
            row.phone = contactData.phone
            ' The short title wins when present; otherwise the full title is used. The same text
            ' becomes both lastname and ContactFullName.
            Dim st = If(String.IsNullOrEmpty(contactData.stitle), contactData.title, contactData.stitle)
            row.lastname = st
            row.ContactFullName = st
            ' showForms is passed ByVal, so raising it here only affects this call and never
            ' the caller's value.
            If String.IsNullOrEmpty(row.lastname) Then showForms = True
            ' The row's eight address properties are passed in two groups,
            ' post_index/region1/city/a_address and post_index2/region2/city2/a_address2, matching
            ' the grid's two address column groups.
            ExtractAddresses(contactData, row.post_index, row.region1, row.city, row.a_address, row.post_index2, row.region2, row.city2, row.a_address2)
            ' This grid always creates a Company contact, unlike RepresentativeCreditorsGrid,
            ' which takes the type from its constructor.
            row.type_id = Data.DBCommon.GetGuid(Data.DBCommon.ContactType.Company)

            ' The row is added to ds.Contact before Create receives the dataset. From then on,
            ' contact_id is the identifier that the dialog and Delete use.
            ds.Contact.AddContactRow(row)
            Data.BO.ContactBO.Create(ds, Nothing)
            ' The creation log takes ManProcId from the MainController state held by
            ' AMABaseController.Instance, whereas the removal log below uses this grid's
            ' ManProcId.
            ContactController.AddLogsForDataSet(ds, "Создана запись ", CType(OBVEVO.UIBase.AMABaseController.Instance, MainController).AMAState.ManProcId, Nothing)
            ' eEfrsb ends up equal to showForms: true if the caller asked for the dialog or
            ' the name came out empty.
            If showForms Then eEfrsb = showForms
            ' With forcedShowForms set to False the dialog is never shown, even when the name is missing,
            ' and the row is returned as saved.
            If forcedShowForms AndAlso eEfrsb Then
                ' Using disposes the form on every path out of the block, including the early
                ' Return.
                Using dialog As New ContactEditForm(
                    True, row.contact_id, Me.ManProcId, False, False)

                ' Any result other than OK, including closing the window, deletes the contact
                ' already saved, logs that with the same ds, and returns Nothing.
                If dialog.ShowDialog() <> DialogResult.OK Then
                    Data.BO.ContactBO.Delete(row.contact_id)
                    ContactController.AddLogsForDataSet(ds, "Удалена запись ", Me.ManProcId, Nothing)
                    Return Nothing
                End If
                End Using
            End If
            ' Reached when no dialog was needed or it was confirmed. The returned row is the one
            ' built here; it is not reloaded after editing in the dialog.
            Return row
        Else
            Return Nothing
        End If
    End Function
End Class
''' <summary>
''' Таблица с представителями
''' </summary>
Public Class RepresentativeCreditorsGrid : Inherits ContactFilterBase
#Region "Fields"
    ''' <summary>
    ''' Passed unchanged as the first argument to GetCreditorsForRepresentatives.
    ''' </summary>
    Private _sum As Boolean
    ''' <summary>
    ''' Passed as the third argument to GetCreditorsForRepresentatives; as a Byte it can only hold 0
    ''' to 255.
    ''' </summary>
    Private _cal_group_title As Byte
    ''' <summary>
    ''' The contact type given to every contact this grid creates; it also decides how strict the
    ''' name check is.
    ''' </summary>
    Private _type As Data.DBCommon.ContactType
#End Region

    ''' <summary>
    ''' The three arguments are only stored here and are used later by LoadData and
    ''' CreateDialogNewObjectOfAnalytics, so one instance always loads and creates with the same
    ''' settings.
    ''' </summary>
    Public Sub New(Sum As Boolean, cal_group_title As Byte, type As Data.DBCommon.ContactType)
        _sum = Sum
        _cal_group_title = cal_group_title
        Me.Title = "Кредиторы"
        _type = type
        Me.Columns = New Common.CS.UI.Grids.ColumnInfo() _
        {New Common.CS.UI.Grids.ColumnInfo("ContactFullName", "Наименование", 100, True, True, GridColumnTypes.String, Xceed.Grid.SortDirection.Ascending, 0), _
         New Common.CS.UI.Grids.ColumnInfo("post_index", String.Empty, 100, True, False, GridColumnTypes.String), _
         New Common.CS.UI.Grids.ColumnInfo("region1", String.Empty, 100, True, False, GridColumnTypes.String), _
         New Common.CS.UI.Grids.ColumnInfo("city", String.Empty, 100, True, False, GridColumnTypes.String), _
         New Common.CS.UI.Grids.ColumnInfo("a_address", String.Empty, 100, True, False, GridColumnTypes.String), _
         New Common.CS.UI.Grids.ColumnInfo("inn", String.Empty, 100, True, False, GridColumnTypes.String), _
         New Common.CS.UI.Grids.ColumnInfo("ogrn", String.Empty, 100, True, False, GridColumnTypes.String), _
         New Common.CS.UI.Grids.ColumnInfo("post_index2", String.Empty, 100, True, False, GridColumnTypes.String), _
         New Common.CS.UI.Grids.ColumnInfo("region2", String.Empty, 100, True, False, GridColumnTypes.String), _
         New Common.CS.UI.Grids.ColumnInfo("city2", String.Empty, 100, True, False, GridColumnTypes.String), _
         New Common.CS.UI.Grids.ColumnInfo("a_address2", String.Empty, 100, True, False, GridColumnTypes.String), _
         New Common.CS.UI.Grids.ColumnInfo("lastname", String.Empty, 100, True, False, GridColumnTypes.String), _
         New Common.CS.UI.Grids.ColumnInfo("firstname", String.Empty, 100, True, False, GridColumnTypes.String), _
         New Common.CS.UI.Grids.ColumnInfo("middlename", String.Empty, 100, True, False, GridColumnTypes.String)}
    End Sub

    Public Overrides Function LoadData() As DataTable
        Me.LoadContext()
        ' The Contact table of the returned dataset is handed straight to the grid, with no local
        ' dataset as in the other creditor grids.
        Return Data.BO.AssemblyRepresentativeBO.GetCreditorsForRepresentatives(_sum, Me.ManProcId, _cal_group_title).Contact
    End Function

    ''' <summary>
    ''' Follows the same steps as ProcedureCreditorsGrid's version (resolve, save, log, optional
    ''' dialog, delete on cancel). The difference is that the contact type comes from _type and the
    ''' name check depends on it.
    ''' </summary>
    Public Overrides Function CreateDialogNewObjectOfAnalytics(contactItem As ContactLite, showForms As Boolean,
                                                        Optional forcedShowForms As Boolean = True) As DataRow
        Dim contactData = ResolveContact(contactItem)
        If Not IsNothing(contactData) Then
            Dim eEfrsb = False
            Dim ds As New Data.ContactDS
            Dim row As Data.ContactDS.ContactRow = Data.BO.ContactBO.NewContactRow(ds)
            row.email = contactData.email
            row.fax = contactData.fax
            row.fulladdress = contactData.address
            row.inn = contactData.inn
            row.director = contactData.fio
            If (Not String.IsNullOrEmpty(contactData.kpp)) AndAlso contactData.kpp.Length < 7 Then
                row.kpp = String.Empty
            Else
                row.kpp = contactData.kpp
            End If
            row.ogrn = contactData.ogrn
            row.phone = contactData.phone
            ExtractAddresses(contactData, row.post_index, row.region1, row.city, row.a_address, row.post_index2, row.region2, row.city2, row.a_address2)
            ' GetGuid(_type) is compared below with the GUIDs of three types to choose the name
            ' rule.
            row.type_id = Data.DBCommon.GetGuid(_type)
            Dim st = If(String.IsNullOrEmpty(contactData.stitle), contactData.title, contactData.stitle)
            row.lastname = st
            row.ContactFullName = st
            ' For Person, Tax and SelfRegulatoryOrganization, both lastname and firstname must be
            ' non-empty; for any other type, only lastname must be. Example: _type Person with a
            ' title but an empty firstname forces the dialog, while the same data with _type
            ' Company does not.
            If row.type_id = Data.DBCommon.GetGuid(Data.DBCommon.ContactType.Person) OrElse
                row.type_id = Data.DBCommon.GetGuid(Data.DBCommon.ContactType.Tax) OrElse
                row.type_id = Data.DBCommon.GetGuid(Data.DBCommon.ContactType.SelfRegulatoryOrganization) Then
                If String.IsNullOrEmpty(row.lastname) OrElse String.IsNullOrEmpty(row.firstname) Then showForms = True
            Else
                If String.IsNullOrEmpty(row.lastname) Then showForms = True
            End If
            ds.Contact.AddContactRow(row)
            Data.BO.ContactBO.Create(ds, Nothing)
            ContactController.AddLogsForDataSet(ds, "Создана запись ", CType(OBVEVO.UIBase.AMABaseController.Instance, MainController).AMAState.ManProcId, Nothing)
            ' eEfrsb ends up equal to showForms after the name checks above.
            If showForms Then eEfrsb = showForms
            ' As in ProcedureCreditorsGrid, forcedShowForms set to False suppresses the dialog
            ' even when a name check failed.
            If forcedShowForms AndAlso eEfrsb Then
                ' The dialog edits the contact already saved under row.contact_id, together with
                ' this grid's ManProcId.
                Dim dialog As New ContactEditForm(
                    True, row.contact_id, Me.ManProcId, False, False)

                ' Cancelling removes the saved contact, logs the removal with this grid's
                ' ManProcId, and returns Nothing.
                If dialog.ShowDialog() <> DialogResult.OK Then
                    Data.BO.ContactBO.Delete(row.contact_id)
                    ContactController.AddLogsForDataSet(ds, "Удалена запись ", Me.ManProcId, Nothing)
                    Return Nothing
                End If
            End If
            ' Returns the saved row as built here.
            Return row
        Else
            Return Nothing
        End If
    End Function
End Class
''' <summary>
''' Таблица с представителями
''' </summary>
Public Class ProcedureRepresentativesGrid : Inherits ContactFilterBase

    ''' <summary>
    ''' Two columns, name and address, bound to the AssemblyRepresentative table instead of to
    ''' contacts.
    ''' </summary>
    Public Sub New()
        Me.Title = "Представители по процедуре"
        Me.Columns = New Common.CS.UI.Grids.ColumnInfo() _
        {New Common.CS.UI.Grids.ColumnInfo("name", "Наименование", 100, True, True, GridColumnTypes.String, Xceed.Grid.SortDirection.Ascending, 0), _
        New Common.CS.UI.Grids.ColumnInfo("address", String.Empty, 100, True, False, GridColumnTypes.String)}
    End Sub

#Region "Overriden Methods"
    Public Overrides Function LoadData() As DataTable
        Me.LoadContext()
        ' Returns all representatives of the procedure, keyed on ManProcId.
        Return Data.BO.AssemblyRepresentativeBO.GetForProcedure(Me.ManProcId).AssemblyRepresentative
    End Function

#End Region
End Class
''' <summary>
''' Таблица с участниками текущего собрания
''' </summary>
Public Class CurrentAssemblyMembersGrid : Inherits ContactFilterBase

    ''' <summary>
    ''' Same two-column layout as ProcedureRepresentativesGrid.
    ''' </summary>
    Public Sub New()
        Me.Title = "Участники текущего собрания"
        Me.Columns = New Common.CS.UI.Grids.ColumnInfo() _
        {New Common.CS.UI.Grids.ColumnInfo("name", "Наименование", 100, True, True, GridColumnTypes.String, Xceed.Grid.SortDirection.Ascending, 0), _
        New Common.CS.UI.Grids.ColumnInfo("address", String.Empty, 100, True, False, GridColumnTypes.String)}
    End Sub

    Public Overrides Function LoadData() As DataTable
        Me.LoadContext()
        ' The current assembly is looked up regardless of its type.
        Dim row As Data.AssemblyDS.AssemblyRow = Data.BO.AssemblyBO.GetCurrentAssemblyWithoutType(Me.ManProcId)
        ' With no current assembly, the method returns Nothing instead of an empty table, so a
        ' caller must handle a Nothing result.
        If row Is Nothing Then
            Return Nothing
        Else
            ' The adapter is built from assembly_id, and its Участники member supplies the
            ' AssemblyRepresentative table returned for display.
            Dim assemblyAdapter As New GARTARO.Data.CS.CreditorMeeting.AssemblyAdapter(row.assembly_id)
            Return assemblyAdapter.Участники.AssemblyRepresentative
        End If

    End Function

End Class
End Namespace
