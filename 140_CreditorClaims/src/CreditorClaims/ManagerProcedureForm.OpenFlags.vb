' Handles named requests coming from the procedure's web page: each request name opens a modal
' dialog or lookup and returns its outcome as a JSON string. OnDoWork reads FormArgs.FormName,
' runs the matching branch, which writes ProcedureKey, and then copies ProcedureKey into
' ResultArgs.Data and WorkArgs.Result. Several branches read or change the owner form's state,
' such as _managerId, _deptorId and _generalTab. A cancelled dialog usually yields an empty JSON
' object, or a default model serialized, rather than an error. The file also declares the
' procedure open flags and the edit modes.
#Region " Imports "
Imports System.ComponentModel
Imports OBVEVO.ManagerProcedureSerialization
Imports OBVEVO.WebForms.Interfaces
Imports OBVEVO.WebForms.Model
Imports OBVEVO.Data
Imports OBVEVO.UIBase
Imports OBVEVO.WebForms.Browsers
Imports OBVEVO.Analytics
Imports GARTARO.Data.CS.RegisterInfo.Contollers
Imports GARTARO.Data.CS.Managers.Insurance.Controller
Imports GARTARO.Data.CS.Managers.Insurance.Forms
Imports GARTARO.Data.CS.Managers.Insurance.Models
Imports Newtonsoft.Json
#End Region
Namespace ManagerProcedureForms
Partial Class ManagerProcedureForm
    Inherits Form
    Implements IManagerProcedurePropsExternal
    Implements IManagerProcedureForm
    ''' <summary>
    ''' Flags allows members to be combined bitwise, and None (0) means no flag is set, so a value
    ''' is tested with And against OpenFromFormFedresursMessagePrepare rather than compared for
    ''' equality.
    ''' </summary>
    <Flags>
    Public Enum ProcedureOpenFlags
        None = 0
        ''' <summary>
        ''' Процедура открывается из формы подготовки сообщения (ЕФРСБ)
        ''' </summary>
        OpenFromFormFedresursMessagePrepare = 1
    End Enum

#Region ""
    Partial Friend NotInheritable Class BackgroundWorkArgs

        ''' <summary>
        ''' Runs one request chosen by name and always ends by publishing ProcedureKey through
        ''' ResultArgs and WorkArgs. Branches that neither match nor assign leave ProcedureKey with
        ''' whatever value it already held.
        ''' </summary>
        Friend Sub OnDoWork()
            Dim formName As String = FormArgs.FormName

            ' Names are matched exactly and are case-sensitive. An unknown name runs no branch but
            ' still reaches the publishing lines at the end.
            Select Case formName
                Case "OpenDebtorProps"
                    Try
                        Dim debtorId As Guid = Guid.Empty
                        ' A set OriginalDeptorId takes precedence. Otherwise the procedure id is
                        ' passed to the debtor dialog as its third argument.
                        If Owner.OriginalDeptorId <> Guid.Empty Then
                            debtorId = Owner.OriginalDeptorId
                        Else
                            debtorId = Owner._procedureId
                        End If
                        Dim selectDebtorForm As New DebtorForm(Owner._managerId, Owner._deptorId, debtorId)
                        If selectDebtorForm.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
                            ' After OK, the debtor is re-read by _deptorId rather than by the id
                            ' chosen above, and only its first row is used.
                            Dim deptorData = OBVEVO.Data.BO.DeptorBO.GetById(Owner._deptorId)
                            Dim fullName = deptorData.Deptor(0).fullname
                            Try
                                Dim debtor = New ManProcDebtor() With {
                                     .Title = fullName,
                                     .DebtorId = deptorData.Deptor(0).deptor_id,
                                    .ShortTitle = deptorData.Deptor(0).name
                                    }
                                ProcedureKey = JsonConvert.SerializeObject(debtor)
                            Catch ex As Exception
                                _log.ErrorFormat("Ошибка при получении данных о должнике: {0}", ex)
                                Dim emptyDebtor = New ManProcDebtor()
                                ProcedureKey = JsonConvert.SerializeObject(emptyDebtor)
                            End Try
                        Else
                            Dim debtor = New ManProcDebtor()
                            ProcedureKey = JsonConvert.SerializeObject(debtor)
                        End If
                        ' The analytics event is sent only when nothing above has thrown. Any
                        ' failure in this branch is logged and rethrown wrapped, so the caller
                        ' sees a single exception.
                        GoogleAnalytics.Instance.SendAction("Должник", "Click", "Свойства процедуры")
                    Catch ex As Exception
                        _log.ErrorFormat("Ошибка при открытии свойств должника: {0}", ex)
                        Throw New Exception("Ошибка при открытии свойств должника", ex)
                    End Try
                Case "OpenManagerProps"
                    ' The dialog result is ignored: the manager name is re-read whether the user
                    ' saved or cancelled.
                    Dim managerForm As New FormManagerProps(Owner._managerId, False)
                    managerForm.ShowDialog()
                    Dim managerName = String.Empty
                    ' With an original debtor the name comes from the manager record; otherwise it
                    ' is built from the first ManagerProcedure row, which must exist.
                    If Owner.OriginalDeptorId <> Guid.Empty Then
                        managerName = BO.ManagerBO.GetManagerName(Owner._managerId, False, Nothing, False, Nothing)
                    Else
                        managerName = Owner.GetArbitrationManagerName(Owner._managerProcedureData.ManagerProcedure(0))
                    End If
                    Dim manager = New ManProcManager() With {
                        .Title = managerName,
                        .ContactId = Owner._managerId,
                        .IsIOManager = Owner._managerProcedureData.ManagerProcedure(0).is_iomanager
                        }
                    ProcedureKey = JsonConvert.SerializeObject(manager)
                Case "OpenManagerList"
                    Dim objProp = New Lookup.LookupSettings("Выбор АУ", New Lookup.LookupFilter() {Lookup.LFilters.Managers}, Lookup.TypeLookup.Lookup)
                    Dim findLawyerForm = New Lookup.StandartLookup.FormLookup(objProp)
                    If findLawyerForm.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
                        ' Only an OK with exactly one selected row produces a manager. OK with
                        ' zero or several rows leaves ProcedureKey unchanged.
                        If findLawyerForm.MyState.SelectRows(False).Count = 1 Then
                            Dim personRows = findLawyerForm.MyState.SelectRows(True).Cast(Of ManagerDS.ManagerRow)()
                            ' Overwrites the owner's _managerId, so later requests such as
                            ' OpenManagerProps and the insurance branches work with the newly
                            ' chosen manager.
                            Owner._managerId = personRows.ToList()(0).manager_id
                            Dim manager = New ManProcManager() With {
                                      .Title = Owner.GetFullName(personRows.ToList()(0)),
                                      .ContactId = personRows.ToList()(0).manager_id
                                      }
                            ProcedureKey = JsonConvert.SerializeObject(manager)
                        End If
                    Else
                        Dim manager = New ManProcManager()
                        ProcedureKey = JsonConvert.SerializeObject(manager)
                    End If
                Case "OpenNewsPaperLookup"
                    Dim lookupSettings As New Lookup.LookupSettings("Выбор газеты", New Lookup.LookupFilter() {Lookup.LFilters.ContactsPress}, Lookup.TypeLookup.Lookup)
                    Dim newspaperLookup = New Lookup.StandartLookup.FormLookup(lookupSettings)
                    If newspaperLookup.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
                        Dim personRows = newspaperLookup.MyState.SelectRows(True).Cast(Of ContactDS.ContactRow)()
                        ' The first selected contact is used. Its short name is the title unless
                        ' it is empty, in which case the full name built by GetFullName is used.
                        Dim selectedContact = personRows.ToList()(0)
                        Dim contact = New ManProcContact() With {
                        .Title = If(String.IsNullOrEmpty(selectedContact.shortname), Owner.GetFullName(selectedContact), selectedContact.shortname),
                              .ContactId = personRows.ToList()(0).contact_id
                                           }
                        ProcedureKey = JsonConvert.SerializeObject(contact)
                    Else
                        ' Cancel returns the literal empty object "{}".
                        ProcedureKey = "{}"
                    End If
                Case "OpenMassMediaForm"
                    ' The stored publication is loaded before the form opens, so that it can be
                    ' returned when the form hands back Nothing.
                    Dim publication = MassMediaController.GetModel(Owner._manProcId)
                    Dim baseController = CType(AMABaseController.Instance, MainController)
                    Dim userId As Guid = WorkspaceState.CurrentUser.Id
                    Dim editedPublication = RegisterKommersantController.OpenMassMediaForm(Owner.ManProcId, userId, Nothing, Owner, True)
                    ' No edited result: the stored publication is returned unless its newspaper
                    ' number and publication number are blank or whitespace and its date is
                    ' Date.MinValue, in which case "{}" is returned.
                    If editedPublication Is Nothing Then
                        If String.IsNullOrWhiteSpace(publication.NewspaperNumber) AndAlso String.IsNullOrWhiteSpace(publication.PublicationNumber) AndAlso publication.PublicationDate = Date.MinValue Then
                            ProcedureKey = "{}"
                        Else
                            ProcedureKey = JsonConvert.SerializeObject(publication)
                        End If
                    Else
                        ' The edited result uses IsNullOrEmpty, so a number holding only a space
                        ' counts as filled. For example, " ", "" and MinValue serialize the
                        ' publication here, while the stored-data check above would give "{}". And
                        ' evaluates all three tests, with the same outcome as AndAlso.
                        If editedPublication.PublicationDate = Date.MinValue And
                           String.IsNullOrEmpty(editedPublication.NewspaperNumber) And
                           String.IsNullOrEmpty(editedPublication.PublicationNumber) Then
                            ProcedureKey = "{}"
                        Else
                            ProcedureKey = JsonConvert.SerializeObject(editedPublication)
                        End If
                    End If
                Case "OpenCreditorRegistryHolderLookup"
                    Dim lookupSettings As New Lookup.LookupSettings("Выбор реестродержателя", New Lookup.LookupFilter() {Lookup.LFilters.Contacts}, Lookup.TypeLookup.Lookup)
                    Dim holderLookup = New Lookup.StandartLookup.FormLookup(lookupSettings)
                    Try
                        ' Cancel assigns nothing, so ProcedureKey keeps its earlier value. Only
                        ' exceptions force "{}".
                        If holderLookup.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
                            Dim personRows = holderLookup.MyState.SelectRows(True).Cast(Of ContactDS.ContactRow)()
                            Dim selectedContact = personRows.ToList()(0)
                            Dim holderName = String.Empty
                            ' Person contacts get a title from GetFullName; any other contact type
                            ' uses its lastname column as the title.
                            If selectedContact.type_id = DBCommon.GetGuid(DBCommon.ContactType.Person) Then
                                Dim contact = New ManProcContact() With {
                                  .Title = Owner.GetFullName(selectedContact),
                                  .ContactId = personRows.ToList()(0).contact_id
                                  }
                                ProcedureKey = JsonConvert.SerializeObject(contact)
                            Else
                                Dim contact = New ManProcContact() With {
                                               .Title = personRows.ToList()(0).lastname,
                                                            .ContactId = personRows.ToList()(0).contact_id
                                                            }
                                ProcedureKey = JsonConvert.SerializeObject(contact)
                            End If
                        End If
                    Catch ex As Exception
                        _log.ErrorFormat("Ошибка при выборе реестродержателя: {0}", ex)
                        ProcedureKey = "{}"
                    End Try
                Case "OpenInsuranceList"
                    Dim managerData = BO.ManagerBO.GetById(Owner._managerId)
                    Dim managerRow = managerData.Manager(0)

                    ' The saved insurance JSON and the separate name and number columns are passed
                    ' in so the form opens with the current data.
                    Dim insuranceJson = DBCommon.StringDBValue(managerRow, "insurance_json", DBCommon.DBTypeEnum.String)

                    Dim insuranceForm = New FormInsuranceMain(insuranceJson, DBCommon.StringDBValue(managerRow, "ensurence_name", DBCommon.DBTypeEnum.String), DBCommon.StringDBValue(managerRow, "ensurence_number", DBCommon.DBTypeEnum.String))
                    If insuranceForm.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
                        ' On OK the form's JSON is stored, and the separate name and number
                        ' columns are blanked, so after saving only the JSON holds the insurance.
                        ' The row is then persisted.
                        DBCommon.SetDbValue(managerRow, "insurance_json", CommonInsurance.GetJson(), DBCommon.DBTypeEnum.String)
                        If Not String.IsNullOrEmpty(DBCommon.StringDBValue(managerRow, "ensurence_name", DBCommon.DBTypeEnum.String)) Or Not String.IsNullOrEmpty(DBCommon.StringDBValue(managerRow, "ensurence_number", DBCommon.DBTypeEnum.String)) Then
                            DBCommon.SetDbValue(managerRow, "ensurence_name", String.Empty, DBCommon.DBTypeEnum.String)
                            DBCommon.SetDbValue(managerRow, "ensurence_number", String.Empty, DBCommon.DBTypeEnum.String)
                        End If
                        BO.ManagerBO.Update(managerData)
                    End If

                    ' The manager is reloaded after the possible update, so the returned list
                    ' reflects what was saved. The list is returned whether the dialog was
                    ' accepted or not.
                    Dim insuranceController = New ManagerInsuranceController(BO.ManagerBO.GetById(Owner._managerId))
                    Dim insuranceModel = New Global.App.Interop.ResultHolder(Of IList(Of ManagerInsurance))(insuranceController.GetInsuranceList())
                    ProcedureKey = JsonConvert.SerializeObject(insuranceModel)
                Case "AddNewInsurance"
                    Dim insuranceController = New ManagerInsuranceController(BO.ManagerBO.GetById(Owner._managerId))
                    insuranceController.AddNewInsurance()
                    ' Returns what GetLastInsurance gives right after AddNewInsurance, wrapped in
                    ' a ResultHolder like the list above.
                    Dim lastInsuranceModel = New Global.App.Interop.ResultHolder(Of ManagerInsurance)(insuranceController.GetLastInsurance())
                    ProcedureKey = JsonConvert.SerializeObject(lastInsuranceModel)
                Case "OpenProcedureContinueHistoryForm"
                    ' The current tab content is pulled from the page by script and stored in
                    ' _generalTab before the date dialog opens, so the owner holds the on-screen
                    ' values at that point.
                    Dim tabContent = CStr(BrowserExtension.InvokeScript(Owner.wbMainInfo, "return window.getContentFromTab();"))
                    Owner._generalTab = JsonConvert.DeserializeObject(Of ManProcGeneralTab)(tabContent)

                    Dim procedureEndDate = Owner.EditProcedureContinueDate()
                    ' The date is formatted day.month.year with zero padding, so day 5 of month 3
                    ' gives "05.03." plus the four-digit year. With no value, an empty string is
                    ' serialized as the JSON string "".
                    Dim strDateProcedureEnd = If(procedureEndDate.HasValue, procedureEndDate.Value.ToString("dd.MM.yyyy"), String.Empty)

                    ProcedureKey = JsonConvert.SerializeObject(strDateProcedureEnd)
            End Select
            ' Runs for every request name, including unmatched ones.
            Me.ResultArgs.Data = ProcedureKey
            WorkArgs.Result = Me.ResultArgs
        End Sub
    End Class

#End Region

    ''' <summary>
    ''' Values start at 1 and no member is 0, so an unassigned field of this type holds a value with
    ''' no named mode.
    ''' </summary>
    Private Enum ProcedureEditMode
        NewProcedure = 1
        EditProcedure = 2
        MoveProcedure = 3
    End Enum
End Class
End Namespace
