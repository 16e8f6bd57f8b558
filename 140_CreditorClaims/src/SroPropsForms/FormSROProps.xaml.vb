' Hosts an HTML page in a web view and acts as that page's script object for editing a manager's
' self-regulatory organization (SRO) details. The data lives in one SroProps instance, which is
' read from a manager row when the form is built and copied back by WriteToManagerRow. The page
' reads the data synchronously through GetViewContent. Most other page calls return a new request
' id at once, do their work on a Task, and report back by that id through
' WebViewHost.InvokeExternalObjectSuccess or InvokeExternalObjectFail. Dialogs and the print
' preview run on the UI thread through Invoke. GetSRODataByTitle searches the list that GetSroList
' fetched, so GetSroList must succeed first.
Imports System.Runtime.InteropServices
Imports CreditorClaims
Imports Interop
Imports log4net
Imports Newtonsoft.Json
Imports OBVEVO.Common
Imports OBVEVO.Data
Imports OBVEVO.WebForms
Imports OBVEVO.WebForms.Interfaces.BrowsersExternal.Manager

Namespace SroPropsForms
''' <summary>
''' COM visibility lets the form be handed to the web view as the page's script object, so page
''' script can call the public members below.
''' </summary>
<ComVisible(True)> _
Public Class SroPropsForm
    Implements ISROPropsExternal

    Private Shared ReadOnly Log As ILog = LogManager.GetLogger(GetType(SroPropsForm))
    ''' <summary>
    ''' The data being edited. The constructor fills it, SaveContent replaces it, and GetViewContent
    ''' and WriteToManagerRow read it. If the page saves JSON null, it becomes Nothing, and
    ''' WriteToManagerRow then leaves the row untouched.
    ''' </summary>
    Private _sroProps As SroProps
    ''' <summary>
    ''' Kept from the constructor so that envelope printing can fill the envelope from this
    ''' manager's data.
    ''' </summary>
    Private _managerId As Guid
    ''' <summary>
    ''' Holds the list from the last successful load. It stays Nothing until GetSroList succeeds. A
    ''' failed reload throws before the assignment, so the previous list is kept.
    ''' </summary>
    Private _sroList As IList(Of Mimelio.efrsb.СРО) = Nothing
    Public ReadOnly Property SroProps() As SroProps
        Get
            Return _sroProps
        End Get
    End Property
    Public Sub New(managerRow As ManagerDS.ManagerRow)
        InitializeComponent()
        ' The data is read before the page is set up, so GetViewContent already has something to
        ' return when the page first asks.
        Call ReadFromManagerRow(managerRow)
        _managerId = managerRow.manager_id
        Dim text = System.IO.Path.Combine(Helpers.PathHelper.FormsPath, "sro_props.index.html")
        Dim uri = New Uri(text)

        ' The script object is assigned before navigation, so the page can reach this form as soon
        ' as it loads.
        WebViewHost.ObjectForScriptng = Me
        WebViewHost.Navigate(uri.ToString())

    End Sub
    Public Function GetViewContent() As String Implements ISROPropsExternal.GetViewContent
        ' Organization is written under the key "SRO" because of its JsonProperty attribute, and
        ' DataMartSettings under its own name.
        Return JsonConvert.SerializeObject(Me._sroProps)
    End Function
    Public Function SaveContent(json As String) As String Implements ISROPropsExternal.SaveContent
        ' The page gets this id back at once. On success no reply is sent to the page; the form
        ' simply closes with OK.
        Dim id = Guid.NewGuid()
        Call BeginSaveContent(id, json)
        Return id.ToString
    End Function
    Private Sub BeginSaveContent(requestId As Guid, json As String)
        Task.Run(
            Sub()
                ' If deserialization throws, _sroProps keeps its old value and the page receives
                ' the inner exception's message.
                _sroProps = JsonConvert.DeserializeObject(Of SroProps)(json)
            End Sub
        ).ContinueWith(Sub(completed)
                           If completed.IsFaulted Then
                               Log.Error("Произошла ошибка при сохранении данных формы Информация о СРО.", completed.Exception.InnerException)
                               WebViewHost.InvokeExternalObjectFail(requestId, completed.Exception.InnerException.Message)
                           Else
                               ' ContinueWith runs off the UI thread, so setting DialogResult and
                               ' closing the form must be marshalled through Invoke.
                               Invoke(New CreditorClaims.ManagerSearchBridge.VoidCallback(Sub()
                                                                      DialogResult = DialogResult.OK
                                                                      Close()
                                                                  End Sub))
                           End If
                       End Sub
                   )
    End Sub

    Public Function EditAddress(json As String) As String Implements ISROPropsExternal.EditAddress
        Dim id = Guid.NewGuid()
        Call Me.BeginEditAddress(id, json)
        Return id.ToString
    End Function


    ''' <summary>
    ''' The address dialog is shown through a blocking Invoke. The worker therefore waits until the
    ''' dialog closes, and only then checks addressModel. If the user cancels, the page receives a
    ''' success reply whose result is Nothing.
    ''' </summary>
    Private Sub BeginEditAddress(requestId As Guid, json As String)

        Task.Run(
            Function()
                Dim result As String = Nothing
                Dim addressModel As OBVEVO.Domain.Address.AddressModel = Nothing

                Invoke(New CreditorClaims.ManagerSearchBridge.VoidCallback(Sub()
                                                       Dim addressJson = json
                                                       If String.IsNullOrEmpty(addressJson) Then
                                                           ' An empty or missing address is replaced by the
                                                           ' JSON of a new, default AddressModel, so the dialog
                                                           ' always receives an object to edit.
                                                           addressJson = JsonConvert.SerializeObject(New OBVEVO.Domain.Address.AddressModel)
                                                       End If

                                                       Dim licenseToken As String = Nothing
                                                       ' A license token goes to the dialog only when a
                                                       ' current license with an id exists; otherwise the
                                                       ' dialog gets Nothing.
                                                       If LicenseManager2.CurrentLicense IsNot Nothing AndAlso LicenseManager2.CurrentLicense.license_id IsNot Nothing Then
                                                           licenseToken = LicenseManager2.CurrentLicense.license_id
                                                       End If

                                                       Dim frmAddress = New ManagerAddressForm(addressJson, licenseToken)
                                                       Using frmAddress
                                                           If frmAddress.ShowDialog(Me) = DialogResult.OK Then
                                                               addressModel = frmAddress.AddressModel
                                                           End If
                                                       End Using
                                                   End Sub))
                If addressModel IsNot Nothing Then
                    result = JsonConvert.SerializeObject(addressModel)
                End If

                Return result
            End Function
        ).ContinueWith(Sub(completed)
                           If completed.IsFaulted Then
                               Log.Error("Произошла ошибка при изменении адреса СРО.", completed.Exception.InnerException)
                               WebViewHost.InvokeExternalObjectFail(requestId, completed.Exception.InnerException.Message)
                           Else
                               WebViewHost.InvokeExternalObjectSuccess(requestId, completed.Result)
                           End If
                       End Sub
                   )

    End Sub

    Public Function PrintEnvelope(json As String) As String Implements ISROPropsExternal.PrintEnvelope

        Dim id = Guid.NewGuid()
        Call Me.BeginPrintEnvelope(id, json)
        Return id.ToString

    End Function

    ''' <summary>
    ''' Takes the SroRecord the page sends and shows a print preview of a single envelope addressed
    ''' to that SRO.
    ''' </summary>
    Public Sub BeginPrintEnvelope(requestId As Guid, json As String)
        Task.Run(
            Sub()
                Dim data = JsonConvert.DeserializeObject(Of SroProps.SroRecord)(json)

                Dim envelopes = New GALRIRIX.PrintEnvelope.Data() {New GALRIRIX.PrintEnvelope.Data()}
                ' EnvelopeBuilder first fills the envelope from the manager's id and the default
                ' address kind. The recipient fields set next overwrite what they need.
                Call EnvelopeBuilder.FillFromAddress(envelopes(0), _managerId, Guid.Empty, AddressKind.DefaultAddress, Nothing)
                ' The recipient name is the short name, or the full name when the short one is
                ' empty.
                envelopes(0).ToName = CStr(IIf(Not String.IsNullOrEmpty(data.ShortName), data.ShortName, data.FullName))
                If data.Address IsNot Nothing Then
                    With data.Address
                        envelopes(0).ToIndex = .индекс
                        ' The first argument is left empty. The address is built from the region,
                        ' district, city and street texts plus the house, building and flat.
                        envelopes(0).ToAddr = StringUtils.GetFullSROAddressForEnvelope("", .субъект.text, .район.text, .город.text, .улица.text, .дом, .корпус, .квартира)
                    End With
                End If

                Invoke(New CreditorClaims.ManagerSearchBridge.VoidCallback(Sub()
                                                       GALRIRIX.PrintEnvelopeAPI.PrintEnvelope.ShowPrintPreview(Me, envelopes)
                                                   End Sub))

            End Sub).ContinueWith(Sub(completed)
                                      If completed.IsFaulted Then
                                          ' Unlike the other handlers, this one logs and reports
                                          ' the outer AggregateException, so the page receives
                                          ' that exception's message rather than the inner one's.
                                          Log.Error("Произошла ошибка при печати конверта для СРО.", completed.Exception)
                                          WebViewHost.InvokeExternalObjectFail(requestId, completed.Exception.Message)
                                      Else
                                          ' On success the page receives the literal string
                                          ' "TRUE".
                                          WebViewHost.InvokeExternalObjectSuccess(requestId, "TRUE")
                                      End If
                                  End Sub)
    End Sub

    Public Function GetSroList() As String Implements ISROPropsExternal.GetSroList
        Dim id = Guid.NewGuid()
        Call BeginLoadSroList(id)
        Return id.ToString
    End Function


    Private Sub BeginLoadSroList(requestId As Guid)
        ' Any exception from LoadSroList is caught and returned as the task's result. The task
        ' itself never faults, so the continuation checks Result instead of IsFaulted.
        Dim t = Task.Run(Function() As Exception
                             Try
                                 Me.LoadSroList()
                                 Return Nothing
                             Catch ex As Exception
                                 Return ex
                             End Try
                         End Function)
        t.ContinueWith(Sub(completed)

                           ' Nothing is reported once the form is disposed or is being disposed.
                           If Not Me.IsDisposed AndAlso Not Me.Disposing Then
                               If completed.Result IsNot Nothing Then
                                   WebViewHost.InvokeExternalObjectFail(requestId, completed.Result.Message)
                               Else
                                   If Me._sroList IsNot Nothing Then
                                       ' The page receives a JSON array of display names: the
                                       ' short name, or the full name when the short one is empty.
                                       ' GetSRODataByTitle matches on the same rule, so a name the
                                       ' page picks from this list finds its entry.
                                       Dim data = JsonConvert.SerializeObject(Me._sroList.Select(Function(sro) If(Not String.IsNullOrEmpty(sro.Сокращённое_наименование), sro.Сокращённое_наименование, sro.Наименование)))
                                       WebViewHost.InvokeExternalObjectSuccess(requestId, data)
                                   Else
                                       ' This branch is reached when the load did not throw but
                                       ' the client returned Nothing.
                                       WebViewHost.InvokeExternalObjectFail(requestId, "Непредвиденная ошибка при обработке загруженного списка СРО.")
                                   End If
                               End If
                           End If
                       End Sub)


    End Sub


    Private Sub LoadSroList()
        ' The base URL is shared by the client class and is set from the settings before every
        ' load.
        Mimelio.efrsb.Client.base_url = OBVEVO.Common.Settings.Instance.BaseEfrsbUrl

        ' The token stays empty unless a current license has an id.
        Dim clt = New Mimelio.efrsb.Client With {
        .license_token = ""}


        If LicenseManager2.CurrentLicense IsNot Nothing AndAlso LicenseManager2.CurrentLicense.license_id IsNot Nothing Then
            clt.license_token = LicenseManager2.CurrentLicense.license_id
        End If

        Dim lst As List(Of Mimelio.efrsb.СРО) = Nothing
        Try
            lst = clt.Список_СРО_АУ()
        Catch ex As Net.WebException
            ' A protocol error that carries a response is logged with its HTTP status code. Every
            ' other failure is logged with the whole exception.
            If ex.Status = Net.WebExceptionStatus.ProtocolError AndAlso ex.Response IsNot Nothing Then
                Call LogSroListHttpError(ex, clt.license_token)
            Else
                Call LogSroListError(ex, clt.license_token)
            End If
            ' ThrowSroListError always throws, so the list assignment below runs only when the
            ' fetch succeeded.
            Call ThrowSroListError(ex)
        Catch ex As Exception
            Call LogSroListError(ex, clt.license_token)
            ' Any non-web failure is reported to the page with the generic unexpected-error
            ' message.
            Throw New ApplicationException("Список СРО не загружен - Непредвиденная ошибка при обработке загруженного списка СРО.", ex)
        End Try

        Me._sroList = lst
    End Sub

    Private Sub LogSroListError(exception As Exception, licenseToken As String)
        ' The logged URL shows a placeholder where the token would go.
        Log.ErrorFormat("url - {0}/ama-api.php/sro?auth=(Токен). Произошла ошибка при получении списка СРО АУ - {1}", Mimelio.efrsb.Client.base_url, exception)
    End Sub
    Private Sub LogSroListHttpError(exception As Net.WebException, licenseToken As String)
        ' The response is cast to HttpWebResponse to read its numeric code; for example, a 404
        ' reply is logged as "КОД: 404".
        Dim statusCode = CInt(DirectCast(exception.Response, Net.HttpWebResponse).StatusCode)
        Log.ErrorFormat("url - {0}/ama-api.php/sro?auth=(Токен). Произошла ошибка при получении списка СРО АУ, КОД: {1}", Mimelio.efrsb.Client.base_url, statusCode)
    End Sub
    Private Sub ThrowSroListError(exception As Net.WebException)
        ' Each web status is mapped to one of three messages, which become the text the page
        ' shows. ProtocolError gives the data-error message; Timeout or ConnectFailure, for
        ' example, gives the could-not-connect message; any other status gives the
        ' unexpected-error message.
        Select Case exception.Status
            Case Net.WebExceptionStatus.ProtocolError
                Throw New ApplicationException("Список СРО не загружен - Ошибка при получении данных списка СРО.", exception)
            Case Net.WebExceptionStatus.NameResolutionFailure, Net.WebExceptionStatus.ConnectFailure, Net.WebExceptionStatus.RequestCanceled, Net.WebExceptionStatus.ConnectionClosed, Net.WebExceptionStatus.TrustFailure, Net.WebExceptionStatus.KeepAliveFailure, Net.WebExceptionStatus.Timeout
                Throw New ApplicationException("Список СРО не загружен - Не удалось установить соединение с сервером.", exception)
            Case Else
                Throw New ApplicationException("Список СРО не загружен - Непредвиденная ошибка при получении данных списка СРО.", exception)
        End Select
    End Sub

    Public Function GetSRODataByTitle(shortName As String) As String Implements ISROPropsExternal.GetSRODataByTitle
        Dim id = Guid.NewGuid()
        Call Me.BeginGetSroDataByTitle(id, shortName)
        Return id.ToString
    End Function

    Private Sub BeginGetSroDataByTitle(requestId As Guid, shortName As String)
        Task.Run(
            Function()
                ' Matching is by the exact name shown in the page list (the short name, or the full
                ' name when the short one is empty), and the first match wins. With no match the
                ' page receives "null". If the list was never loaded, the loop throws and the page
                ' gets that exception's message.
                For Each sro In _sroList
                    If If(Not String.IsNullOrEmpty(sro.Сокращённое_наименование), sro.Сокращённое_наименование, sro.Наименование) = shortName Then

                        Dim result = New SroProps.SroRecord
                        With sro
                            result.ShortName = .Сокращённое_наименование
                            result.FullName = .Наименование
                            result.INN = .ИНН
                            result.OGRN = .ОГРН

                            ' Example: registration number "123" and date "01.02.2010" give "123
                            ' от 01.02.2010". A number alone is used as is. With no number, the
                            ' date is used, even when it is empty too.
                            If Not String.IsNullOrEmpty(.Регистрационный_номер) AndAlso Not String.IsNullOrEmpty(.Дата_регистрации) Then
                                result.MemberNo = $"{ .Регистрационный_номер } от { .Дата_регистрации }"
                            ElseIf Not String.IsNullOrEmpty(.Регистрационный_номер) Then
                                result.MemberNo = .Регистрационный_номер
                            Else
                                result.MemberNo = .Дата_регистрации
                            End If

                            ' The first run of six digits is taken as the postal index. Example:
                            ' "123456, г. Город, ул. Улица, д. 1" gives index "123456" and street
                            ' text "г. Город, ул. Улица, д. 1". Replace removes every occurrence
                            ' of those six digits, and Trim then strips commas and spaces from
                            ' both ends. A longer run of digits would also match here, on its
                            ' first six digits.
                            Dim matchResult = System.Text.RegularExpressions.Regex.Match(.Адрес, "\d{6}")
                            result.Address = New OBVEVO.Domain.Address.AddressModel
                            If matchResult.Success Then
                                result.Address.улица.text = .Адрес.Replace(matchResult.Value, "").Trim(",", " ")
                                result.Address.индекс = matchResult.Value
                            Else
                                result.Address.улица.text = .Адрес
                            End If
                            ' The full address is always kept as fetched, whether or not an index
                            ' was found.
                            result.Address.полныйАдрес = .Адрес
                        End With

                        Return result
                    End If
                Next
                Return Nothing
            End Function).ContinueWith(Sub(completed)
                                           If completed.IsFaulted Then
                                               WebViewHost.InvokeExternalObjectFail(requestId, completed.Exception.InnerException.Message)
                                           Else
                                               WebViewHost.InvokeExternalObjectSuccess(requestId, JsonConvert.SerializeObject(completed.Result))
                                           End If
                                       End Sub)

    End Sub

    Public Function ShowConfirmSROChangeDialog() As String Implements ISROPropsExternal.ShowConfirmSROChangeDialog
        Dim id = Guid.NewGuid()
        Call Me.BeginConfirmSroChange(id)
        Return id.ToString
    End Function

    Private Sub BeginConfirmSroChange(requestId As Guid)

        ' The Yes/No question runs on the UI thread through a blocking Invoke. The Boolean answer
        ' is then sent to the page as the success result.
        Dim t = Task.Run(Function()
                             Dim confirmed As Boolean
                             Me.Invoke(New CreditorClaims.ManagerSearchBridge.VoidCallback(Sub() confirmed = Alert.YesNo(Me, "Заменить информацию о СРО?")))
                             Return confirmed
                         End Function)

        t.ContinueWith(Sub(completed)
                           If completed.IsFaulted Then
                               WebViewHost.InvokeExternalObjectFail(requestId, completed.Exception.InnerException.Message)
                           Else
                               WebViewHost.InvokeExternalObjectSuccess(requestId, completed.Result)

                           End If
                       End Sub)
    End Sub

    Public Sub CloseForm() Implements ISROPropsExternal.CloseForm
        ' Closing from the page sets Cancel, so whoever shows this form can tell it apart from the
        ' OK set after a save.
        DialogResult = DialogResult.Cancel
        Me.Close()
    End Sub


    ''' <summary>
    ''' Builds a fresh SroProps from the row. A bad address JSON is logged and Address stays
    ''' Nothing, so the form still opens. The other column reads are not guarded.
    ''' </summary>
    Private Sub ReadFromManagerRow(row As ManagerDS.ManagerRow)
        Me._sroProps = New SroProps()
        With Me._sroProps.Organization
            .ShortName = row.shortsro
            .FullName = row.memberof
            .INN = row.sro_inn
            .OGRN = row.sro_ogrn
            .MemberNo = row.member_no
            Try
                .Address = JsonConvert.DeserializeObject(Of OBVEVO.Domain.Address.AddressModel)(row.sro_address_json)
            Catch ex As Exception
                Log.Error("Форма Информация о СРО - Произошла ошибка при десериализации адреса СРО.", ex)
            End Try
        End With

        With Me._sroProps.DataMartSettings

            .Email = row.datamart_sro_email
            .HasAccess = row.datamart_sro_has_access

            ' A null load-date column leaves LoadDate as Nothing. WriteToManagerRow then writes
            ' the column back as null.
            If Not row.Isdatamart_sro_access_load_dateNull Then
                .SetLoadDate(row.datamart_sro_access_load_date)
            End If
        End With
    End Sub

    ''' <summary>
    ''' Does nothing when _sroProps is Nothing. Any failure is rethrown as an ApplicationException
    ''' with the original as its inner exception, and by then the columns before the failing one are
    ''' already set.
    ''' </summary>
    Public Sub WriteToManagerRow(row As ManagerDS.ManagerRow)
        If _sroProps IsNot Nothing Then
            Try
                row.shortsro = Me._sroProps.Organization.ShortName
                row.memberof = Me._sroProps.Organization.FullName
                row.sro_inn = Me._sroProps.Organization.INN
                row.sro_ogrn = Me._sroProps.Organization.OGRN
                row.member_no = Me._sroProps.Organization.MemberNo

                ' When Address is Nothing, the JSON column gets the text "null" and sro_address
                ' gets Nothing.
                row.sro_address_json = JsonConvert.SerializeObject(Me._sroProps.Organization.Address)
                row.sro_address = Me._sroProps.Organization.Address?.полныйАдрес

                row.datamart_sro_email = Me._sroProps.DataMartSettings.Email
                row.datamart_sro_has_access = Me._sroProps.DataMartSettings.HasAccess
                Dim dt As DateTime = DateTime.MinValue
                ' LoadDate comes from SetLoadDate as dd.MM.yyyy and is parsed with that exact
                ' format. An empty or unparsable value sets the column to null.
                If DateTime.TryParseExact(Me._sroProps.DataMartSettings.LoadDate, "dd.MM.yyyy", System.Globalization.CultureInfo.InvariantCulture, System.Globalization.DateTimeStyles.None, dt) Then
                    row.datamart_sro_access_load_date = dt
                Else
                    row.Setdatamart_sro_access_load_dateNull()
                End If

            Catch ex As Exception
                Throw New ApplicationException("Произошла ошибка при сохранении данных СРО арбитражного управляющего", ex)
            End Try
        End If
    End Sub

End Class

''' <summary>
''' This is the object exchanged with the page as JSON. The constructor creates both parts, so they
''' are Nothing only if incoming JSON sets them so.
''' </summary>
Public Class SroProps
    Public Class SroRecord
        Public Property ShortName As String
        Public Property FullName As String
        Public Property INN As String
        Public Property OGRN As String
        Public Property MemberNo As String
        Public Property Address As OBVEVO.Domain.Address.AddressModel
    End Class

    Public Class DataMartSettings2
        Public Property Email As String
        Public Property HasAccess As Boolean
        Public Property LoadDate As String
        ''' <summary>
        ''' The day, month and year are written as two, two and four digits separated by literal
        ''' dots, which is the exact format WriteToManagerRow parses. With no value, LoadDate
        ''' becomes an empty string.
        ''' </summary>
        Public Sub SetLoadDate(nearestReportDate As Nullable(Of DateTime))
            If nearestReportDate.HasValue Then
                LoadDate = nearestReportDate.Value.ToString("dd.MM.yyyy")
            Else
                LoadDate = String.Empty
            End If
        End Sub

    End Class

    <JsonProperty("SRO")>
    Public Property Organization As SroRecord
    Public Property DataMartSettings As DataMartSettings2
    Public Sub New()
        Me.Organization = New SroRecord()
        Me.DataMartSettings = New DataMartSettings2()
    End Sub
End Class
End Namespace
