' Hosts a browser page that edits the recipient list of a manager procedure and exposes this form
' to the page script as its external object. The page pulls its search settings and recipients
' JSON from a RecipientsBuilder. It finishes through OkForm, which stores the chosen recipients
' for GetRecipientList, or through CancelForm. A request to pick or edit a contact returns a fresh
' callback id at once. A BackgroundWorker then runs the desktop dialog on the form's thread, turns
' the chosen contact into JSON, and on completion passes the id and that JSON to the page's
' window.externalObj.success function.
Imports GARTARO.Data
Imports Newtonsoft.Json
Imports OBVEVO.Common
Imports Newtonsoft.Json.Linq
Imports System.ComponentModel
Imports log4net
Imports OBVEVO.Common.Settings
Imports OBVEVO.Data
Imports GARTARO.Data.CS.RegulationContacts.BO
Imports OBVEVO.WebForms.Browsers

Namespace ManagerProcedureForms
''' <summary>
''' COM visibility lets the page script call this form's public members once the form is set as the
''' browser's scripting object.
''' </summary>
<System.Runtime.InteropServices.ComVisibleAttribute(True)>
Public Class RecipientsForm
    Implements OBVEVO.WebForms.Interfaces.IRecipientsExternal

    ''' <summary>
    ''' Built once per form from the manager procedure id; it supplies the JSON the page loads for
    ''' search settings and for the current recipients.
    ''' </summary>
    Private ReadOnly amonVmodel As RecipientsBuilder
    Public _recipientsText As String

    ''' <summary>
    ''' Stays Nothing until OkForm succeeds and remains Nothing when the form is cancelled, so
    ''' GetRecipientList then returns an empty string.
    ''' </summary>
    Public _selectedRecipients() As OBVEVO.RecipientsSerialization.RecipientsModel
    Private ReadOnly log As ILog = LogManager.GetLogger(GetType(RecipientsForm))
    Private ReadOnly _regulationContactsBO As RegulationContactsBO

    Sub New(managerProcedureId As Guid)

        ' Этот вызов является обязательным для конструктора.
        InitializeComponent()
        Dim licenseId As String = LicenseManager2.CurrentLicense.license_id
        ' Bound to the shared DB connection, the analytics setting and the current license id; it
        ' is used only by GetKO.
        _regulationContactsBO = New RegulationContactsBO(OBVEVO.Data.DB.g_Connection, Settings.Instance.ALinkAnalytics, licenseId)

        ' Добавьте все инициализирующие действия после вызова InitializeComponent().
        amonVmodel = New RecipientsBuilder(managerProcedureId)
        ' The scripting object is set before navigation so the page can call back into the form as
        ' soon as its script runs.
        Me.Browser.ObjectForScripting = Me
        Browser.Navigate(OBVEVO.WebForms.Helpers.PathHelper.RecipientsPropsIndex)
    End Sub

    Public Function GetSearchOptions() As String Implements OBVEVO.WebForms.Interfaces.IRecipientsExternal.GetSearchOptions
        ' Passes the builder's search settings JSON through unchanged.
        Return amonVmodel.GetSearchSettingsJson()
    End Function

    Public Function GetRecipientList() As String Implements OBVEVO.WebForms.Interfaces.IRecipientsExternal.GetRecipientList
        Dim recipientsJson As String
        ' OkForm given the JSON text null deserializes to Nothing, so that case also yields an
        ' empty string rather than a serialized null.
        If Not IsNothing(_selectedRecipients) Then

            recipientsJson = JsonConvert.SerializeObject(_selectedRecipients)
        Else
            recipientsJson = String.Empty
        End If
        Return recipientsJson
    End Function

    ''' <summary>
    ''' Each call creates a new worker and overwrites the field, so overlapping requests each run on
    ''' their own worker, and completion detaches them one at a time.
    ''' </summary>
    Private Sub RunDesctopFormBeginInvoke(args As OBVEVO.WebForms.Model.BwFormArgs)

        _backgroundWorker = New ComponentModel.BackgroundWorker
        AddHandler _backgroundWorker.DoWork, AddressOf RunDesctopForm

        AddHandler _backgroundWorker.RunWorkerCompleted, AddressOf RunDesctopFormCompleted
        _backgroundWorker.RunWorkerAsync(args)

    End Sub

    ''' <summary>
    ''' Runs on the worker thread but does all its dialog work inside Me.Invoke, which blocks this
    ''' thread until the delegate finishes on the form's thread, so e.Result is set before the
    ''' worker completes. The reply keeps the request's callback id, form name and operation and
    ''' replaces only Data.
    ''' </summary>
    Private Sub RunDesctopForm(sender As Object, e As DoWorkEventArgs)
        Dim formArgs = CType(e.Argument, OBVEVO.WebForms.Model.BwFormArgs)
        Dim Data = New OBVEVO.WebForms.Model.BwFormArgs(formArgs.CallbackId, formArgs.FormName, formArgs.FormOperation, String.Empty)
        Dim contactJson = String.Empty
        Try
            Me.Invoke(Sub()
                          Select Case formArgs.FormName
                              Case "OpenContactForm"

                                  ' Lookup over all contacts; only an OK result with a selected
                                  ' row yields JSON, otherwise contactJson stays empty.
                                  Dim lookupForm = New OBVEVO.UIBase.Lookup.StandartLookup.FormLookup(New OBVEVO.UIBase.Lookup.LookupSettings("Все контрагенты", {OBVEVO.UIBase.Lookup.LFilters.Contacts}))
                                  If lookupForm.ShowDialog() = DialogResult.OK AndAlso lookupForm.MyState.SelectItem IsNot Nothing Then
                                      Dim sAddress As String = String.Empty
                                      Dim shortname As String = String.Empty
                                      Dim labelInfo As String = String.Empty
                                      shortname = lookupForm.MyState.SelectItem("ContactFullName")
                                      ' DBNull columns are turned into empty strings before the
                                      ' title and address are built from them.
                                      labelInfo = CType(IIf(IsDBNull(lookupForm.MyState.SelectItem("shortname")), String.Empty, lookupForm.MyState.SelectItem("shortname")), String)
                                      Dim index = CType(IIf(IsDBNull(lookupForm.MyState.SelectItem("post_index")), String.Empty, lookupForm.MyState.SelectItem("post_index")), String)
                                      Dim region As String = CType(IIf(IsDBNull(lookupForm.MyState.SelectItem("a_address")), String.Empty, lookupForm.MyState.SelectItem("a_address")), String)
                                      Dim district As String = CType(IIf(IsDBNull(lookupForm.MyState.SelectItem("region1")), String.Empty, lookupForm.MyState.SelectItem("region1")), String)
                                      Dim city As String = CType(IIf(IsDBNull(lookupForm.MyState.SelectItem("city")), String.Empty, lookupForm.MyState.SelectItem("city")), String)


                                      ' A missing contact_id gives Guid.Empty, which is still
                                      ' serialized as the ContactId.
                                      Dim ContactId As Guid = CType(IIf(IsDBNull(lookupForm.MyState.SelectItem("contact_id")), Guid.Empty, lookupForm.MyState.SelectItem("contact_id")), Guid)
                                      sAddress = StringUtils.Address(index, district, city, region, StringUtils.AddressForm.STRING_ONE_LINE)
                                      ' Title prefers the shortname column: a shortname of Alpha
                                      ' gives the Title Alpha, and an empty one falls back to
                                      ' ContactFullName.
                                      contactJson = JsonConvert.SerializeObject(New OBVEVO.RecipientsSerialization.RecipientContactModel() With _
                                                                       {
                                                                           .Title = CType(IIf(labelInfo <> String.Empty, labelInfo, shortname), String),
                                                                           .Address = sAddress,
                                                                           .ContactId = ContactId.ToString
                                                                       })

                                  End If
                              Case "OpenContactProps"
                                  ' Data carries the contact id string the page passed to
                                  ' OpenContactProps; a parse result of Guid.Empty is treated as
                                  ' no record and triggers the alert below.
                                  Dim contactId As Guid = Util.ParseGuid(formArgs.Data)
                                  If contactId <> Guid.Empty Then
                                      Dim frm As New ContactEditForm(contactId)
                                      If frm.ShowDialog(Me) = DialogResult.OK Then
                                          ' The contact is read again after the edit dialog closes
                                          ' with OK, so the JSON carries the saved values; only
                                          ' the first row of the result is used.
                                          Dim row = BO.ContactBO.GetById(contactId, Nothing, Nothing).Contact(0)
                                          Dim shortname As String = CType(IIf(Not row.IsContactFullNameNull(), row.ContactFullName, String.Empty), String)

                                          Dim labelInfo As String = CType(IIf(Not row.IsshortnameNull(), row.shortname, String.Empty), String)
                                          Dim index = CType(IIf(Not row.Ispost_indexNull(), row.post_index, String.Empty), String)
                                          Dim region As String = CType(IIf(Not row.Isa_addressNull(), row.a_address, String.Empty), String)
                                          Dim district As String = CType(IIf(Not row.Isregion1Null(), row.region1, String.Empty), String)
                                          Dim city As String = CType(IIf(Not row.IscityNull(), row.city, String.Empty), String)
                                          Dim address = StringUtils.Address(index, district, city, region, StringUtils.AddressForm.STRING_ONE_LINE)
                                          ' ContactId echoes the string the page sent, not the
                                          ' parsed Guid.
                                          contactJson = JsonConvert.SerializeObject(New OBVEVO.RecipientsSerialization.RecipientContactModel() With _
                                                                           {
                                                                               .Title = CType(IIf(labelInfo <> String.Empty, labelInfo, shortname), String),
                                                                               .Address = address,
                                                                               .ContactId = formArgs.Data
                                                                           })
                                      End If
                                  Else
                                      Alert.Info(Me, "Выбранная запись не найдена в таблице контрагентов.")

                                  End If

                                  Exit Select
                          End Select
                          ' If the FormName is unknown or the dialog is cancelled, contactJson stays empty,
                          ' and the page gets an empty string.
                          Data.Data = contactJson
                          e.Result = Data
                      End Sub)
        Catch ex As Exception

            ' An exception thrown inside the Invoke delegate surfaces here, and the page then
            ' receives the literal text error in place of contact JSON under the same callback id.
            Data.Data = "error"
            e.Result = Data

            log.Error("Произошла ошибка выполнении фоновой операции", ex)
        End Try
    End Sub

    Private Sub RunDesctopFormCompleted(sender As Object, e As RunWorkerCompletedEventArgs)

        Try
            Dim resultData As OBVEVO.WebForms.Model.BwFormArgs = CType(e.Result, OBVEVO.WebForms.Model.BwFormArgs)
            ' The script callback is skipped when the browser has no window handle, so a finished
            ' request makes no call into a browser window that does not exist.
            If Browser.IsHandleCreated Then
                Browser.InvokeScript("window.externalObj.success", New Object() {resultData.CallbackId, resultData.Data})
            End If
        Catch ex As Exception
            log.Error("Произошла ошибка при завершении фоновой операции", ex)
        End Try
        ' The handlers are detached from the finished worker, and the field cleared if it still
        ' holds that worker, so the finished worker is not kept alive by this form.
        Dim finished = CType(sender, BackgroundWorker)
        RemoveHandler finished.DoWork, AddressOf RunDesctopForm
        RemoveHandler finished.RunWorkerCompleted, AddressOf RunDesctopFormCompleted
        If _backgroundWorker Is finished Then _backgroundWorker = Nothing

    End Sub


    ''' <summary>
    ''' Passes the builder's recipients JSON through unchanged for the page's initial content.
    ''' </summary>
    Public Function GetContentModel() As String Implements OBVEVO.WebForms.Interfaces.IRecipientsExternal.GetContentModel
        Return amonVmodel.GetRecipientsJson()
    End Function

    Public Function OpenContactProps(contact_id As String) As String Implements OBVEVO.WebForms.Interfaces.IRecipientsExternal.OpenContactProps
        ' The id is returned to the page at once while the dialog runs later; the page matches the
        ' later success call by this id.
        Dim mcUuid As Guid = Guid.NewGuid()
        RunDesctopFormBeginInvoke(New OBVEVO.WebForms.Model.BwFormArgs(mcUuid, "OpenContactProps", String.Empty, contact_id))
        Return mcUuid.ToString
    End Function

    Public Function OpenContactForm() As String Implements OBVEVO.WebForms.Interfaces.IRecipientsExternal.OpenContactForm
        Dim mcUuid As Guid = Guid.NewGuid()
        RunDesctopFormBeginInvoke(New OBVEVO.WebForms.Model.BwFormArgs(mcUuid, "OpenContactForm", String.Empty, String.Empty))
        Return mcUuid.ToString
    End Function

    Public Sub CancelForm() Implements OBVEVO.WebForms.Interfaces.IRecipientsExternal.CancelForm
        ' Closes without touching _selectedRecipients, so GetRecipientList keeps returning an
        ' empty string.
        Me.DialogResult = DialogResult.Cancel
        Me.Close()
    End Sub

    Public Sub OkForm(recipientsJson As String) Implements OBVEVO.WebForms.Interfaces.IRecipientsExternal.OkForm
        ' Invalid JSON throws here before DialogResult is set, which leaves the form open; a
        ' parsed array becomes what GetRecipientList serializes.
        Dim recipients As OBVEVO.RecipientsSerialization.RecipientsModel() = JsonConvert.DeserializeObject(Of OBVEVO.RecipientsSerialization.RecipientsModel())(recipientsJson)
        Me._selectedRecipients = recipients
        Me.DialogResult = DialogResult.OK
        Me.Close()
    End Sub

    ''' <summary>
    ''' Holds only the most recently started worker, and is cleared in RunDesctopFormCompleted when
    ''' that worker finishes.
    ''' </summary>
    Private _backgroundWorker As BackgroundWorker

    Public Function GetKO(debtor As String) As String Implements OBVEVO.WebForms.Interfaces.IRecipientsExternal.GetKO
        ' Forwards the debtor string unchanged to the regulation contacts BO and returns its
        ' string result to the page.
        Return _regulationContactsBO.GetRegulationContactFromMimelio(debtor)
    End Function
End Class
End Namespace
