' Opens a modal dialog picked by a request's form name and returns the dialog's outcome to the
' caller as a JSON string. A BackgroundRequestState must have FormArgs, ResultArgs, WorkArgs and
' Owner set before DoWork runs. DoWork reads, and in some branches writes, private fields of the
' owning ManagerProcedureForm such as _managerId and _generalTab2. It then puts the JSON in
' ResultArgs.Data and hands ResultArgs back through WorkArgs.Result. A cancelled or empty dialog
' usually yields either "{}" or a serialized default model, depending on the branch.
Imports System.ComponentModel
Imports System.Runtime.InteropServices
Imports log4net
Imports Newtonsoft.Json
Imports GARTARO.Data
Imports OBVEVO.Analytics
Imports OBVEVO.BackgroundTasks
Imports OBVEVO.Data
Imports OBVEVO.ManagerProcedureSerialization
Imports OBVEVO.ManagerTask
Imports OBVEVO.UIBase
Imports OBVEVO.WebForms
Imports OBVEVO.WebForms.Browsers
Imports OBVEVO.WebForms.Forms
Imports OBVEVO.WebForms.Interfaces
Imports OBVEVO.WebForms.Model

Namespace ManagerProcedureForms
	Partial Public Class ManagerProcedureForm
		Inherits System.Windows.Forms.Form
		Implements IManagerProcedurePropsExternal
		Implements IManagerProcedureForm

		Partial Friend NotInheritable Class BackgroundRequestState
			''' <summary>
			''' Only FormName is read from these arguments, and it chooses the branch in DoWork.
			''' </summary>
			Public FormArgs As BwFormArgs
			''' <summary>
			''' Branches that assign nothing leave this field with whatever value it held before
			''' DoWork. This happens for an unknown form name, a cancelled registry-holder lookup, a
			''' manager lookup without exactly one selected row, and a null procedure status.
			''' </summary>
			Public DataJson As String
			Public ResultArgs As BwFormArgs
			Public WorkArgs As DoWorkEventArgs
			Public Owner As ManagerProcedureForm

			Friend Sub DoWork()
				Dim unId As Guid
				Dim managerName As String
				Dim formName = FormArgs.FormName

				' Branches that throw skip the two result assignments at the end, so
				' WorkArgs.Result is not set by this call.
				Select Case formName
					Case "OpenDebtorProps"
						Try
							unId = Guid.Empty
							' The previous procedure type id is preferred when it is set;
							' otherwise the current type id is passed to the debtor dialog.
							If Owner._previousProcedureTypeId <> Guid.Empty Then
								unId = Owner._previousProcedureTypeId
							Else
								unId = Owner._procedureTypeId
							End If
							Dim debtorForm As New DebtorForm(Owner._managerId, Owner._deptorId, unId)
							If debtorForm.ShowDialog() = DialogResult.OK Then
								Dim debtorDs As DeptorDS
								' After OK, the debtor is re-read by id, and the JSON is built
								' from the first returned row.
								debtorDs = BO.DeptorBO.GetById(Owner._deptorId)
								Dim debtorFullname As String = debtorDs.Deptor(0).fullname
								Try
									Dim debtor As New ManProcDebtor() With {
										.Title = debtorFullname,
										.DebtorId = debtorDs.Deptor(0).deptor_id,
										.ShortTitle = debtorDs.Deptor(0).name
									}
									DataJson = JsonConvert.SerializeObject(debtor)
								Catch ex As Exception
									_log.ErrorFormat("Ошибка при получении данных о должнике: {0}", ex)
									Dim debtor As New ManProcDebtor()
									DataJson = JsonConvert.SerializeObject(debtor)
								End Try
							Else
								Dim debtor As New ManProcDebtor()
								DataJson = JsonConvert.SerializeObject(debtor)
							End If
							' The analytics action is sent after both OK and cancel, but not when
							' the dialog or the reload threw.
							GoogleAnalytics.Instance().SendAction("Должник", "Click", "Свойства процедуры")
						Catch ex As Exception
							_log.ErrorFormat("Ошибка при открытии свойств должника: {0}", ex)
							' Outer failures are logged and rethrown wrapped, so the result
							' assignments below never run for them.
							Throw New Exception("Ошибка при открытии свойств должника", ex)
						End Try
						Exit Select

					Case "OpenManagerProps"
						Dim managerForm As New FormManagerProps(Owner._managerId)
						' The dialog result is ignored, and the manager model is rebuilt either
						' way.
						managerForm.ShowDialog()

						managerName = String.Empty
						' With a previous procedure type, the name comes from ManagerBO by id;
						' otherwise it is derived from the first ManagerProcedure row. IsIOManager
						' is always read from that first row.
						If Owner._previousProcedureTypeId <> Guid.Empty Then
							managerName = BO.ManagerBO.GetManagerName(Owner._managerId, False)
						Else
							managerName = Owner.GetArbitrationManagerName(Owner._procedureDataSet.ManagerProcedure(0))
						End If
						Dim manager As New ManProcManager() With {.Title = managerName, .ContactId = Owner._managerId, .IsIOManager = Owner._procedureDataSet.ManagerProcedure(0).is_iomanager}
						DataJson = JsonConvert.SerializeObject(manager)
						Exit Select

					Case "OpenManagerList"
						Dim settings = New Lookup.LookupSettings("Выбор АУ", New Lookup.LookupFilter() {Lookup.LFilters.Managers}, Lookup.TypeLookup.Lookup)
						Dim lookupForm = New Lookup.StandartLookup.FormLookup(settings)
						If lookupForm.ShowDialog() = DialogResult.OK Then
							' Exactly one selected row is required. Setting Owner._managerId here
							' changes which manager later requests such as OpenInsuranceList work
							' on.
							If lookupForm.MyState.SelectRows(True).Count = 1 Then
								Dim rows As IEnumerable(Of ManagerDS.ManagerRow) = lookupForm.MyState.SelectRows(True).Cast(Of ManagerDS.ManagerRow)()
								Owner._managerId = rows.ToList()(0).manager_id
								Dim manager As New ManProcManager() With {.Title = Owner.GetFullName(rows.ToList()(0)), .ContactId = rows.ToList()(0).manager_id}
								DataJson = JsonConvert.SerializeObject(manager)
							End If
						Else
							' On cancel this branch returns a default ManProcManager rather than
							' "{}".
							Dim manager As New ManProcManager()
							DataJson = JsonConvert.SerializeObject(manager)
						End If
						Exit Select

					Case "OpenNewsPaperLookup"
						Dim settings = New Lookup.LookupSettings("Выбор газеты", New Lookup.LookupFilter() {Lookup.LFilters.ContactsPress}, Lookup.TypeLookup.Lookup)
						Dim lookupForm = New Lookup.StandartLookup.FormLookup(settings)
						If lookupForm.ShowDialog() = DialogResult.OK Then
							Dim rows As IEnumerable(Of ContactDS.ContactRow) = lookupForm.MyState.SelectRows(True).Cast(Of ContactDS.ContactRow)()
							Dim row = rows.ToList()(0)
							Dim contact As New ManProcContact() With {
								.Title = If(String.IsNullOrEmpty(row.shortname), Owner.GetFullName(row), row.shortname),
								.ContactId = rows.ToList()(0).contact_id
							} 'shortname
							DataJson = JsonConvert.SerializeObject(contact)
						Else
							DataJson = "{}"
						End If
						Exit Select

					Case "OpenMassMediaForm"
						' The stored model is loaded before the dialog opens so it can be returned
						' when the dialog yields Nothing.
						Dim model As CS.RegisterInfo.Models.MassMediaPublicationModel = CS.RegisterInfo.Contollers.MassMediaController.GetModel(Owner._manProcId)
						Dim dialogNewProcedureController As MainController = CType(AMABaseController.Instance, MainController)
						Dim newProcedureId = WorkspaceState.CurrentUser.Id
						Dim result As CS.RegisterInfo.Models.MassMediaPublicationModel =
										CS.RegisterInfo.Contollers.RegisterKommersantController.OpenMassMediaForm(Owner.ManProcId, newProcedureId, Nothing, Owner)
						If result Is Nothing Then
							' For example, an empty newspaper number, an empty publication number
							' and an unset date together give "{}"; any one filled field
							' serializes the whole model.
							If String.IsNullOrWhiteSpace(model.NewspaperNumber) AndAlso String.IsNullOrWhiteSpace(model.PublicationNumber) AndAlso model.PublicationDate = Nothing Then
								DataJson = "{}"
							Else
								DataJson = JsonConvert.SerializeObject(model)
							End If
						Else
							If result.PublicationDate = Nothing And String.IsNullOrEmpty(result.NewspaperNumber) And String.IsNullOrEmpty(result.PublicationNumber) Then
								DataJson = "{}"
							Else
								DataJson = JsonConvert.SerializeObject(result)
							End If
						End If
						Exit Select

					Case "OpenCreditorRegistryHolderLookup"
						Dim settings = New Lookup.LookupSettings("Выбор реестродержателя", New Lookup.LookupFilter() {Lookup.LFilters.Contacts}, Lookup.TypeLookup.Lookup)
						Dim lookupForm = New Lookup.StandartLookup.FormLookup(settings)
						Try
							If lookupForm.ShowDialog() = DialogResult.OK Then
								Dim rows As IEnumerable(Of ContactDS.ContactRow) = lookupForm.MyState.SelectRows(True).Cast(Of ContactDS.ContactRow)()
								Dim row = rows.ToList()(0)
								' Company contacts are titled by full name, and every other
								' contact type is titled by last name only.
								If row.type_id = DBCommon.GetGuid(DBCommon.ContactType.Company) Then
									Dim contact As New ManProcContact() With {.Title = Owner.GetFullName(row), .ContactId = rows.ToList()(0).contact_id}
									DataJson = JsonConvert.SerializeObject(contact)

								Else
									Dim contact As New ManProcContact() With {.Title = rows.ToList()(0).lastname, .ContactId = rows.ToList()(0).contact_id}
									DataJson = JsonConvert.SerializeObject(contact)
								End If
							End If
						Catch ex As Exception
							_log.ErrorFormat("Ошибка при выборе реестродержателя: {0}", ex)
							DataJson = "{}"
						End Try
						Exit Select

					Case "OpenInsuranceList"
						Dim managerDs = BO.ManagerBO.GetById(Owner._managerId)
						Dim managerRow = managerDs.Manager(0)
						' The current insurance JSON and the two ensurence_* columns seed the
						' insurance dialog.
						Dim insuranceJson = DBCommon.StringDBValue(managerRow, "insurance_json")

						Dim formInsuranceMain As CS.Managers.Insurance.Forms.FormInsuranceMain =
							New CS.Managers.Insurance.Forms.FormInsuranceMain(insuranceJson,
																			  DBCommon.StringDBValue(managerRow,
																									 "ensurence_name"),
																			  DBCommon.StringDBValue(managerRow, "ensurence_number"))
						If formInsuranceMain.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
							' On OK, the JSON from CommonInsurance.GetJson is stored, both
							' ensurence_* columns are emptied if either held text, and the row is
							' saved.
							DBCommon.SetDbValue(managerRow, "insurance_json", CS.Managers.Insurance.Models.CommonInsurance.GetJson())

							If (Not String.IsNullOrEmpty(DBCommon.StringDBValue(managerRow, "ensurence_name"))) Or (Not String.IsNullOrEmpty(DBCommon.StringDBValue(managerRow, "ensurence_number"))) Then
								DBCommon.SetDbValue(managerRow, "ensurence_name", String.Empty)
								DBCommon.SetDbValue(managerRow, "ensurence_number", String.Empty)
							End If
							BO.ManagerBO.Update(managerDs)
						End If
						' The manager is reloaded, so the returned list reflects the saved row
						' whether or not the dialog was confirmed.
						Dim controller As New CS.Managers.Insurance.Controller.ManagerInsuranceController(BO.ManagerBO.GetById(Owner._managerId))
						DataJson = JsonConvert.SerializeObject(New App.Interop.ResultHolder(Of IList(Of CS.Managers.Insurance.Models.ManagerInsurance))(controller.GetInsuranceList()))
						Exit Select

					Case "AddNewInsurance"
						' The manager is loaded by Owner._managerId, and the reply wraps only the
						' insurance that GetLastInsurance returns after the add.
						Dim controller As New CS.Managers.Insurance.Controller.ManagerInsuranceController(BO.ManagerBO.GetById(Owner._managerId))
						controller.AddNewInsurance()
						DataJson = JsonConvert.SerializeObject(New App.Interop.ResultHolder(Of CS.Managers.Insurance.Models.ManagerInsurance)(controller.GetLastInsurance()))
						Exit Select

					Case "OpenProcedureContinueHistoryForm"
						' The current tab content is read through a page script and stored on
						' Owner before EditContinueHistory runs.
						Dim tabContent As String = CStr(BrowserExtension.InvokeScript(Owner.wbMainInfo, "return window.getContentFromTab();"))
						Owner._generalTab2 = JsonConvert.DeserializeObject(Of ManProcGeneralTab)(tabContent)
						Dim continueDate As Date? = Owner.EditContinueHistory()
						' No chosen date becomes an empty string; either way the reply is a JSON
						' string literal formatted as dd.MM.yyyy.
						Dim dateText As String = If(continueDate.HasValue, continueDate.Value.ToString("dd.MM.yyyy"), String.Empty)
						DataJson = JsonConvert.SerializeObject(dateText)
					Case "OpenProcedureStatusForm"
						Dim finishStatus As OBVEVO.Domain.ManagerProcedure.ProcedureFinishStatus? = Owner.EditProcedureStatus()
						If finishStatus IsNot Nothing Then DataJson = JsonConvert.SerializeObject(finishStatus)
				End Select
				' This runs for every branch that does not throw, copying DataJson even when the
				' branch left it unassigned.
				ResultArgs.Data = DataJson
				WorkArgs.Result = ResultArgs
			End Sub
		End Class

		''' <summary>
		''' As a Flags enum, its values are meant to be combined bitwise, with None = 0 meaning no
		''' flag is set.
		''' </summary>
		<Flags()>
		Public Enum FormOpenFlags
			None = 0
			'Вызвано из формы подготовки сообщения в фединфо
			OpenFromFormFedresursMessagePrepare = 1
		End Enum

		Private Enum ProcedureMode
			NewProcedure = 1
			EditProcedure = 2
			MoveProcedure = 3
		End Enum
	End Class
End Namespace
