' Hosts a browser page whose script calls back into this form as its scripting object, and every
' value crossing that boundary is a string, mostly JSON. The page pulls search settings and the
' recipients model from a builder bound to one regulation id. Contact picking and editing return a
' fresh callback id at once, then run on a BackgroundWorker that marshals the modal dialogs back
' to the UI thread. The completion handler passes the result to the page's
' window.externalObj.success along with that id. OkForm stores the page's recipients and closes
' with OK, after which GetRecipientList exposes them again as JSON.
Imports log4net
Imports Newtonsoft.Json
Imports OBVEVO
Imports OBVEVO.Common
Imports OBVEVO.Data
Imports OBVEVO.Data.BO
Imports OBVEVO.WebForms.Browsers
Imports OBVEVO.RecipientsSerialization
Imports OBVEVO.UIBase.Lookup
Imports GARTARO.Data.CS.RegulationContacts.BO

Namespace CreditorClaims
''' <summary>
''' The object assigned to Browser.ObjectForScripting must be COM-visible, or page script cannot
''' reach the public methods below.
''' </summary>
<System.Runtime.InteropServices.ComVisible(True)> _
Public Class RecipientsForm
    Implements WebForms.Interfaces.IRecipientsExternal

    ''' <summary>
    ''' Created once in the constructor from the regulation id, and read by GetSearchOptions and
    ''' GetContentModel.
    ''' </summary>
    Private ReadOnly _builder As RecipientsBuilder
    Public RecipientListText As String
    ''' <summary>
    ''' Assigned only in OkForm, so it stays Nothing until the page confirms and GetRecipientList
    ''' returns an empty string until then.
    ''' </summary>
    Public _recipients As OBVEVO.RecipientsSerialization.RecipientsModel()

    Private ReadOnly _log As ILog = LogManager.GetLogger(GetType(RecipientsForm))

    Private ReadOnly _contactsBO As RegulationContactsBO
    ''' <summary>
    ''' Replaced on every RunBackgroundOperation call, so with overlapping operations it refers only
    ''' to the most recent worker.
    ''' </summary>
    Private _worker As System.ComponentModel.BackgroundWorker

    Public Sub New(ByVal regulationId As Guid)
        InitializeComponent()
        Dim analyticsId = LicenseManager2.CurrentLicense.license_id
        _contactsBO = New RegulationContactsBO(DB.g_Connection, Settings.Instance.ALinkAnalytics, analyticsId)
        _builder = New RecipientsBuilder(regulationId)
        ' The scripting object is set before Navigate so the page can call back into this form as
        ' soon as it loads.
        Browser.ObjectForScripting = Me
        Browser.Navigate(WebForms.Helpers.PathHelper.RecipientsPropsIndex)
    End Sub

    Public Function GetSearchOptions() As String Implements WebForms.Interfaces.IRecipientsExternal.GetSearchOptions
        Return _builder.BuildSearchSettingsJson()
    End Function

    ''' <summary>
    ''' Returns an empty string, not the JSON text null, when nothing has been confirmed.
    ''' </summary>
    Public Function GetRecipientList() As String Implements WebForms.Interfaces.IRecipientsExternal.GetRecipientList
        If Not IsNothing(_recipients) Then
            Return JsonConvert.SerializeObject(_recipients)
        End If
        Return String.Empty
    End Function

    ''' <summary>
    ''' A new worker per request means each dialog request has its own worker and completion, tied
    ''' to the page by the callback id inside formArgs.
    ''' </summary>
    Private Sub RunBackgroundOperation(ByVal formArgs As WebForms.Model.BwFormArgs)
        _worker = New System.ComponentModel.BackgroundWorker()

        AddHandler _worker.DoWork, AddressOf OnDoWork
        AddHandler _worker.RunWorkerCompleted, AddressOf OnRunWorkerCompleted
        _worker.RunWorkerAsync(formArgs)
    End Sub

    ''' <summary>
    ''' DoWork runs off the UI thread, but the lookup and edit dialogs need it, so the whole body
    ''' goes through Invoke, which blocks this worker until the dialog closes. The response copies
    ''' the callback id, form name and operation, and its Data stays empty when the user cancels.
    ''' </summary>
    Private Sub OnDoWork(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs)
        Dim args = CType(e.Argument, WebForms.Model.BwFormArgs)
        Dim response = New WebForms.Model.BwFormArgs(args.CallbackId, args.FormName, args.FormOperation, String.Empty)
        Dim resultJson As String = String.Empty

        ' An exception thrown inside the invoked delegate comes back out of Invoke and reaches
        ' this Catch, which reports the text error instead of JSON.
        Try
            Invoke(New ManagerSearchBridge.VoidCallback(
                Sub()
                    ' A form name matching neither case leaves resultJson empty.
                    Select Case args.FormName
                        Case "OpenContactForm"
                            Dim lookupForm As New StandartLookup.FormLookup(New LookupSettings("Все контрагенты", New LookupFilter() {LFilters.Contacts}, TypeLookup.Lookup))
                            ' Only OK with a selected row yields a result, and any other outcome
                            ' returns empty Data.
                            If lookupForm.ShowDialog() = System.Windows.Forms.DialogResult.OK AndAlso lookupForm.MyState.SelectItem IsNot Nothing Then
                                Dim fullName As String = String.Empty
                                Dim fullAddress As String = String.Empty
                                Dim shortName As String = String.Empty
                                fullName = CStr(lookupForm.MyState.SelectItem("ContactFullName"))
                                ' DBNull columns become empty strings so the address and title are
                                ' built from plain strings.
                                shortName = CStr(IIf(IsDBNull(lookupForm.MyState.SelectItem("shortname")), String.Empty, lookupForm.MyState.SelectItem("shortname")))
                                Dim street As String = String.Empty
                                Dim region As String = String.Empty
                                Dim city As String = String.Empty
                                Dim postIndex As String = CStr(IIf(IsDBNull(lookupForm.MyState.SelectItem("post_index")), String.Empty, lookupForm.MyState.SelectItem("post_index")))
                                street = CStr(IIf(IsDBNull(lookupForm.MyState.SelectItem("a_address")), String.Empty, lookupForm.MyState.SelectItem("a_address")))
                                region = CStr(IIf(IsDBNull(lookupForm.MyState.SelectItem("region1")), String.Empty, lookupForm.MyState.SelectItem("region1")))
                                city = CStr(IIf(IsDBNull(lookupForm.MyState.SelectItem("city")), String.Empty, lookupForm.MyState.SelectItem("city")))
                                ' A missing contact_id becomes Guid.Empty rather than failing the
                                ' cast.
                                Dim contactId As Guid = CType(IIf(IsDBNull(lookupForm.MyState.SelectItem("contact_id")), Guid.Empty, lookupForm.MyState.SelectItem("contact_id")), Guid)
                                fullAddress = StringUtils.Address(postIndex, region, city, street, StringUtils.AddressForm.Full)
                                ' The title prefers the short name: with shortName empty and
                                ' fullName set, Title is fullName.
                                resultJson = JsonConvert.SerializeObject(New RecipientContactModel() With {.Title = CStr(IIf(shortName <> String.Empty, shortName, fullName)), .Address = fullAddress, .ContactId = contactId.ToString()})
                            End If
                        Case "OpenContactProps"
                            ' If the page sends text that parses to Guid.Empty, no dialog opens
                            ' and the user gets an alert instead.
                            Dim contactId As Guid = Util.ParseGuid(args.Data)
                            If contactId <> Guid.Empty Then
                                Dim editForm As New ContactEditForm(contactId)
                                If editForm.ShowDialog(Me) = System.Windows.Forms.DialogResult.OK Then
                                    ' The row is reloaded after the edit dialog closes, so the
                                    ' returned title and address reflect the saved changes.
                                    Dim row As ContactDS.ContactRow = ContactBO.GetById(contactId, Nothing).Contact(0)
                                    Dim fullName As String = CStr(If(Not row.IsContactFullNameNull(), row.ContactFullName, String.Empty))
                                    Dim shortName As String = CStr(If(Not row.IsshortnameNull(), row.shortname, String.Empty))
                                    Dim postIndex As String = CStr(If(Not row.Ispost_indexNull(), row.post_index, String.Empty))
                                    Dim street As String = CStr(If(Not row.Isa_addressNull(), row.a_address, String.Empty))
                                    Dim region As String = CStr(If(Not row.Isregion1Null(), row.region1, String.Empty))
                                    Dim city As String = CStr(If(Not row.IscityNull(), row.city, String.Empty))
                                    Dim fullAddress As String = StringUtils.Address(postIndex, region, city, street, StringUtils.AddressForm.Full)
                                    ' ContactId echoes the exact string the page sent, so the page
                                    ' can match it to its own entry.
                                    resultJson = JsonConvert.SerializeObject(New RecipientContactModel() With {.Title = CStr(IIf(shortName <> String.Empty, shortName, fullName)), .Address = fullAddress, .ContactId = args.Data})
                                End If
                            Else
                                Alert.Info(Me, "Выбранная запись не найдена в таблице контрагентов.")
                            End If
                    End Select
                    ' Set inside the delegate, so these run only when no exception occurred.
                    response.Data = resultJson
                    e.Result = response
                End Sub))
        Catch ex As Exception
            response.Data = "error"
            e.Result = response
            _log.Error("Произошла ошибка выполнении фоновой операции", ex)
        End Try
    End Sub

    Private Sub OnRunWorkerCompleted(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs)
        Try
            Dim model = CType(e.Result, WebForms.Model.BwFormArgs)
            ' Skips the script call when the browser's handle does not exist, such as after the
            ' form has closed.
            If Browser.IsHandleCreated Then
                ' Data is JSON, an empty string or error, and the page uses the callback id to
                ' route it to the waiting request.
                Browser.InvokeScript("window.externalObj.success", New Object() {model.CallbackId, model.Data})
            End If
        Catch ex As Exception
            _log.Error("Произошла ошибка при завершении фоновой операции", ex)
        End Try

        ' The handlers are removed from the finished worker, and the field cleared if it still
        ' holds that worker, because a new worker is created for every operation.
        Dim finished = CType(sender, System.ComponentModel.BackgroundWorker)
        RemoveHandler finished.DoWork, AddressOf OnDoWork
        RemoveHandler finished.RunWorkerCompleted, AddressOf OnRunWorkerCompleted
        If _worker Is finished Then _worker = Nothing
    End Sub

    Public Function GetContentModel() As String Implements WebForms.Interfaces.IRecipientsExternal.GetContentModel
        Return _builder.BuildRecipientsJson()
    End Function


    ''' <summary>
    ''' The callback id is returned before the dialog appears, and the result arrives later through
    ''' window.externalObj.success.
    ''' </summary>
    Public Function OpenContactProps(ByVal contactId As String) As String Implements WebForms.Interfaces.IRecipientsExternal.OpenContactProps
        Dim callBackId = Guid.NewGuid()
        Dim formArgs = New WebForms.Model.BwFormArgs(callBackId, "OpenContactProps", String.Empty, contactId)
        RunBackgroundOperation(formArgs)
        Return callBackId.ToString()
    End Function

    Public Function OpenContactForm() As String Implements WebForms.Interfaces.IRecipientsExternal.OpenContactForm
        Dim callBackId = Guid.NewGuid()
        Dim formArgs = New WebForms.Model.BwFormArgs(callBackId, "OpenContactForm", String.Empty, String.Empty)
        RunBackgroundOperation(formArgs)
        Return callBackId.ToString()
    End Function

    ''' <summary>
    ''' Leaves _recipients untouched, so a caller reading GetRecipientList still sees the previous
    ''' state.
    ''' </summary>
    Public Sub CancelForm() Implements WebForms.Interfaces.IRecipientsExternal.CancelForm
        DialogResult = Windows.Forms.DialogResult.Cancel
        Close()
    End Sub

    Public Sub OkForm(ByVal json As String) Implements WebForms.Interfaces.IRecipientsExternal.OkForm
        ' If the text is not valid JSON, deserialization throws before DialogResult is set, so the
        ' form stays open.
        Dim recipients As OBVEVO.RecipientsSerialization.RecipientsModel() = JsonConvert.DeserializeObject(Of OBVEVO.RecipientsSerialization.RecipientsModel())(json)
        _recipients = recipients
        DialogResult = System.Windows.Forms.DialogResult.OK
        Close()
    End Sub

    Public Function GetKO(key As String) As String Implements WebForms.Interfaces.IRecipientsExternal.GetKO
        ' Returns the contacts business object's string for the key without change.
        Return _contactsBO.GetRegulationContactFromMimelio(key)
    End Function

End Class
End Namespace
