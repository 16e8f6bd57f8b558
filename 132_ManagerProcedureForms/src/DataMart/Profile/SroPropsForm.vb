' Hosts a WebView2 page for editing a manager's self-regulatory organisation (SRO) details and
' exposes this form to the page as its script object, so the page calls the ISROPropsExternal
' members directly. Most page calls return a fresh callback GUID at once and run their work on a
' pool task, then report the outcome through InvokeExternalObjectSuccess or
' InvokeExternalObjectFail with that GUID. Dialogs and closing are marshalled back to the UI
' thread with Me.Invoke. The shared state is _SroProps, filled from a ManagerRow in the
' constructor, replaced by SaveContent and copied back to a row by StoreSroInfo. spoSroList caches
' the list filled by GetSroList, and GetSRODataByTitle searches it, so the page must load the list
' before looking up a title.
Imports GARTARO.WebView2Adapter.Interfaces
Imports OBVEVO.WebForms.Interfaces.BrowsersExternal.Manager
Imports Newtonsoft.Json
Imports GARTARO.WebView2Adapter
Imports OBVEVO.Domain.Address
Imports System.Runtime.InteropServices
Imports System.Net
Imports OBVEVO.Common
Imports log4net
Imports System.Threading.Tasks
Imports ManagerProcedureForms

Namespace DataMart.Profile
<ComVisible(True)>
Partial Public Class SroPropsForm
    Implements ISROPropsExternal

    Private Shared log As ILog = LogManager.GetLogger(GetType(SroPropsForm))

    ''' <summary>
    ''' Kept from the constructor's row and used only as the sender when the envelope's return side
    ''' is filled.
    ''' </summary>
    Private managerId As Guid
    ''' <summary>
    ''' Replaced as a whole by SaveContent on a pool thread; read by GetViewContent and
    ''' StoreSroInfo.
    ''' </summary>
    Private _SroProps As ManagerProfile
    ''' <summary>
    ''' Stays Nothing until LoadSROList gets a list from the client; GetSroList treats a Nothing
    ''' here as a failure.
    ''' </summary>
    Private spoSroList As IList(Of Interop.Mimelio.efrsb.СРО) = Nothing

    Public ReadOnly Property SroProps As ManagerProfile
        Get
            Return _SroProps
        End Get
    End Property

    Public Sub New(managerRow As OBVEVO.Data.ManagerDS.ManagerRow)
        InitializeComponent()
        ' SetData runs after InitializeComponent and before navigation, so the profile already
        ' exists when the page first asks for it through GetViewContent.
        SetData(managerRow)
        managerId = managerRow.manager_id

        Dim propsPath As String = IO.Path.Combine(OBVEVO.WebForms.Helpers.PathHelper.FormsPath, "sro_props.index.html")
        Dim uri As New Uri(propsPath)

        ' The script object is attached before Navigate so the page can call back into the form
        ' while it loads.
        Me.ucWebView2.ObjectForScriptng = Me
        ucWebView2.Navigate(uri.ToString)
    End Sub

    Public Function GetViewContent() As String Implements ISROPropsExternal.GetViewContent
        ' Runs synchronously and serializes the whole profile, including both Details and
        ' DataMartSettings.
        Return JsonConvert.SerializeObject(_SroProps)
    End Function

    Public Function SaveContent(assporteData As String) As String Implements ISROPropsExternal.SaveContent
        ' The page keeps this id and matches it against the later success or failure notification.
        Dim callbackId As Guid = Guid.NewGuid
        SaveContent(callbackId, assporteData)
        Return callbackId.ToString
    End Function

    Private Sub SaveContent(callbackId As Guid, assporteData As String)
        Task.Run(
            Sub()
                ' Malformed JSON faults the task and leaves the previous profile in place.
                Me._SroProps = JsonConvert.DeserializeObject(Of ManagerProfile)(assporteData)
            End Sub) _
.ContinueWith(
            Sub(t)
                If t.IsFaulted Then
                    ' Task faults wrap the real error in an AggregateException, so the inner
                    ' exception carries the useful message.
                    log.Error("Произошла ошибка при сохранении данных формы Информация о СРО.", t.Exception.InnerException)
                    ucWebView2.InvokeExternalObjectFail(callbackId, t.Exception.InnerException.Message)
                Else
                    ' On success no callback is sent; the page sees the form close with OK
                    ' instead, and Close must run on the UI thread.
                    Me.Invoke(Sub()
                                  Me.DialogResult = DialogResult.OK
                                  Me.Close()
                              End Sub)
                End If
            End Sub)
    End Sub

    Public Function EditAddress(assporteData As String) As String Implements ISROPropsExternal.EditAddress
        Dim callbackId = Guid.NewGuid()
        EditAddress(callbackId, assporteData)
        Return callbackId.ToString()
    End Function

    Private Sub EditAddress(callbackId As Guid, assporteData As String)
        Task.Run(Of String)(
            Function()
                Dim result As String = Nothing
                Dim address As AddressModel = Nothing
                ' The work is pushed straight back onto the UI thread to show a modal dialog; the
                ' pool thread blocks until the dialog closes.
                Me.Invoke(Sub()
                              Dim addressData = assporteData
                              ' An empty argument is replaced with a serialized blank AddressModel
                              ' so the address form always receives JSON.
                              If String.IsNullOrEmpty(addressData) Then
                                  addressData = JsonConvert.SerializeObject(New AddressModel())
                              End If
                              Dim token As String = Nothing
                              If Not LicenseManager2.CurrentLicense Is Nothing AndAlso Not LicenseManager2.CurrentLicense.license_id Is Nothing Then
                                  token = LicenseManager2.CurrentLicense.license_id
                              End If
                              Dim managerAddressForm As New OBVEVO.WebForms.ManagerAddressForm(addressData, token)
                              Using managerAddressForm
                                  ' If the user cancels, address stays Nothing, the result is
                                  ' Nothing, and the page gets a success callback with no value
                                  ' rather than a failure.
                                  If managerAddressForm.ShowDialog(Me) = DialogResult.OK Then
                                      address = managerAddressForm.AddressModel
                                  End If
                              End Using
                          End Sub)
                If address IsNot Nothing Then
                    result = JsonConvert.SerializeObject(address)
                End If
                Return result
            End Function) _
.ContinueWith(
            Sub(t)
                If t.IsFaulted Then
                    log.Error("Произошла ошибка при изменении адреса СРО.", t.Exception.InnerException)
                    ucWebView2.InvokeExternalObjectFail(callbackId, t.Exception.InnerException.Message)
                Else
                    ucWebView2.InvokeExternalObjectSuccess(callbackId, t.Result)
                End If
            End Sub)
    End Sub

    Public Function PrintEnvelope(assporteData As String) As String Implements ISROPropsExternal.PrintEnvelope
        Dim callbackId As Guid = Guid.NewGuid
        StartPrintEnvelopeAsync(callbackId, assporteData)
        Return callbackId.ToString
    End Function

    Public Sub StartPrintEnvelopeAsync(callbackId As Guid, assporteData As String)
        Task.Run(
            Sub()
                ' The recipient comes from the JSON the page passes, not from _SroProps, so
                ' unsaved edits on the page are printed.
                Dim sroDetails = JsonConvert.DeserializeObject(Of ManagerProfile.ManagerDetails)(assporteData)
                Dim datas(0) As GALRIRIX.PrintEnvelope.Data
                datas(0) = New GALRIRIX.PrintEnvelope.Data()
                ' The sender side is filled from the stored manager id using the manager's default
                ' address.
                EnvelopeBuilder.FillSenderEnvelope(datas(0), Me.managerId, Guid.Empty, AddressKind.DefaultAddress, Nothing)
                ' The short name is preferred; an empty short name falls back to the full name.
                datas(0).ToName = IIf(Not String.IsNullOrEmpty(sroDetails.ShortName), sroDetails.ShortName, sroDetails.FullName)
                ' Without an address the recipient's index and address lines are left as the Data
                ' constructor set them.
                If sroDetails.Address IsNot Nothing Then
                    Dim addr = sroDetails.Address
                    datas(0).ToIndex = addr.индекс
                    datas(0).ToAddr = StringUtils.GetFullSROAddressForEnvelope("", addr.субъект.text, addr.район.text, addr.город.text, addr.улица.text, addr.дом, addr.корпус, addr.квартира)
                End If

                Me.Invoke(Sub()
                              ' The print preview is owned by this form and must be shown on the
                              ' UI thread.
                              GALRIRIX.PrintEnvelopeAPI.PrintEnvelope.ShowPrintPreview(Me, datas)
                          End Sub)
            End Sub) _
.ContinueWith(
            Sub(t)
                If t.IsFaulted Then
                    log.Error("Произошла ошибка при печати конверта для СРО.", t.Exception)
                    Me.ucWebView2.InvokeExternalObjectFail(callbackId, t.Exception.Message)
                Else
                    ' A literal string is the success result, since printing has no data to
                    ' return.
                    Me.ucWebView2.InvokeExternalObjectSuccess(callbackId, "TRUE")
                End If
            End Sub)
    End Sub

    Public Function GetSroList() As String Implements ISROPropsExternal.GetSroList
        Dim callbackId As Guid = Guid.NewGuid
        GetSroList(callbackId)
        Return callbackId.ToString
    End Function

    Private Sub GetSroList(callbackId As Guid)
        ' The task returns the exception instead of throwing, so the continuation never faults and
        ' reads the error from Result.
        Task.Run(Of Exception)(
            Function()
                Try
                    LoadSROList()
                    Return Nothing
                Catch ex As Exception
                    Return ex
                End Try
            End Function) _
.ContinueWith(
            Sub(ex)
                ' Nothing is sent if the form is already being torn down, since the WebView2
                ' control would be gone.
                If Not Me.IsDisposed AndAlso Not Me.Disposing Then
                    If ex.Result IsNot Nothing Then
                        Me.ucWebView2.InvokeExternalObjectFail(callbackId, ex.Result.Message)
                        Exit Sub
                    End If
                    If Me.spoSroList Is Nothing Then
                        Me.ucWebView2.InvokeExternalObjectFail(callbackId, "Непредвиденная ошибка при обработке загруженного списка СРО.")
                        Exit Sub
                    End If
                    ' Each entry becomes one display title: the short name, or the full name when
                    ' the short name is empty.
                    Dim serList As String = JsonConvert.SerializeObject(Me.spoSroList.Select(Function(t) If(Not String.IsNullOrEmpty(t.Сокращённое_наименование), t.Сокращённое_наименование, t.Наименование)))
                    Me.ucWebView2.InvokeExternalObjectSuccess(callbackId, serList)
                End If
            End Sub)
    End Sub

    Private Sub LoadSROList()
        ' base_url is set on the type rather than the instance, so it applies to every client and
        ' must be set before the request.
        Interop.Mimelio.efrsb.Client.base_url = Settings.Instance.BaseEfrsbUrl
        Dim client As New Interop.Mimelio.efrsb.Client
        client.license_token = ""
        If Not LicenseManager2.CurrentLicense Is Nothing AndAlso Not LicenseManager2.CurrentLicense.license_id Is Nothing Then
            client.license_token = LicenseManager2.CurrentLicense.license_id
        End If

        Dim lstSro As List(Of Interop.Mimelio.efrsb.СРО) = Nothing
        Try
            ' Every WebException branch ends in RemoteControlError, which always throws, so
            ' spoSroList is assigned only after a call that did not throw.
            lstSro = client.Список_СРО_АУ()
        Catch webEx As WebException
            ' Only an HTTP error that carries a response has a status code to log; other web
            ' failures log the whole exception.
            If webEx.Status = WebExceptionStatus.ProtocolError AndAlso webEx.Response IsNot Nothing Then
                LogSROListProtocolError(webEx, client.license_token)
            Else
                LogSROListException(webEx, client.license_token)
            End If
            RemoteControlError(webEx)
        Catch ex As Exception
            LogSROListException(ex, client.license_token)
            ' Wrapping gives the page one exception type whose message GetSroList forwards.
            Throw New ApplicationException("Список СРО не загружен - Непредвиденная ошибка при обработке загруженного списка СРО.", ex)
        End Try
        ' A Nothing return from the client leaves the cache Nothing, which GetSroList reports as
        ' an error.
        Me.spoSroList = lstSro
    End Sub

    Private Shared Sub LogSROListException(ex As Exception, license As String)
        ' The logged URL has a placeholder in place of the auth token.
        log.ErrorFormat("url - {0}/ama-api.php/sro?auth=(Токен). Произошла ошибка при получении списка СРО АУ - {1}", Interop.Mimelio.efrsb.Client.base_url, ex)
    End Sub

    Private Shared Sub LogSROListProtocolError(ex As WebException, license As String)
        ' The cast is valid here because the caller only reaches this for ProtocolError with a
        ' non-null response.
        Dim statusCode = DirectCast(ex.Response, HttpWebResponse).StatusCode
        log.ErrorFormat("url - {0}/ama-api.php/sro?auth=(Токен). Произошла ошибка при получении списка СРО АУ, КОД: {1}", Interop.Mimelio.efrsb.Client.base_url, CInt(statusCode))
    End Sub

    Private Shared Sub RemoteControlError(ex As WebException)
        ' Web failures map to three messages: HTTP protocol errors, connection-level failures (the
        ' listed statuses) and everything else.
        Select Case ex.Status
            Case WebExceptionStatus.ProtocolError
                Throw New ApplicationException("Список СРО не загружен - Ошибка при получении данных списка СРО.", ex)
            Case WebExceptionStatus.NameResolutionFailure,
                WebExceptionStatus.ConnectFailure,
                WebExceptionStatus.RequestCanceled,
                WebExceptionStatus.ConnectionClosed,
                WebExceptionStatus.TrustFailure,
                WebExceptionStatus.KeepAliveFailure,
                WebExceptionStatus.Timeout
                Throw New ApplicationException("Список СРО не загружен - Не удалось установить соединение с сервером.", ex)
            Case Else
                Throw New ApplicationException("Список СРО не загружен - Непредвиденная ошибка при получении данных списка СРО.", ex)
        End Select
    End Sub

    Public Function GetSRODataByTitle(title As String) As String Implements ISROPropsExternal.GetSRODataByTitle
        Dim callbackId As Guid = Guid.NewGuid
        GetSRODataByTitle(callbackId, title)
        Return callbackId.ToString
    End Function

    Private Sub GetSRODataByTitle(callbackId As Guid, title As String)
        Task.Run(Of ManagerProfile.ManagerDetails)(
            Function()
                ' A linear scan compares only the short name; the first match wins, and no match
                ' gives Nothing.
                For Each t In spoSroList
                    If t.Сокращённое_наименование = title Then
                        Dim srom As New ManagerProfile.ManagerDetails
                        srom.ShortName = t.Сокращённое_наименование
                        srom.FullName = t.Наименование
                        srom.INN = t.ИНН
                        srom.OGRN = t.ОГРН
                        ' For number N and date D, MemberNo becomes "N от D"; with only N it is N;
                        ' otherwise it is the date field, which may itself be empty.
                        If Not String.IsNullOrEmpty(t.Регистрационный_номер) AndAlso Not String.IsNullOrEmpty(t.Дата_регистрации) Then
                            srom.MemberNo = String.Format("{0} от {1}", t.Регистрационный_номер, t.Дата_регистрации)
                        ElseIf Not String.IsNullOrEmpty(t.Регистрационный_номер) Then
                            srom.MemberNo = t.Регистрационный_номер
                        Else
                            srom.MemberNo = t.Дата_регистрации
                        End If
                        ' The first run of six digits is taken as the postal index.
                        Dim match = System.Text.RegularExpressions.Regex.Match(t.Адрес, "\d{6}")
                        srom.Address = New AddressModel
                        If match.Success Then
                            ' Every occurrence of the matched digits is removed, and leftover
                            ' commas and spaces at either end are trimmed, so a leading "index, "
                            ' prefix leaves just the rest as street text.
                            srom.Address.улица.text = t.Адрес.Replace(match.Value, "").Trim(","c, " "c)
                            srom.Address.индекс = match.Value
                        Else
                            srom.Address.улица.text = t.Адрес
                        End If
                        ' The unsplit source address is always kept as the full address.
                        srom.Address.полныйАдрес = t.Адрес
                        Return srom
                    End If
                Next
                Return Nothing
            End Function) _
.ContinueWith(
            Sub(t)
                If t.IsFaulted Then
                    ucWebView2.InvokeExternalObjectFail(callbackId, t.Exception.InnerException.Message)
                Else
                    ' A Nothing result serializes to JSON null and is still reported as success.
                    ucWebView2.InvokeExternalObjectSuccess(callbackId, JsonConvert.SerializeObject(t.Result))
                End If
            End Sub)
    End Sub

    Public Function ShowConfirmSROChangeDialog() As String Implements ISROPropsExternal.ShowConfirmSROChangeDialog
        Dim callbackId = Guid.NewGuid()
        ShowConfirmSROChangeDialog(callbackId)
        Return callbackId.ToString()
    End Function

    Private Sub ShowConfirmSROChangeDialog(callbackId As Guid)
        Task.Run(Of Boolean)(
            Function()
                Dim result As Boolean
                Me.Invoke(Sub()
                              ' The pool thread waits here until the user answers; the Boolean is
                              ' passed to the page unchanged.
                              result = Alert.YesNo(Me, "Заменить информацию о СРО?")
                          End Sub)
                Return result
            End Function) _
.ContinueWith(
            Sub(t)
                If t.IsFaulted Then
                    ucWebView2.InvokeExternalObjectFail(callbackId, t.Exception.InnerException.Message)
                Else
                    ucWebView2.InvokeExternalObjectSuccess(callbackId, t.Result)
                End If
            End Sub)
    End Sub

    ''' <summary>
    ''' Runs synchronously on the caller's thread and closes with Cancel, leaving _SroProps
    ''' untouched.
    ''' </summary>
    Public Sub CloseForm() Implements ISROPropsExternal.CloseForm
        Me.DialogResult = DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub SetData(managerRow As OBVEVO.Data.ManagerDS.ManagerRow)

        ' A new profile is built on every call; address and load date need their own handling
        ' below.
        _SroProps = New ManagerProfile()
        _SroProps.Details.ShortName = managerRow.shortsro
        _SroProps.Details.FullName = managerRow.memberof
        _SroProps.Details.INN = managerRow.sro_inn
        _SroProps.Details.OGRN = managerRow.sro_ogrn
        _SroProps.Details.MemberNo = managerRow.member_no

        Try
            ' Malformed address JSON is only logged, so the form still opens without the saved
            ' address.
            _SroProps.Details.Address = JsonConvert.DeserializeObject(Of OBVEVO.Domain.Address.AddressModel)(managerRow.sro_address_json)
        Catch ex As Exception
            log.Error("Форма Информация о СРО - Произошла ошибка при десериализации адреса СРО.", ex)
        End Try

        _SroProps.DataMartSettings.Email = managerRow.datamart_sro_email
        _SroProps.DataMartSettings.HasAccess = managerRow.datamart_sro_has_access
        ' The load date is copied only when the database column is not null.
        If Not managerRow.Isdatamart_sro_access_load_dateNull Then
            _SroProps.DataMartSettings.SetLoadDate(managerRow.datamart_sro_access_load_date)
        End If
    End Sub

    ''' <summary>
    ''' Сохранение заполненных данных в строку dataTable
    ''' </summary>
    ''' <param name="row">строка таблицы dataтable на сохранение</param>
    ''' <remarks></remarks>
    Public Sub StoreSroInfo(row As OBVEVO.Data.ManagerDS.ManagerRow)
        ' Any failure, including a profile without an address when the full address is read, is
        ' wrapped in one ApplicationException for the caller.
        If Not _SroProps Is Nothing Then
            Try

                row.shortsro = _SroProps.Details.ShortName
                row.memberof = _SroProps.Details.FullName
                row.sro_inn = _SroProps.Details.INN
                row.sro_ogrn = _SroProps.Details.OGRN
                row.member_no = _SroProps.Details.MemberNo
                row.sro_address_json = JsonConvert.SerializeObject(_SroProps.Details.Address)
                row.sro_address = _SroProps.Details.Address.полныйАдрес

                row.datamart_sro_email = _SroProps.DataMartSettings.Email
                row.datamart_sro_has_access = _SroProps.DataMartSettings.HasAccess

                Dim dateValue = DateTime.MinValue

                ' LoadDate is a string parsed with the current culture; empty or unparsable text
                ' stores a database null.
                If DateTime.TryParse(_SroProps.DataMartSettings.LoadDate, dateValue) Then
                    row.datamart_sro_access_load_date = dateValue
                Else
                    row.Setdatamart_sro_access_load_dateNull()
                End If

            Catch ex As Exception
                Throw New ApplicationException("Произошла ошибка при сохранении данных СРО арбитражного управляющего", ex)
            End Try
        End If
    End Sub

End Class
End Namespace
