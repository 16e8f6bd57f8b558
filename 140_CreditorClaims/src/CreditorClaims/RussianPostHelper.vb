' Wraps the postal service API client for outgoing mail: it builds credentials from the current
' manager's stored settings, sends address and recipient-name cleaning requests, and turns API
' codes into Russian text for display. ApiToken and UserToken are computed afresh from the
' database on every read, so HasTokens and EnsureAuthorized always reflect the stored data at that
' moment. ConfigureTokens pushes both values into RussianPostAPI and should run before any online
' call. EnsureAuthorized may open the manager properties dialog to collect missing credentials,
' then reconfigures. The remaining helpers cover registry folders and file names, envelope
' formats, archive extraction and validation messages for mail rows.
Imports System.Text
Imports log4net
Imports OBVEVO.Analytics.RussianPost
Imports OBVEVO.Analytics.RussianPost.Models


Namespace CreditorClaims
Public Class RussianPostHelper
    ''' <summary>
    ''' Shared logger; the catch blocks below write their error messages here.
    ''' </summary>
    Private Shared ReadOnly Log As ILog = LogManager.GetLogger(GetType(RussianPostHelper))

    ''' <summary>
    ''' Each read runs GetApiToken and so reloads the current manager's record; the value is never
    ''' cached.
    ''' </summary>
    Private Shared ReadOnly Property ApiToken() As String
        Get
            Return GetApiToken()
        End Get
    End Property
    ''' <summary>
    ''' Each read runs GetUserToken and reloads the manager record. HasTokens and EnsureAuthorized
    ''' therefore do up to two database lookups per check.
    ''' </summary>
    Private Shared ReadOnly Property UserToken() As String
        Get
            Return GetUserToken()
        End Get
    End Property

    ''' <summary>
    ''' Pushes both credentials into RussianPostAPI in one call. It must run after the manager's
    ''' settings change, or the API keeps the old values.
    ''' </summary>
    Public Shared Sub ConfigureTokens()
        RussianPostAPI.SetTokens(ApiToken, UserToken)
    End Sub


    ''' <summary>
    ''' Returns an empty string when the manager record is missing or has no stored token. Otherwise
    ''' the trimmed stored value is passed through DecriptString.
    ''' </summary>
    Private Shared Function GetApiToken() As String
        Dim token As String = String.Empty
        Dim managerData As OBVEVO.Data.ManagerDS = OBVEVO.Data.BO.ManagerBO.GetById(WorkspaceState.CurrentManagerId)
        If managerData.Manager.Count > 0 AndAlso managerData.Manager(0).russian_post_token <> String.Empty Then
            token = OBVEVO.Common.Util.DecriptString(managerData.Manager(0).russian_post_token.Trim)
        End If

        Return token
    End Function


    ''' <summary>
    ''' Builds a login:password pair and Base64-encodes its UTF-8 bytes. For example, login "ivan"
    ''' and password "pw" give "ivan:pw", which encodes to "aXZhbjpwdw==". The result is empty
    ''' unless both fields are non-empty.
    ''' </summary>
    Private Shared Function GetUserToken() As String
        Dim token As String = String.Empty
        Dim managerData As OBVEVO.Data.ManagerDS = OBVEVO.Data.BO.ManagerBO.GetById(WorkspaceState.CurrentManagerId)
        If managerData.Manager.Count > 0 AndAlso managerData.Manager(0).russian_post_login <> String.Empty _
                AndAlso managerData.Manager(0).russian_post_password <> String.Empty Then
            token = Convert.ToBase64String(System.Text.Encoding.UTF8.GetBytes(managerData.Manager(0).russian_post_login.Trim() & ":" & OBVEVO.Common.Util.DecriptString(managerData.Manager(0).russian_post_password.Trim())))
        End If
        Return token
    End Function

    ''' <summary>
    ''' Returns True only when both computed tokens are non-empty. OrElse skips the ApiToken lookup
    ''' when UserToken is already empty.
    ''' </summary>
    Public Shared Function HasTokens() As Boolean
        If UserToken = String.Empty OrElse ApiToken = String.Empty Then
            HasTokens = False
        Else
            HasTokens = True
        End If
    End Function
    ''' <summary>
    ''' If any of the three stored fields is empty, the user is asked whether to fill them in, and
    ''' the manager dialog opens only on Yes. Tokens are reconfigured after the dialog returns OK,
    ''' or right away when all fields are present. The result is then recomputed from the database,
    ''' so declining or cancelling returns False. A missing manager row also returns False without a
    ''' prompt.
    ''' </summary>
    Public Shared Function EnsureAuthorized(ByVal owner As System.Windows.Forms.IWin32Window) As Boolean
        Dim managerData As OBVEVO.Data.ManagerDS = OBVEVO.Data.BO.ManagerBO.GetById(WorkspaceState.CurrentManagerId)
        If managerData.Manager.Count > 0 Then
            If managerData.Manager(0).russian_post_password = String.Empty OrElse managerData.Manager(0).russian_post_login = String.Empty OrElse managerData.Manager(0).russian_post_token = String.Empty Then
                If OBVEVO.Common.Alert.YesNo(owner, "Для работы с Почтой России необходимо заполнить данные для авторизации. " & vbCrLf & vbCrLf & "Заполнить данные?") Then
                    Dim fm As New FormManagerProps(WorkspaceState.CurrentManagerId, False)
                    If fm.ShowManagerDialog() = Windows.Forms.DialogResult.OK Then
                        ConfigureTokens()
                    End If
                End If
            Else
                ConfigureTokens()
            End If
        End If
        If UserToken = String.Empty OrElse ApiToken = String.Empty Then
            EnsureAuthorized = False
        Else
            EnsureAuthorized = True
        End If
    End Function

    Public Shared Function CanUseService() As Boolean
        ' A licensed install whose license has debtors_count above zero is always refused.
        ' Otherwise the workspace must be in the supported status and its edition must not be
        ' "Lite".
        If LicenseManager2.IsLicensed AndAlso LicenseManager2.CurrentLicense IsNot Nothing AndAlso LicenseManager2.CurrentLicense.debtors_count > 0 Then
            Return False
        Else
            If WorkspaceState.GetStatusRegistred = OBVEVO.WorkContext.StatusRegistred.IsSupported And WorkspaceState.ProductEdition <> "Lite" Then
                Return True
            Else
                Return False
            End If
        End If

    End Function

    Public Shared Function IsOnlineBalanceEnabled() As Boolean
        Return RussianPostAPI.OnlineBalanceEnabled
    End Function


    ''' <summary>
    ''' Creates a new client for every call, using the link from the shared settings.
    ''' </summary>
    Private Shared Function Online() As RussianPostAPI
        Return New RussianPostAPI(OBVEVO.Common.Settings.Instance.RussianPostAPILink)
    End Function




    ''' <summary>
    ''' Rows are serialized to JSON and sent in one request. Any failure is logged with its message
    ''' and rethrown as a generic exception, so the original details survive only in the log.
    ''' </summary>
    Public Shared Function CleanAddresses(ByVal rows As List(Of OBVEVO.Data.MailOutDS.MailOutRow)) As List(Of CleanAddressResponse)
        Dim result As New List(Of CleanAddressResponse)
        Try
            Dim request As String = JsonFunctions.WriteToString(Of List(Of CleanAddressRequest))(CreateAddressRequest(rows))
            result = Online().CleanAddress(request)
        Catch ex As Exception
            Log.ErrorFormat("Ошибка проверки адрес: {0}", ex.Message)
            Throw New Exception("Ошибка проверки адрес")
        End Try
        Return result
    End Function

    ''' <summary>
    ''' Unknown quality codes are returned unchanged, so the caller always receives a displayable
    ''' string.
    ''' </summary>
    Public Shared Function GetAddressTypeDescription(ByVal qualityCode As String) As String
        Dim description As String
        Dim code As String = qualityCode
        Select Case code
            Case "GOOD" : description = "Пригоден для почтовой рассылки"
            Case "ON_DEMAND" : description = "До востребования"
            Case "POSTAL_BOX" : description = "Абонентский ящик"
            Case "UNDEF_01" : description = "Не определен регион"
            Case "UNDEF_02" : description = "Не определен город или населенный пункт"
            Case "UNDEF_03" : description = "Не определена улица"
            Case "UNDEF_04" : description = "Не определен номер дома"
            Case "UNDEF_05" : description = "Не определена квартира/офис"
            Case "UNDEF_06" : description = "Не определен"
            Case "UNDEF_07" : description = "Иностранный адрес"
            Case Else : description = qualityCode
        End Select
        Return description
    End Function

    ''' <summary>
    ''' The Else branch returns the raw code directly and skips the description variable.
    ''' </summary>
    Public Shared Function GetAddressValidationDescription(ByVal validationCode As String) As String

        Dim description As String

        Dim code As String = validationCode
        Select Case code
            Case "CONFIRMED_MANUALLY" : description = "Подтверждено контролером"
            Case "VALIDATED" : description = "Уверенное распознавание"
            Case "OVERRIDDEN" : description = "Распознан: адрес был перезаписан в справочнике"
            Case "NOT_VALIDATED_HAS_UNPARSED_PARTS" : description = "На проверку, неразобранные части"
            Case "NOT_VALIDATED_HAS_ASSUMPTION" : description = "На проверку, предположение"
            Case "NOT_VALIDATED_HAS_NO_MAIN_POINTS" : description = "На проверку, нет основных частей"
            Case "NOT_VALIDATED_HAS_NUMBER_STREET_ASSUMPTION" : description = "На проверку, предположение по улице"
            Case "NOT_VALIDATED_HAS_NO_KLADR_RECORD" : description = "На проверку, нет в КЛАДР"
            Case "NOT_VALIDATED_HOUSE_WITHOUT_STREET_OR_NP" : description = "На проверку, нет улицы или населенного пункта"
            Case "NOT_VALIDATED_HOUSE_EXTENSION_WITHOUT_HOUSE" : description = "На проверку, нет дома"
            Case "NOT_VALIDATED_HAS_AMBI" : description = "На проверку, неоднозначность"
            Case "NOT_VALIDATED_EXCEDED_HOUSE_NUMBER" : description = "На проверку, большой номер дома"
            Case "NOT_VALIDATED_INCORRECT_HOUSE" : description = "На проверку, некорректный дом"
            Case "NOT_VALIDATED_INCORRECT_HOUSE_EXTENSION" : description = "На проверку, некорректное расширение дома"
            Case "NOT_VALIDATED_FOREIGN" : description = "Иностранный адрес"
            Case "NOT_VALIDATED_DICTIONARY" : description = "На проверку, не по справочнику"
            Case Else : Return validationCode
        End Select
        Return description
    End Function

    ''' <summary>
    ''' No error handling here: serialization or network exceptions reach the caller unchanged.
    ''' </summary>
    Public Shared Function CleanSenderNames(ByVal mailData As OBVEVO.Data.MailOutDS) As List(Of CleanSenderNameResponse)
        Dim json As String = JsonFunctions.WriteToString(Of List(Of CleanSenderNameRequest))(CreateSenderNameRequest(mailData))
        Return Online().CleanSenderName(json)
    End Function

    ''' <summary>
    ''' Each request is keyed by the row's mail_id text so responses can be matched back to rows.
    ''' </summary>
    Private Shared Function CreateAddressRequest(ByVal rows As List(Of OBVEVO.Data.MailOutDS.MailOutRow)) As List(Of CleanAddressRequest)
        Dim request As New List(Of CleanAddressRequest)
        For Each row In rows
            Dim address As String = row.sender_address
            ' Every space-separated word of the comment is removed from the address. Replace
            ' removes all occurrences, including ones inside other words. Any leftover " ," is
            ' then dropped.
            If Not row.IscommentNull AndAlso Not String.IsNullOrEmpty(row.comment) Then
                For Each part In row.comment.Split(" "c)
                    If part <> String.Empty Then
                        address = address.Replace(part, "")
                    End If
                Next
                address = address.Replace(" ,", "")
            End If
            request.Add(New CleanAddressRequest(row.mail_id.ToString, address))
        Next
        Return request
    End Function

    ''' <summary>
    ''' Sends one request per row in the MailOut table, using the sender field as the name to clean
    ''' and mail_id as the key.
    ''' </summary>
    Private Shared Function CreateSenderNameRequest(ByVal mailData As OBVEVO.Data.MailOutDS) As List(Of CleanSenderNameRequest)
        Dim request As New List(Of CleanSenderNameRequest)
        For Each row In CType(mailData.MailOut, OBVEVO.Data.MailOutDS.MailOutDataTable)
            request.Add(New CleanSenderNameRequest(row.mail_id.ToString, row.sender))
        Next
        Return request
    End Function

    ''' <summary>
    ''' Builds ProcedureFolder\Корреспонденция\Реестры and creates each level that does not yet
    ''' exist. The outer folder is created first so that the inner one can be made.
    ''' </summary>
    Public Shared Function GetRegistryFolderPath(procedureId As Guid) As String
        Dim path As String = OBVEVO.Data.BO.FileStorageBO.GetProcedureFolderPath(procedureId)
        path = IO.Path.Combine(path, "Корреспонденция")
        If Not (IO.Directory.Exists(path)) Then
            IO.Directory.CreateDirectory(path)
        End If
        path = IO.Path.Combine(path, "Реестры")
        If Not (IO.Directory.Exists(path)) Then
            IO.Directory.CreateDirectory(path)
        End If
        Return path
    End Function

    ''' <summary>
    ''' Maps the envelope type to the API format code. "DL" becomes "110x220", A6 and A7 get a
    ''' sticker suffix, and unknown types give an empty string.
    ''' </summary>
    Public Shared Function GetEnvelopeFormat(ByVal envelopeType As String) As String
        Dim format As String
        Select Case envelopeType
            Case "C4"
                format = "C4"
            Case "C5"
                format = "C5"
            Case "C6"
                format = "C6"
            Case "DL"
                format = "110x220"
            Case "A6"
                format = "A6_STICKER"
            Case "A7"
                format = "A7_STICKER"
            Case Else
                format = String.Empty
        End Select
        Return format
    End Function

    ''' <summary>
    ''' Passing Nothing as the file filter extracts every entry. Failures are logged and reported as
    ''' False rather than thrown.
    ''' </summary>
    Public Shared Function ExtractArchive(archivePath As String, targetFolder As String) As Boolean
        Try
            Dim fz As New ICSharpCode.SharpZipLib.Zip.FastZip
            fz.ExtractZip(archivePath, targetFolder, Nothing)
        Catch ex As Exception
            Log.ErrorFormat("Ошибка при распаковке файла {0}", ex.Message)
            Return False
        End Try
        Return True
    End Function


    ''' <summary>
    ''' Every item is cast to MailOutRow and its declared_amount is compared with zero. The result
    ''' is True only when both zero and non-zero amounts occur. An empty list, an all-zero list or
    ''' an all-non-zero list returns False.
    ''' </summary>
    Public Shared Function HasMixedDeclaredAmounts(items As IList) As Boolean
        Dim hasNonZero As Boolean
        Dim hasZero As Boolean
        If items.Count > 0 Then
            For Each item As OBVEVO.Data.MailOutDS.MailOutRow In items
                If Convert.ToDouble(item.declared_amount) = 0 Then
                    hasZero = True
                Else
                    hasNonZero = True
                End If
            Next

        End If

        If hasNonZero = hasZero Then
            HasMixedDeclaredAmounts = False
        Else
            HasMixedDeclaredAmounts = True
        End If

    End Function

    ''' <summary>
    ''' Takes the first space-separated word and drops its first character, so "#45 batch" gives
    ''' "45". If the first word is empty, Substring throws; the error is logged and an empty string
    ''' is returned.
    ''' </summary>
    Public Shared Function GetBatchName(batchTitle As String) As String
        Dim batchName As String = String.Empty
        Try
            If batchTitle <> String.Empty Then
                batchName = batchTitle.Split(" "c)(0).Substring(1)
            End If
        Catch ex As Exception
            Log.ErrorFormat("Ошибка при получении имени партии, {0}", ex.Message)
        End Try

        Return batchName
    End Function

    ''' <summary>
    ''' Every dot in the finished name becomes a hyphen, including dots in the number, batch or
    ''' suffix. For example, number "12.3" with batch "45" and suffix "x" gives
    ''' "Реестр_Исх_12-3_партия_45_x".
    ''' </summary>
    Public Shared Function BuildRegistryFileName(number As String, batchName As String, suffix As String) As String
        Return String.Format("Реестр_Исх_{0}_партия_{1}_{2}", number, batchName, suffix).Replace(".", "-")
    End Function

    ''' <summary>
    ''' Adds one line per row whose recipient name exceeds 147 characters. It returns an empty
    ''' string when every name fits.
    ''' </summary>
    Public Shared Function GetRecipientNameErrors(rows As List(Of OBVEVO.Data.MailOutDS.MailOutRow)) As String
        Dim sb As New StringBuilder
        For Each row In rows
            If row.sender.Length > 147 Then
                sb.AppendLine(String.Format("Исходящее №{0}. Имя получателя не может превышать 147 символов.", row.mail_number))
            End If
        Next
        Return sb.ToString
    End Function

    ''' <summary>
    ''' Only the first error entry is checked. A message is produced only for the exact pair
    ''' ILLEGAL_PAYMENT_METHOD with POSTAGE_STAMPS_FRANKING; every other case, including a null
    ''' response, returns an empty string.
    ''' </summary>
    Public Shared Function GetPaymentMethodError(response As Models.errors) As String
        Dim message As String = ""
        If response IsNot Nothing AndAlso response.error_codes IsNot Nothing AndAlso response.error_codes.Any Then
            Dim codeOne As String = "ILLEGAL_PAYMENT_METHOD"
            Dim codeTwo As String = "POSTAGE_STAMPS_FRANKING"
            If response.error_codes(0).code = codeOne AndAlso response.error_codes(0).details = codeTwo Then
                message = "Способ оплаты: Франкировка доступен только для юридического лица при наличии типового договора с Почтой России"
            Else
                message = ""
            End If
        End If

        Return message
    End Function

End Class
End Namespace
