' Lookup lists of creditors, representatives and meeting participants. Each is a LookupFilterBase
' subclass that sets a title and grid columns in its constructor and returns a DataTable from
' LoadData. Every LoadData first calls LoadContextIds and then reads the inherited ManProcId,
' DeptorID or ProcedureID to query a business-object class. The two registry lookups build their
' table by fetching each referenced contact one at a time and merging the results.
' ContactCreditors and RepresentativeCreditors also override CreateDialogNewObjectOfAnalytics:
' they map analytics contact data onto a new Contact row, store and log it, and may open
' ContactEditForm, deleting the stored contact again when that dialog is not confirmed.
Namespace ManagerProcedureForms


    ''' <summary>
    ''' Creditors of the current debtor, read through ContactBO by DeptorID.
    ''' </summary>
    Public Class DebtorCreditors
        Inherits LookupFilterBase
        Public Sub New()
            ' DebtorCreditors is the only lookup in this file that sets IsCreateNewObject.
            Me.IsCreateNewObject = True
            Me.Title = "Кредиторы"
            ' Only the ContactFullName column has a caption, the second flag set to True and an
            ' ascending sort at position 0. The other thirteen columns name Contact fields with
            ' empty captions. The same fourteen-column layout recurs in the other creditor
            ' lookups, except that the two registry lists leave out middlename.
            Me.Columns = New OBVEVO.Common.CS.UI.Grids.ColumnInfo() _
                {New OBVEVO.Common.CS.UI.Grids.ColumnInfo("ContactFullName", "Наименование", 100, True, True, OBVEVO.Common.CS.UI.Grids.GridColumnTypes.String, Xceed.Grid.SortDirection.Ascending, 0), _
                New OBVEVO.Common.CS.UI.Grids.ColumnInfo("post_index", String.Empty, 100, True, False, OBVEVO.Common.CS.UI.Grids.GridColumnTypes.String), _
                New OBVEVO.Common.CS.UI.Grids.ColumnInfo("region1", String.Empty, 100, True, False, OBVEVO.Common.CS.UI.Grids.GridColumnTypes.String), _
                New OBVEVO.Common.CS.UI.Grids.ColumnInfo("city", String.Empty, 100, True, False, OBVEVO.Common.CS.UI.Grids.GridColumnTypes.String), _
                New OBVEVO.Common.CS.UI.Grids.ColumnInfo("a_address", String.Empty, 100, True, False, OBVEVO.Common.CS.UI.Grids.GridColumnTypes.String), _
                New OBVEVO.Common.CS.UI.Grids.ColumnInfo("inn", String.Empty, 100, True, False, OBVEVO.Common.CS.UI.Grids.GridColumnTypes.String), _
                New OBVEVO.Common.CS.UI.Grids.ColumnInfo("ogrn", String.Empty, 100, True, False, OBVEVO.Common.CS.UI.Grids.GridColumnTypes.String), _
                New OBVEVO.Common.CS.UI.Grids.ColumnInfo("post_index2", String.Empty, 100, True, False, OBVEVO.Common.CS.UI.Grids.GridColumnTypes.String), _
                New OBVEVO.Common.CS.UI.Grids.ColumnInfo("region2", String.Empty, 100, True, False, OBVEVO.Common.CS.UI.Grids.GridColumnTypes.String), _
                New OBVEVO.Common.CS.UI.Grids.ColumnInfo("city2", String.Empty, 100, True, False, OBVEVO.Common.CS.UI.Grids.GridColumnTypes.String), _
                New OBVEVO.Common.CS.UI.Grids.ColumnInfo("a_address2", String.Empty, 100, True, False, OBVEVO.Common.CS.UI.Grids.GridColumnTypes.String), _
                New OBVEVO.Common.CS.UI.Grids.ColumnInfo("lastname", String.Empty, 100, True, False, OBVEVO.Common.CS.UI.Grids.GridColumnTypes.String), _
                New OBVEVO.Common.CS.UI.Grids.ColumnInfo("firstname", String.Empty, 100, True, False, OBVEVO.Common.CS.UI.Grids.GridColumnTypes.String), _
                New OBVEVO.Common.CS.UI.Grids.ColumnInfo("middlename", String.Empty, 100, True, False, OBVEVO.Common.CS.UI.Grids.GridColumnTypes.String)}
        End Sub

        Public Overrides Function LoadData() As System.Data.DataTable
            LoadContextIds()
            Dim ds As New OBVEVO.Data.ContactDS
            ' The method returns ds.Contact afterwards, so whatever this call puts into ds is the
            ' list the grid shows.
            OBVEVO.Data.BO.ContactBO.GetCreditorsByDeptorID(ds, DeptorID)
            Return ds.Contact
        End Function

    End Class

    ''' <summary>
    ''' Creditors of the current procedure, keyed by ManProcId instead of the debtor id used by
    ''' DebtorCreditors.
    ''' </summary>
    Public Class ProcedureCreditors
        Inherits LookupFilterBase
        Public Sub New()
            Me.Title = "Кредиторы"
            Me.Columns = New OBVEVO.Common.CS.UI.Grids.ColumnInfo() _
                {New OBVEVO.Common.CS.UI.Grids.ColumnInfo("ContactFullName", "Наименование", 100, True, True, OBVEVO.Common.CS.UI.Grids.GridColumnTypes.String, Xceed.Grid.SortDirection.Ascending, 0), _
                New OBVEVO.Common.CS.UI.Grids.ColumnInfo("post_index", String.Empty, 100, True, False, OBVEVO.Common.CS.UI.Grids.GridColumnTypes.String), _
                New OBVEVO.Common.CS.UI.Grids.ColumnInfo("region1", String.Empty, 100, True, False, OBVEVO.Common.CS.UI.Grids.GridColumnTypes.String), _
                New OBVEVO.Common.CS.UI.Grids.ColumnInfo("city", String.Empty, 100, True, False, OBVEVO.Common.CS.UI.Grids.GridColumnTypes.String), _
                New OBVEVO.Common.CS.UI.Grids.ColumnInfo("a_address", String.Empty, 100, True, False, OBVEVO.Common.CS.UI.Grids.GridColumnTypes.String), _
                New OBVEVO.Common.CS.UI.Grids.ColumnInfo("inn", String.Empty, 100, True, False, OBVEVO.Common.CS.UI.Grids.GridColumnTypes.String), _
                New OBVEVO.Common.CS.UI.Grids.ColumnInfo("ogrn", String.Empty, 100, True, False, OBVEVO.Common.CS.UI.Grids.GridColumnTypes.String), _
                New OBVEVO.Common.CS.UI.Grids.ColumnInfo("post_index2", String.Empty, 100, True, False, OBVEVO.Common.CS.UI.Grids.GridColumnTypes.String), _
                New OBVEVO.Common.CS.UI.Grids.ColumnInfo("region2", String.Empty, 100, True, False, OBVEVO.Common.CS.UI.Grids.GridColumnTypes.String), _
                New OBVEVO.Common.CS.UI.Grids.ColumnInfo("city2", String.Empty, 100, True, False, OBVEVO.Common.CS.UI.Grids.GridColumnTypes.String), _
                New OBVEVO.Common.CS.UI.Grids.ColumnInfo("a_address2", String.Empty, 100, True, False, OBVEVO.Common.CS.UI.Grids.GridColumnTypes.String), _
                New OBVEVO.Common.CS.UI.Grids.ColumnInfo("lastname", String.Empty, 100, True, False, OBVEVO.Common.CS.UI.Grids.GridColumnTypes.String), _
                New OBVEVO.Common.CS.UI.Grids.ColumnInfo("firstname", String.Empty, 100, True, False, OBVEVO.Common.CS.UI.Grids.GridColumnTypes.String), _
                New OBVEVO.Common.CS.UI.Grids.ColumnInfo("middlename", String.Empty, 100, True, False, OBVEVO.Common.CS.UI.Grids.GridColumnTypes.String)}
        End Sub

        Public Overrides Function LoadData() As System.Data.DataTable
            LoadContextIds()
            ' The call gets the fixed values True and Date.MinValue, so ManProcId is the only
            ' input that varies between calls.
            Dim ds As OBVEVO.Data.ContactDS = OBVEVO.Data.BO.CreditorBO.GetListByDeptorEx(Me.ManProcId, True, Date.MinValue)

            ' FillContactFullName runs on the loaded set before the table is returned, because
            ' ContactFullName is the grid's captioned and sorted column.
            OBVEVO.Data.BO.ContactBO.FillContactFullName(ds)

            Return ds.Contact
        End Function

    End Class


    ''' <summary>
    ''' Creditors taken from the procedure's creditor registry through GetAllByManProcIdRTK and
    ''' shown as their contact records. The column list ends at firstname and has no middlename.
    ''' </summary>
    Public Class RtkCreditorRegistry
        Inherits LookupFilterBase
        Public Sub New()
            Me.Title = "Кредиторы РТК"
            Me.Columns = New OBVEVO.Common.CS.UI.Grids.ColumnInfo() _
                {New OBVEVO.Common.CS.UI.Grids.ColumnInfo("ContactFullName", "Наименование", 100, True, True, OBVEVO.Common.CS.UI.Grids.GridColumnTypes.String, Xceed.Grid.SortDirection.Ascending, 0), _
                New OBVEVO.Common.CS.UI.Grids.ColumnInfo("post_index", String.Empty, 100, True, False, OBVEVO.Common.CS.UI.Grids.GridColumnTypes.String), _
                New OBVEVO.Common.CS.UI.Grids.ColumnInfo("region1", String.Empty, 100, True, False, OBVEVO.Common.CS.UI.Grids.GridColumnTypes.String), _
                New OBVEVO.Common.CS.UI.Grids.ColumnInfo("city", String.Empty, 100, True, False, OBVEVO.Common.CS.UI.Grids.GridColumnTypes.String), _
                New OBVEVO.Common.CS.UI.Grids.ColumnInfo("a_address", String.Empty, 100, True, False, OBVEVO.Common.CS.UI.Grids.GridColumnTypes.String), _
                New OBVEVO.Common.CS.UI.Grids.ColumnInfo("inn", String.Empty, 100, True, False, OBVEVO.Common.CS.UI.Grids.GridColumnTypes.String), _
                New OBVEVO.Common.CS.UI.Grids.ColumnInfo("ogrn", String.Empty, 100, True, False, OBVEVO.Common.CS.UI.Grids.GridColumnTypes.String), _
                New OBVEVO.Common.CS.UI.Grids.ColumnInfo("post_index2", String.Empty, 100, True, False, OBVEVO.Common.CS.UI.Grids.GridColumnTypes.String), _
                New OBVEVO.Common.CS.UI.Grids.ColumnInfo("region2", String.Empty, 100, True, False, OBVEVO.Common.CS.UI.Grids.GridColumnTypes.String), _
                New OBVEVO.Common.CS.UI.Grids.ColumnInfo("city2", String.Empty, 100, True, False, OBVEVO.Common.CS.UI.Grids.GridColumnTypes.String), _
                New OBVEVO.Common.CS.UI.Grids.ColumnInfo("a_address2", String.Empty, 100, True, False, OBVEVO.Common.CS.UI.Grids.GridColumnTypes.String), _
                New OBVEVO.Common.CS.UI.Grids.ColumnInfo("lastname", String.Empty, 100, True, False, OBVEVO.Common.CS.UI.Grids.GridColumnTypes.String), _
                New OBVEVO.Common.CS.UI.Grids.ColumnInfo("firstname", String.Empty, 100, True, False, OBVEVO.Common.CS.UI.Grids.GridColumnTypes.String)}
        End Sub

        Public Overrides Function LoadData() As System.Data.DataTable
            LoadContextIds()

            Dim dsContact As New OBVEVO.Data.ContactDS
            Dim dsCreditorRegistry As New OBVEVO.Data.CreditorRegistryDS

            ' Fills dsCreditorRegistry in place. Only its contact_id values are used below.
            OBVEVO.Data.BO.CreditorRegistryBO.GetAllByManProcIdRTK(Me.ManProcId, dsCreditorRegistry)

            Dim rowCreditorReg As OBVEVO.Data.CreditorRegistryDS.CreditorRegistryRow

            ' Each registry row costs one GetById call, so a registry of 50 rows with contact ids
            ' means 50 lookups. Rows with a null contact_id are skipped, and so is a call that
            ' returns Nothing. dsContact starts empty, so an empty registry yields an empty
            ' Contact table rather than Nothing.
            For Each rowCreditorReg In dsCreditorRegistry.CreditorRegistry
                If Not rowCreditorReg.Iscontact_idNull Then

                    Dim dsReturn As OBVEVO.Data.ContactDS = OBVEVO.Data.BO.ContactBO.GetById(rowCreditorReg.contact_id, Nothing, Nothing)

                    If Not dsReturn Is Nothing Then
                        ' DataSet.Merge joins rows by primary key when the Contact table defines
                        ' one, so a contact referenced by two registry rows then appears only
                        ' once. Without a key, both copies are kept.
                        dsContact.Merge(dsReturn)
                    End If
                End If
            Next
            Return dsContact.Contact

        End Function

    End Class


    ''' <summary>
    ''' Same flow as RtkCreditorRegistry, with GetAllByManProcIdRTT as the registry source and its
    ''' own title.
    ''' </summary>
    Public Class RttCreditorRegistry
        Inherits LookupFilterBase
        Public Sub New()
            Me.Title = "Кредиторы ТТ"
            Me.Columns = New OBVEVO.Common.CS.UI.Grids.ColumnInfo() _
                {New OBVEVO.Common.CS.UI.Grids.ColumnInfo("ContactFullName", "Наименование", 100, True, True, OBVEVO.Common.CS.UI.Grids.GridColumnTypes.String, Xceed.Grid.SortDirection.Ascending, 0), _
                New OBVEVO.Common.CS.UI.Grids.ColumnInfo("post_index", String.Empty, 100, True, False, OBVEVO.Common.CS.UI.Grids.GridColumnTypes.String), _
                New OBVEVO.Common.CS.UI.Grids.ColumnInfo("region1", String.Empty, 100, True, False, OBVEVO.Common.CS.UI.Grids.GridColumnTypes.String), _
                New OBVEVO.Common.CS.UI.Grids.ColumnInfo("city", String.Empty, 100, True, False, OBVEVO.Common.CS.UI.Grids.GridColumnTypes.String), _
                New OBVEVO.Common.CS.UI.Grids.ColumnInfo("a_address", String.Empty, 100, True, False, OBVEVO.Common.CS.UI.Grids.GridColumnTypes.String), _
                New OBVEVO.Common.CS.UI.Grids.ColumnInfo("inn", String.Empty, 100, True, False, OBVEVO.Common.CS.UI.Grids.GridColumnTypes.String), _
                New OBVEVO.Common.CS.UI.Grids.ColumnInfo("ogrn", String.Empty, 100, True, False, OBVEVO.Common.CS.UI.Grids.GridColumnTypes.String), _
                New OBVEVO.Common.CS.UI.Grids.ColumnInfo("post_index2", String.Empty, 100, True, False, OBVEVO.Common.CS.UI.Grids.GridColumnTypes.String), _
                New OBVEVO.Common.CS.UI.Grids.ColumnInfo("region2", String.Empty, 100, True, False, OBVEVO.Common.CS.UI.Grids.GridColumnTypes.String), _
                New OBVEVO.Common.CS.UI.Grids.ColumnInfo("city2", String.Empty, 100, True, False, OBVEVO.Common.CS.UI.Grids.GridColumnTypes.String), _
                New OBVEVO.Common.CS.UI.Grids.ColumnInfo("a_address2", String.Empty, 100, True, False, OBVEVO.Common.CS.UI.Grids.GridColumnTypes.String), _
                New OBVEVO.Common.CS.UI.Grids.ColumnInfo("lastname", String.Empty, 100, True, False, OBVEVO.Common.CS.UI.Grids.GridColumnTypes.String), _
                New OBVEVO.Common.CS.UI.Grids.ColumnInfo("firstname", String.Empty, 100, True, False, OBVEVO.Common.CS.UI.Grids.GridColumnTypes.String)}
        End Sub

        Public Overrides Function LoadData() As System.Data.DataTable
            LoadContextIds()

            Dim dsContact As New OBVEVO.Data.ContactDS
            Dim dsCreditorRegistry As New OBVEVO.Data.CreditorRegistryDS

            OBVEVO.Data.BO.CreditorRegistryBO.GetAllByManProcIdRTT(Me.ManProcId, dsCreditorRegistry)

            Dim rowCreditorReg As OBVEVO.Data.CreditorRegistryDS.CreditorRegistryRow

            ' As in the RTK list, null contact ids and Nothing results are skipped, and an empty
            ' registry gives an empty table.
            For Each rowCreditorReg In dsCreditorRegistry.CreditorRegistry
                If Not rowCreditorReg.Iscontact_idNull Then

                    Dim dsReturn As OBVEVO.Data.ContactDS = OBVEVO.Data.BO.ContactBO.GetById(rowCreditorReg.contact_id, Nothing, Nothing)

                    If Not dsReturn Is Nothing Then
                        dsContact.Merge(dsReturn)
                    End If
                End If
            Next
            Return dsContact.Contact

        End Function


    End Class

    ''' <summary>
    ''' Creditors found by filter for the current procedure and debtor. Besides
    ''' RepresentativeCreditors, this is the only lookup here that can create a new creditor from
    ''' analytics data.
    ''' </summary>
    Public Class ContactCreditors
        Inherits LookupFilterBase
        Public Sub New()
            Me.Title = "Кредиторы"
            Me.Columns = New OBVEVO.Common.CS.UI.Grids.ColumnInfo() _
                {New OBVEVO.Common.CS.UI.Grids.ColumnInfo("ContactFullName", "Наименование", 100, True, True, OBVEVO.Common.CS.UI.Grids.GridColumnTypes.String, Xceed.Grid.SortDirection.Ascending, 0), _
                New OBVEVO.Common.CS.UI.Grids.ColumnInfo("post_index", String.Empty, 100, True, False, OBVEVO.Common.CS.UI.Grids.GridColumnTypes.String), _
                New OBVEVO.Common.CS.UI.Grids.ColumnInfo("region1", String.Empty, 100, True, False, OBVEVO.Common.CS.UI.Grids.GridColumnTypes.String), _
                New OBVEVO.Common.CS.UI.Grids.ColumnInfo("city", String.Empty, 100, True, False, OBVEVO.Common.CS.UI.Grids.GridColumnTypes.String), _
                New OBVEVO.Common.CS.UI.Grids.ColumnInfo("a_address", String.Empty, 100, True, False, OBVEVO.Common.CS.UI.Grids.GridColumnTypes.String), _
                New OBVEVO.Common.CS.UI.Grids.ColumnInfo("inn", String.Empty, 100, True, False, OBVEVO.Common.CS.UI.Grids.GridColumnTypes.String), _
                New OBVEVO.Common.CS.UI.Grids.ColumnInfo("ogrn", String.Empty, 100, True, False, OBVEVO.Common.CS.UI.Grids.GridColumnTypes.String), _
                New OBVEVO.Common.CS.UI.Grids.ColumnInfo("post_index2", String.Empty, 100, True, False, OBVEVO.Common.CS.UI.Grids.GridColumnTypes.String), _
                New OBVEVO.Common.CS.UI.Grids.ColumnInfo("region2", String.Empty, 100, True, False, OBVEVO.Common.CS.UI.Grids.GridColumnTypes.String), _
                New OBVEVO.Common.CS.UI.Grids.ColumnInfo("city2", String.Empty, 100, True, False, OBVEVO.Common.CS.UI.Grids.GridColumnTypes.String), _
                New OBVEVO.Common.CS.UI.Grids.ColumnInfo("a_address2", String.Empty, 100, True, False, OBVEVO.Common.CS.UI.Grids.GridColumnTypes.String), _
                New OBVEVO.Common.CS.UI.Grids.ColumnInfo("lastname", String.Empty, 100, True, False, OBVEVO.Common.CS.UI.Grids.GridColumnTypes.String), _
                New OBVEVO.Common.CS.UI.Grids.ColumnInfo("firstname", String.Empty, 100, True, False, OBVEVO.Common.CS.UI.Grids.GridColumnTypes.String), _
                New OBVEVO.Common.CS.UI.Grids.ColumnInfo("middlename", String.Empty, 100, True, False, OBVEVO.Common.CS.UI.Grids.GridColumnTypes.String)}
        End Sub
        ''' <summary>
        ''' Загрузка кредиторов
        ''' </summary>
        Public Overrides Function LoadData() As System.Data.DataTable
            LoadContextIds()
            Dim ds As New OBVEVO.Data.ContactDS
            ' An empty filter string and a new empty ArrayList are passed, so the result depends
            ' only on ProcedureID, DeptorID and the fixed True flag.
            OBVEVO.Data.BO.ContactBO.GetByFilter(ds, ProcedureID, DeptorID, String.Empty, New ArrayList(), True)
            Return ds.Contact
        End Function
        ''' <summary>
        ''' Создание кредитора
        ''' </summary>
        Public Overrides Function CreateDialogNewObjectOfAnalytics(ByVal contact As OBVEVO.Analytics.Serialization.ContactLite, ByVal showForms As Boolean, Optional ByVal forcedShowForms As Boolean = True) As DataRow

            ' Builds a creditor contact from analytics data, saves it at once, and may then ask
            ' the user to confirm it in ContactEditForm. Returns the saved row, or Nothing when
            ' ResolveContact gives Nothing or the dialog is not confirmed. In the second case the
            ' saved record has already been deleted again.
            Dim objContactFull As OBVEVO.Analytics.Serialization.ContactFull
            ' ResolveContact maps the ContactLite argument to a ContactFull. When it yields
            ' Nothing, no row is built, stored or logged, and the function returns Nothing by
            ' reaching its end without a Return.
            objContactFull = ResolveContact(contact)
            If Not IsNothing(objContactFull) Then
                ' The flag starts False and becomes True only when showForms is True at the check
                ' before the dialog. Together with forcedShowForms, it decides whether the dialog
                ' opens.
                Dim bLockSpouseFolder As Boolean = False 'Устанавливаем признак нужно ли создавать папку под кредирора для бухгалтера
                'Выполняем добавление в ДатаСет
                Dim ds As New OBVEVO.Data.ContactDS
                Dim dr As OBVEVO.Data.ContactDS.ContactRow
                ' NewContactRow creates the row against ds, but the row joins ds.Contact only at
                ' AddContactRow below, after all fields are set.
                dr = OBVEVO.Data.BO.ContactBO.NewContactRow(ds)
                dr.email = objContactFull.email
                dr.fax = objContactFull.fax
                dr.fulladdress = objContactFull.address
                dr.inn = objContactFull.inn
                dr.director = objContactFull.fio
                ' A non-empty kpp shorter than 7 characters is stored as an empty string. For
                ' example, 5 characters gives empty, while 7 or more are kept as given. Nothing or
                ' an empty value also passes through unchanged.
                If Not String.IsNullOrEmpty(objContactFull.kpp) AndAlso objContactFull.kpp.Length < 7 Then
                    dr.kpp = String.Empty
                Else
                    dr.kpp = objContactFull.kpp
                End If
                dr.ogrn = objContactFull.ogrn
                dr.phone = objContactFull.phone
                ' stitle wins when present. When stitle is empty or Nothing, the name falls back
                ' to title, and the same value goes to both lastname and ContactFullName.
                If String.IsNullOrEmpty(objContactFull.stitle) Then
                    dr.lastname = objContactFull.title
                    dr.ContactFullName = objContactFull.title
                Else
                    dr.lastname = objContactFull.stitle
                    dr.ContactFullName = objContactFull.stitle
                End If

                ' A contact with no name at all forces showForms, so the user is asked to complete
                ' it unless forcedShowForms is False.
                If String.IsNullOrEmpty(dr.lastname) Then
                    showForms = True
                End If

                Call SplitAddresses(objContactFull, _
                              dr.post_index, _
                              dr.region1, _
                              dr.city, _
                              dr.a_address, _
                              dr.post_index2, _
                              dr.region2, _
                              dr.city2, _
                              dr.a_address2)
                ' The type is fixed to Company here, whatever the analytics data holds.
                ' RepresentativeCreditors takes it from its constructor instead.
                dr.type_id = OBVEVO.Data.DBCommon.GetGuid(OBVEVO.Data.DBCommon.ContactType.Company)
                ' All fields are set before the row joins ds.Contact, so Create receives one
                ' complete new row in ds.
                ds.Contact.AddContactRow(dr)
                ' The record is written before the dialog is shown, because ContactEditForm is
                ' opened with dr.contact_id and works on the stored contact. Cancelling therefore
                ' needs the explicit Delete below; dropping the row alone would leave the contact
                ' in the database.
                OBVEVO.Data.BO.ContactBO.Create(ds, Nothing)

                ' The creation log takes the procedure id from the MainController state.
                ' DirectCast throws InvalidCastException if the base controller instance is not a
                ' MainController.
                ContactController.AddLogsForDataSet(ds, "Создана запись ", DirectCast(OBVEVO.UIBase.AMABaseController.Instance, MainController).AMAState.ManProcId, Nothing)

                'Вопросы могут возникнуть, но делаем общий для всех кодеке =)
                If showForms Then
                    bLockSpouseFolder = showForms
                End If


                ' The dialog appears only when the caller allows it through forcedShowForms and a
                ' claim is flagged. With forcedShowForms False the contact stays saved without
                ' confirmation, even if its name is empty.
                If forcedShowForms AndAlso bLockSpouseFolder Then
                    'Форма выбора папки под кредитора
                    Dim formClSF As New ContactEditForm(True, dr.contact_id, Me.ManProcId, False, False)
                    ' Any result other than OK, including simply closing the window, removes the
                    ' stored contact, logs the removal with the same data set and makes the method
                    ' return Nothing.
                    If formClSF.ShowDialog <> DialogResult.OK Then
                        OBVEVO.Data.BO.ContactBO.Delete(dr.contact_id)

                        ContactController.AddLogsForDataSet(ds, "Удалена запись ", ManProcId, Nothing)

                        dr = Nothing
                    End If
                End If

                Return dr
            End If
        End Function

    End Class


    ''' <summary>
    ''' Creditors listed for assembly representatives. The three constructor values fix the query
    ''' and the contact type given to newly created entries.
    ''' </summary>
    Public Class RepresentativeCreditors
        Inherits LookupFilterBase

        ''' <summary>
        ''' Passed unchanged as the first argument of GetCreditorsForRepresentatives.
        ''' </summary>
        Private m_reditorClaim As Boolean
        ''' <summary>
        ''' Set from the constructor's ManagerProcedureListDataTable parameter and passed as the
        ''' third query argument.
        ''' </summary>
        Private m_AssemblyID As Byte
        ''' <summary>
        ''' Contact type given to every contact this lookup creates. It also selects which name
        ''' check CreateDialogNewObjectOfAnalytics applies.
        ''' </summary>
        Private m_ContactType As OBVEVO.Data.DBCommon.ContactType
        ''' <summary>
        ''' Title and columns match the other creditor lookups. Only the three stored parameters
        ''' make this list differ.
        ''' </summary>
        Public Sub New(ByVal reditorClaim As Boolean, ByVal ManagerProcedureListDataTable As Byte, ByVal contType As OBVEVO.Data.DBCommon.ContactType)
            Me.m_reditorClaim = reditorClaim
            Me.m_AssemblyID = ManagerProcedureListDataTable
            Title = "Кредиторы"
            Me.m_ContactType = contType

            Columns = New OBVEVO.Common.CS.UI.Grids.ColumnInfo() _
                {New OBVEVO.Common.CS.UI.Grids.ColumnInfo("ContactFullName", "Наименование", 100, True, True, OBVEVO.Common.CS.UI.Grids.GridColumnTypes.String, Xceed.Grid.SortDirection.Ascending, 0), _
                New OBVEVO.Common.CS.UI.Grids.ColumnInfo("post_index", String.Empty, 100, True, False, OBVEVO.Common.CS.UI.Grids.GridColumnTypes.String), _
                New OBVEVO.Common.CS.UI.Grids.ColumnInfo("region1", String.Empty, 100, True, False, OBVEVO.Common.CS.UI.Grids.GridColumnTypes.String), _
                New OBVEVO.Common.CS.UI.Grids.ColumnInfo("city", String.Empty, 100, True, False, OBVEVO.Common.CS.UI.Grids.GridColumnTypes.String), _
                New OBVEVO.Common.CS.UI.Grids.ColumnInfo("a_address", String.Empty, 100, True, False, OBVEVO.Common.CS.UI.Grids.GridColumnTypes.String), _
                New OBVEVO.Common.CS.UI.Grids.ColumnInfo("inn", String.Empty, 100, True, False, OBVEVO.Common.CS.UI.Grids.GridColumnTypes.String), _
                New OBVEVO.Common.CS.UI.Grids.ColumnInfo("ogrn", String.Empty, 100, True, False, OBVEVO.Common.CS.UI.Grids.GridColumnTypes.String), _
                New OBVEVO.Common.CS.UI.Grids.ColumnInfo("post_index2", String.Empty, 100, True, False, OBVEVO.Common.CS.UI.Grids.GridColumnTypes.String), _
                New OBVEVO.Common.CS.UI.Grids.ColumnInfo("region2", String.Empty, 100, True, False, OBVEVO.Common.CS.UI.Grids.GridColumnTypes.String), _
                New OBVEVO.Common.CS.UI.Grids.ColumnInfo("city2", String.Empty, 100, True, False, OBVEVO.Common.CS.UI.Grids.GridColumnTypes.String), _
                New OBVEVO.Common.CS.UI.Grids.ColumnInfo("a_address2", String.Empty, 100, True, False, OBVEVO.Common.CS.UI.Grids.GridColumnTypes.String), _
                New OBVEVO.Common.CS.UI.Grids.ColumnInfo("lastname", String.Empty, 100, True, False, OBVEVO.Common.CS.UI.Grids.GridColumnTypes.String), _
                New OBVEVO.Common.CS.UI.Grids.ColumnInfo("firstname", String.Empty, 100, True, False, OBVEVO.Common.CS.UI.Grids.GridColumnTypes.String), _
                New OBVEVO.Common.CS.UI.Grids.ColumnInfo("middlename", String.Empty, 100, True, False, OBVEVO.Common.CS.UI.Grids.GridColumnTypes.String)}

        End Sub
        Public Overrides Function LoadData() As System.Data.DataTable
            LoadContextIds()

            ' m_reditorClaim, ManProcId and m_AssemblyID select the rows, and the whole Contact
            ' table of the result is shown.
            Dim ts As OBVEVO.Data.ContactDS = OBVEVO.Data.BO.AssemblyRepresentativeBO.GetCreditorsForRepresentatives(Me.m_reditorClaim, ManProcId, m_AssemblyID)

            Return ts.Contact
        End Function

        ''' <summary>
        ''' Same create-then-confirm flow as in ContactCreditors, with two differences: the contact
        ''' type comes from m_ContactType, and the name check depends on that type. When
        ''' ResolveContact gives Nothing, the function ends without a Return and so yields Nothing.
        ''' </summary>
        Public Overrides Function CreateDialogNewObjectOfAnalytics(ByVal contact As OBVEVO.Analytics.Serialization.ContactLite, ByVal showForms As Boolean, Optional ByVal forcedShowForms As Boolean = True) As DataRow

            Dim objContactFull As OBVEVO.Analytics.Serialization.ContactFull
            objContactFull = ResolveContact(contact)
            If Not IsNothing(objContactFull) Then
                Dim bLockSpouseFolder As Boolean = False 'Устанавливаем признак нужно ли создавать папку под кредирора для бухгалтера
                'Выполняем добавление в ДатаСет
                Dim ds As New OBVEVO.Data.ContactDS
                Dim dr As OBVEVO.Data.ContactDS.ContactRow
                dr = OBVEVO.Data.BO.ContactBO.NewContactRow(ds)
                dr.email = objContactFull.email
                dr.fax = objContactFull.fax
                dr.fulladdress = objContactFull.address
                dr.inn = objContactFull.inn
                dr.director = objContactFull.fio

                ' Same kpp rule as in ContactCreditors: non-empty values under 7 characters are
                ' cleared, and longer ones are kept.
                If Not String.IsNullOrEmpty(objContactFull.kpp) AndAlso objContactFull.kpp.Length < 7 Then
                    dr.kpp = String.Empty
                Else
                    dr.kpp = objContactFull.kpp
                End If

                dr.ogrn = objContactFull.ogrn
                dr.phone = objContactFull.phone

                Call SplitAddresses(objContactFull, _
                              dr.post_index, _
                              dr.region1, _
                              dr.city, _
                              dr.a_address, _
                              dr.post_index2, _
                              dr.region2, _
                              dr.city2, _
                              dr.a_address2)
                ' type_id is set before the name check, because that check compares it with the
                ' Person, Tax and SelfRegulatoryOrganization guids.
                dr.type_id = OBVEVO.Data.DBCommon.GetGuid(Me.m_ContactType)

                If String.IsNullOrEmpty(objContactFull.stitle) Then
                    dr.lastname = objContactFull.title
                    dr.ContactFullName = objContactFull.title
                Else
                    dr.lastname = objContactFull.stitle
                    dr.ContactFullName = objContactFull.stitle
                End If

                ' For Person, Tax and SelfRegulatoryOrganization types, both lastname and
                ' firstname must be non-empty or showForms is forced. Every other type needs only
                ' lastname.
                If dr.type_id = OBVEVO.Data.DBCommon.GetGuid(OBVEVO.Data.DBCommon.ContactType.Person) OrElse _
                    dr.type_id = OBVEVO.Data.DBCommon.GetGuid(OBVEVO.Data.DBCommon.ContactType.Tax) OrElse _
                     dr.type_id = OBVEVO.Data.DBCommon.GetGuid(OBVEVO.Data.DBCommon.ContactType.SelfRegulatoryOrganization) Then

                    ' For example, a Person contact with lastname filled but firstname empty still
                    ' opens the dialog.
                    If String.IsNullOrEmpty(dr.lastname) OrElse String.IsNullOrEmpty(dr.firstname) Then
                        showForms = True
                    End If
                Else

                    ' For Company and other types, a filled lastname is enough to avoid forcing
                    ' the dialog.
                    If String.IsNullOrEmpty(dr.lastname) Then
                        showForms = True
                    End If

                End If

                ds.Contact.AddContactRow(dr)
                ' Saved before the dialog so that ContactEditForm can open the stored contact by id;
                ' a cancelled dialog deletes it again.
                OBVEVO.Data.BO.ContactBO.Create(ds, Nothing)

                ' The creation log uses the MainController's procedure id, while the removal log
                ' below uses this lookup's ManProcId.
                ContactController.AddLogsForDataSet(ds, "Создана запись ", DirectCast(OBVEVO.UIBase.AMABaseController.Instance, MainController).AMAState.ManProcId, Nothing)
                'Вопросы могут возникнуть, но делаем общий для всех кодеке =)
                If showForms Then
                    bLockSpouseFolder = showForms
                End If


                ' forcedShowForms defaults to True, so callers that omit it get the dialog
                ' whenever showForms ended up True. Passing False keeps the stored contact without
                ' any confirmation.
                If forcedShowForms AndAlso bLockSpouseFolder Then
                    'Форма выбора папки под кредитора
                    Dim formClSF As New ContactEditForm(True, dr.contact_id, Me.ManProcId, False, False)
                    ' Cancelling removes the stored contact and logs the removal, and the method
                    ' then returns Nothing.
                    If formClSF.ShowDialog <> DialogResult.OK Then
                        ' Deleting by contact_id works because Create has already stored the row
                        ' under that id.
                        OBVEVO.Data.BO.ContactBO.Delete(dr.contact_id)

                        ContactController.AddLogsForDataSet(ds, "Удалена запись ", ManProcId, Nothing)
                        dr = Nothing


                    End If
                End If

                Return dr

            End If

        End Function

    End Class

    ''' <summary>
    ''' Representatives registered for the procedure, shown through the name and address columns of
    ''' the AssemblyRepresentative table.
    ''' </summary>
    Public Class ProcedureRepresentatives
        Inherits LookupFilterBase
        Public Sub New()
            Me.Title = "Представители по процедуре"
            Me.Columns = New OBVEVO.Common.CS.UI.Grids.ColumnInfo() _
                {New OBVEVO.Common.CS.UI.Grids.ColumnInfo("name", "Наименование", 100, True, True, OBVEVO.Common.CS.UI.Grids.GridColumnTypes.String, Xceed.Grid.SortDirection.Ascending, 0), _
                New OBVEVO.Common.CS.UI.Grids.ColumnInfo("address", String.Empty, 100, True, False, OBVEVO.Common.CS.UI.Grids.GridColumnTypes.String)}
        End Sub
        Public Overrides Function LoadData() As System.Data.DataTable
            LoadContextIds()
            ' GetForProcedure returns a whole AssemblyRepresentativeDS, but only its
            ' AssemblyRepresentative table is handed to the grid.
            Dim dt As OBVEVO.Data.AssemblyRepresentativeDS = OBVEVO.Data.BO.AssemblyRepresentativeBO.GetForProcedure(ManProcId)
            Return dt.AssemblyRepresentative
        End Function
    End Class


    ''' <summary>
    ''' Participants of the procedure's current assembly, in the same two-column layout as
    ''' ProcedureRepresentatives.
    ''' </summary>
    Public Class CurrentAssemblyParticipants
        Inherits LookupFilterBase
        Public Sub New()
            Me.Title = "Участники текущего собрания"
            Me.Columns = New OBVEVO.Common.CS.UI.Grids.ColumnInfo() _
                {New OBVEVO.Common.CS.UI.Grids.ColumnInfo("name", "Наименование", 100, True, True, OBVEVO.Common.CS.UI.Grids.GridColumnTypes.String, Xceed.Grid.SortDirection.Ascending, 0), _
                New OBVEVO.Common.CS.UI.Grids.ColumnInfo("address", String.Empty, 100, True, False, OBVEVO.Common.CS.UI.Grids.GridColumnTypes.String)}
        End Sub
        Public Overrides Function LoadData() As System.Data.DataTable
            LoadContextIds()
            Dim dr As OBVEVO.Data.AssemblyDS.AssemblyRow = OBVEVO.Data.BO.AssemblyBO.GetCurrentAssemblyWithoutType(Me.ManProcId)
            ' When the procedure has no current assembly, this LoadData returns Nothing instead of
            ' an empty table, so a caller has to allow for a missing table.
            If dr Is Nothing Then
                Return Nothing
            Else
                ' AssemblyAdapter is built from the assembly_id of the found row, and its
                ' Участники member supplies the AssemblyRepresentative table that is returned.
                Dim assembl As New GARTARO.Data.CS.CreditorMeeting.AssemblyAdapter(dr.assembly_id)
                Return assembl.Участники.AssemblyRepresentative
            End If
        End Function
    End Class

End Namespace
