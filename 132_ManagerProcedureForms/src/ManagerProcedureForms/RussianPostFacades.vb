Imports OBVEVO.Analytics.RussianPost.Models
Imports OBVEVO.Common
Imports OBVEVO.Data
Imports OBVEVO.Data.BO
Imports OBVEVO.Data.BO.Mail
Imports OBVEVO.WorkContext
Imports OBVEVO.Common.Util
Imports OBVEVO.Analytics.RussianPost
Imports System.Text
Imports System.IO
Imports ICSharpCode.SharpZipLib.Zip

Namespace ManagerProcedureForms

Public Class RussianPostBatchService

   Private Shared ReadOnly log As log4net.ILog = log4net.LogManager.GetLogger(GetType(RussianPostBatchService))
   ''' <summary>
   ''' Runs once, on the first use of this class. It takes the tokens of the manager current at that
   ''' moment. After the credentials change, ApplyTokens has to be called again, as EnsureAuthorized
   ''' does.
   ''' </summary>
   Shared Sub New()
      RussianPostHelper.ApplyTokens()
   End Sub
   ''' <summary>
   ''' создание партии (создание отправлений в тестконтуре)
   ''' </summary>
   ''' <param name="shipmentIds">список реестров для создания отправлений</param>
   ''' <param name="registryId">идентификатор реестра корреспонденции</param>
   ''' <param name="sendOnDate">дата приёма отправлений в партии</param>
   ''' <returns>результат создания партии</returns>
   Public Shared Function CreateBatch2(shipmentIds As List(Of String), registryId As Guid, sendOnDate As Date) As BatchResponse
      Dim batchResponse = New BatchResponse
      Try
         Dim credentials = JsonFunctions.WriteToString(shipmentIds)
         ' The service expects the date as year-month-day, with month and day padded to two
         ' digits.
         batchResponse = GetRussianPostService.CreateBatch(credentials, sendOnDate.ToString("yyyy-MM-dd"))

         ' Only the first returned id is stored on the registry. With no ids, the registry is left
         ' unchanged.
         If (batchResponse.result_ids.Count > 0) Then
            ' сохраняем в реестр идентификатор пересылки почты
            MailRegistryBO.UpdateRussianPostIdByRegistryId(batchResponse.result_ids(0).ToString(), registryId)
         End If

      Catch ex As Exception
         ' This logs the response as it stood when the error happened. If CreateBatch itself
         ' threw, this is the empty object from the start of the method.
         Dim logDetailsMsg = JsonFunctions.WriteToString(batchResponse)
         log.ErrorFormat("Ошибка создания партии: {0}", logDetailsMsg)
         ' Callers get only this generic message. The details are in the log.
         Throw New Exception("Ошибка создания партии")
      End Try

      Return batchResponse
   End Function
   ''' <summary>
   ''' Вызывает операцию создания электронной формы Ф103 из партии для one-club-ресурса
   ''' </summary> 
   ''' <param name="batchName">Имя партии</param>
   ''' <returns></returns>
   Public Shared Function CheckinBatch(batchName As String) As CheckinResponse
      Try
         ' Returns the service answer as is. Only exceptions are wrapped.
         Return GetRussianPostService.BatchCheckin(batchName)
      Catch ex As Exception
         log.ErrorFormat("Ошибка при подготовке и отправке электронной формы Ф103: {0}", ex.Message)
         Throw New Exception("Ошибка при подготовке и отправке электронной формы Ф103")
      End Try
   End Function
   ''' <summary>
   ''' Удаляет отправления из партии
   ''' </summary>
   ''' <param name="shipmentIds">список реестров, отправления которых необходимо удалить из партии</param>
   ''' <returns>список отправлений, которые удалены из партии</returns>
   Public Shared Function RemoveShipmentsFromBatch(shipmentIds As List(Of String)) As ShipmentResponse
      Dim shipmentResponse = New ShipmentResponse
      Try
         Dim credentials = JsonFunctions.WriteToString(shipmentIds)
         shipmentResponse = GetRussianPostService.DeleteShipmentsFromBatch(credentials)
      Catch ex As Exception
         log.ErrorFormat("Ошибка при удалении отправления из партии {0}", ex.Message)
         Throw New Exception("Ошибка при удалении отправления из партии")
      End Try
      Return shipmentResponse
   End Function

   ''' <summary>
   ''' Проставляет дату отправления для партии 
   ''' </summary>
   ''' <param name="batchName">имя партии</param>
   ''' <param name="month">месяц</param>
   ''' <param name="day">день</param>
   ''' <param name="year">год</param>
   Public Shared Sub SetSendingDate(batchName As String, month As Integer, day As Integer, year As Integer)
      ' There is no error handling here. Service exceptions reach the caller unchanged, unlike the
      ' other methods.
      GetRussianPostService.SetSendingDateForBatch(batchName, month, day, year)
   End Sub

   ''' <summary>
   ''' Получает zip-файл с реестром партии, сохраняет его и разархивирует его содержимое
   ''' в подпапку Реестры папки ЗК с указанным именем папки
   ''' </summary>
   ''' <param name="registryId">Идентификатор реестра корреспонденции</param>
   ''' <param name="batchName">Имя партии, по которой необходимо скачать файлы,</param>
   ''' <param name="reportDirectory">Имя папки в которую будут разархивированны файлы с реестрами</param>
   ''' <returns></returns>
   Public Shared Function DownloadBatchFiles(registryId As Guid, batchName As String, reportDirectory As String) As Boolean

      Dim zipFileName As String = String.Empty
      Dim result As Boolean = False
      Dim archiveFolderPath = String.Empty

      Try
         Dim service = GetRussianPostService()
         Dim reestryFolderPath = RussianPostHelper.GetRegistryFolder(registryId)
         zipFileName = service.GetZipFilesForBatch(reestryFolderPath, batchName, reportDirectory)
         ' An empty name means nothing was received. The result stays False and no dialog is
         ' shown.
         If zipFileName <> String.Empty Then
            Dim tmpZipFileName As String = zipFileName
            ' Files are unpacked into a subfolder named after the batch, inside the registry
            ' folder.
            archiveFolderPath = Path.Combine(reestryFolderPath, batchName)
            result = RussianPostHelper.ExtractZip2(tmpZipFileName, archiveFolderPath)
            If result Then
               ' The archive is deleted only after a successful extraction, so a failed one leaves
               ' the zip in place.
               File.Delete(tmpZipFileName)
            End If
         End If
         If result Then
            Dim mess = String.Format("Файлы успешно сохранёны в: {0}{1}{1}Открыть папку с файлами?", archiveFolderPath, vbCrLf)
            ' The dialog has no owner window, so this method has to run on the UI thread.
            If Alert.YesNo(Nothing, mess, "") Then
               Process.Start(archiveFolderPath)
            End If
         End If
      Catch ex As Exception
         log.ErrorFormat("Ошибка получения файлов: {0}", ex.Message)
         Throw New Exception("Ошибка получения файлов")
      End Try

      Return result
   End Function
   ''' <summary>
   ''' Загружает заказы партии из Почты
   ''' </summary>
   ''' <param name="batchName">Имя партии</param>
   ''' <param name="closeDate">Дата закрытия реестра корреспонденции</param>
   ''' <param name="registryAccount">Номер счёта реестра корреспонденции</param>
   ''' <param name="registryId">Идентификатор реестра корреспонденции</param>
   ''' <returns>Список отправлений принятых ПОЧТОЙ РОССИИ по партии</returns>
   Public Shared Function GetBatchShipments(batchName As String, closeDate As String, registryAccount As String,
                                            registryId As Guid) As List(Of ShipmentRequest)
      Dim lstShipmentRequest As New List(Of ShipmentRequest)

      Try
         Dim service = GetRussianPostService()
         lstShipmentRequest = service.GetShipmentsByBatchName(batchName)

         Dim batch = service.GetBatchByName(batchName)

         ' посчитаем сумму 
         ' товар + НДС (руб) 
         Dim sum As Double = 0
         For Each itemCard In lstShipmentRequest
            ' Amounts are summed unscaled. They are divided by 100 to get the roubles shown in the
            ' summary. For example, 4500 + 900 = 5400, saved as 54.
            Dim itemSum As Double = itemCard.total_rate_wo_vat + itemCard.total_vat

            ' сохраняем информацию по отправлению
            MailOutBO.UpdateRussianPostInfoByRussianPostId(itemCard.barcode, itemSum / 100, itemCard.id)

            sum += itemSum
         Next

         ' The division is done once, after the loop, so the total is built from the unscaled
         ' values.
         sum = sum / 100.0
         Dim batchInfo As String

         ' The text starts with "№", then the batch name, then a space. ExtractBatchName depends
         ' on this layout to read the name back, so the batch name must not contain spaces.
         batchInfo = String.Format("№{0} Сдача в {1} - {2} {3} отправления {4} руб.", batch.batch_name, batch.postoffice_name, batch.list_number_date, batch.shipment_count, sum.ToString())

         ' сохраняем в реестр информацию 
         ' о пересылке почты и доставке
         MailRegistryBO.UpdateRussianPostInfoByRegistryId(sum, batchInfo, closeDate, registryAccount, registryId)

      Catch ex As Exception
         log.ErrorFormat("Ошибка получения заказов партии: {0}", ex.Message)
         Throw New Exception("Ошибка получения заказов партии")
      End Try

      Return lstShipmentRequest
   End Function
   ''' <summary>
   ''' Получение доступных отделений приёма
   ''' </summary>
   ''' <returns>список доступных отделений приёма</returns>
   Public Shared Function GetUserShippingPoints2() As List(Of UserShippingPoint)
      Try
         Dim service = GetRussianPostService()
         Return service.GetUserShippingPoints()
      Catch ex As Exception
         log.ErrorFormat("Ошибка при получении списка отделений приёма: {0}", ex.Message)
         Throw New Exception("Ошибка при получении списка отделений приёма")
      End Try
   End Function
   ''' <summary>
   ''' Получение интерфейса сервиса
   ''' </summary>     
   ''' <returns></returns>
   Private Shared Function GetRussianPostService() As RussianPostAPI
      ' A new client is made on each call. The tokens are set through the type, not on an
      ' instance.
      Return New RussianPostAPI(OBVEVO.Common.Settings.Instance.RussianPostAPILink)
   End Function

End Class

''' <summary>
''' Функции для серверных вызовов в Почта России
''' </summary>
Public Class RussianPostHelper

   Private Shared ReadOnly log As log4net.ILog = log4net.LogManager.GetLogger(GetType(RussianPostHelper))
   ''' <summary>
   ''' Every read of this property, and of UserToken, queries the manager record again. So HasTokens
   ''' reads the database twice.
   ''' </summary>
   Private Shared ReadOnly Property ApiToken() As String
      Get
         Return GetApiToken()
      End Get
   End Property
   Private Shared ReadOnly Property UserToken() As String
      Get
         Return GetUserToken()
      End Get
   End Property

   ''' <summary>
   '''  Установка токенов пользователя и программы
   ''' </summary>
   ''' <remarks>вызывать каждый раз при создании экземпляра</remarks>
   Public Shared Sub ApplyTokens()
      ' Both tokens are read from the manager record at the moment of the call.
      OBVEVO.Analytics.RussianPost.RussianPostAPI.SetTokens(ApiToken, UserToken)
   End Sub

   ''' <summary>
   ''' Получение токена программы
   ''' </summary>
   ''' <returns>токен программы в Почта России</returns> 
   Private Shared Function GetApiToken() As String
      Dim token = String.Empty
      Dim managerDS = ManagerBO.GetById(WorkspaceState.CurrentManagerId)
      If managerDS.Manager.Count > 0 AndAlso managerDS.Manager(0).russian_post_token <> String.Empty Then
         ' The stored token is encrypted. A missing manager row or an empty column gives an empty
         ' token.
         token = Util.DecriptString(managerDS.Manager(0).russian_post_token.Trim())
      End If
      Return token
   End Function

   ''' <summary>
   ''' Получение токена пользователя
   ''' </summary>
   ''' <returns>токен пользователя в Почта России</returns>
   Private Shared Function GetUserToken() As String
      Dim token = String.Empty
      Dim managerDS = ManagerBO.GetById(WorkspaceState.CurrentManagerId)
      If managerDS.Manager.Count > 0 AndAlso managerDS.Manager(0).russian_post_login <> String.Empty AndAlso managerDS.Manager(0).russian_post_password <> String.Empty Then
         ' Builds a "login:password" pair in UTF-8 and encodes it in Base64. For example, login
         ' "a" and password "b" give "a:b", which becomes "YTpi". The password is stored encrypted
         ' and is decrypted first.
         token = Convert.ToBase64String(Encoding.UTF8.GetBytes(managerDS.Manager(0).russian_post_login.Trim() + ":" + Util.DecriptString(managerDS.Manager(0).russian_post_password.Trim())))
      End If
      Return token
   End Function

   ''' <summary>
   ''' Проверка наличия токенов для работы с АПИ
   ''' </summary>
   ''' <returns></returns>
   Public Shared Function HasTokens() As Boolean
      If UserToken = String.Empty OrElse ApiToken = String.Empty Then
         Return False
      Else
         Return True
      End If
   End Function

   ''' <summary>
   ''' Проверяем наличие данных для авторизации
   ''' </summary>
   ''' <param name="owner"></param>
   ''' <returns></returns>
   Public Shared Function EnsureAuthorized(owner As IWin32Window) As Boolean
      Dim managerDS = ManagerBO.GetById(WorkspaceState.CurrentManagerId)
      If managerDS.Manager.Count > 0 Then
         ' Checks the stored values before decryption. If any one of the three is empty, the user
         ' is asked to fill them in.
         If managerDS.Manager(0).russian_post_password = String.Empty OrElse managerDS.Manager(0).russian_post_login = String.Empty OrElse managerDS.Manager(0).russian_post_token = String.Empty Then
            If Alert.YesNo(owner, "Для работы с Почтой России необходимо заполнить данные для авторизации. " & vbCrLf & vbCrLf & "Заполнить данные?") Then
               Dim new_form As Form = New FormManagerProps(WorkspaceState.CurrentManagerId, False)
               ' Tokens are reapplied only when the properties dialog closes with OK. If it is
               ' cancelled, the earlier tokens stay set.
               If new_form.ShowDialog() = DialogResult.OK Then ApplyTokens()
            End If
         Else
            ApplyTokens()
         End If
      End If

      ' Reads the tokens again, so values saved in the dialog are counted. If there is no manager
      ' row, the result is False.
      If UserToken = String.Empty OrElse ApiToken = String.Empty Then
         Return False
      Else
         Return True
      End If
   End Function

   ''' <summary>
   ''' Проверяем можно ли редактировать сопровод документ
   ''' </summary>
   ''' <returns></returns>
   Public Shared Function IsServiceAllowed() As Boolean
      ' A license with a positive debtors_count blocks the service, whatever the registration
      ' status is.
      If LicenseManager2.IsLicensed AndAlso Not LicenseManager2.CurrentLicense Is Nothing AndAlso LicenseManager2.CurrentLicense.debtors_count > 0 Then
         Return False
      Else
         ' Also requires supported registration and not the lite edition.
         If WorkspaceState.GetStatusRegistred = StatusRegistred.IsSupported AndAlso Not Common.g_IsLite Then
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
   ''' Получение интерфейса сервиса
   ''' </summary>     
   ''' <returns></returns>
   Private Shared Function GetRussianPostService() As RussianPostAPI
      Return New RussianPostAPI(OBVEVO.Common.Settings.Instance.RussianPostAPILink)
   End Function
   ''' <summary>
   ''' Проверка адресов получателей
   ''' </summary>
   ''' <param name="lstMailOutRow">список исходящих писем</param>     
   ''' <returns>результат проверки адресов получателей</returns>
   Public Shared Function CleanAddresses(lstMailOutRow As List(Of MailOutDS.MailOutRow)) As List(Of CleanAddressResponse)
      Dim cleanAdressed = New List(Of CleanAddressResponse)
      Try
         Dim credentials = JsonFunctions.WriteToString(GetCleanAddressRequests(lstMailOutRow))
         cleanAdressed = GetRussianPostService().CleanAddress(credentials)
      Catch ex As Exception
         log.ErrorFormat("Ошибка проверки адрес: {0}", ex.Message)
         Throw New Exception("Ошибка проверки адрес")
      End Try
      Return cleanAdressed
   End Function

   ''' <summary>
   ''' Возвращает результат проверки адреса
   ''' </summary>
   ''' <param name="validity"></param>
   ''' <returns></returns>
   Public Shared Function DescribeDeliveryType(validity As String) As String

      Select Case validity
         Case "GOOD"
            Return "Пригоден для почтовой рассылки"
         Case "ON_DEMAND"
            Return "До востребования"
         Case "POSTAL_BOX"
            Return "Абонентский ящик"
         Case "UNDEF_01"
            Return "Не определен регион"
         Case "UNDEF_02"
            Return "Не определен город или населенный пункт"
         Case "UNDEF_03"
            Return "Не определена улица"
         Case "UNDEF_04"
            Return "Не определен номер дома"
         Case "UNDEF_05"
            Return "Не определена квартира/офис"
         Case "UNDEF_06"
            Return "Не определен"
         Case "UNDEF_07"
            Return "Иностранный адрес"
         Case Else
            ' Unknown codes are returned unchanged, so new service values are still shown.
            Return validity
      End Select

   End Function

   ''' <summary>
   ''' Получение результата проверки адреса
   ''' </summary>
   ''' <param name="quality"></param>
   ''' <returns></returns>
   Public Shared Function DescribeValidationStatus(quality As String) As String
      Select Case quality
         Case "CONFIRMED_MANUALLY"
            Return "Подтверждено контролером"
         Case "VALIDATED"
            Return "Уверенное распознавание"
         Case "OVERRIDDEN"
            Return "Распознан: адрес был перезаписан в справочнике"
         Case "NOT_VALIDATED_HAS_UNPARSED_PARTS"
            Return "На проверку, неразобранные части"
         Case "NOT_VALIDATED_HAS_ASSUMPTION"
            Return "На проверку, предположение"
         Case "NOT_VALIDATED_HAS_NO_MAIN_POINTS"
            Return "На проверку, нет основных частей"
         Case "NOT_VALIDATED_HAS_NUMBER_STREET_ASSUMPTION"
            Return "На проверку, предположение по улице"
         Case "NOT_VALIDATED_HAS_NO_KLADR_RECORD"
            Return "На проверку, нет в КЛАДР"
         Case "NOT_VALIDATED_HOUSE_WITHOUT_STREET_OR_NP"
            Return "На проверку, нет улицы или населенного пункта"
         Case "NOT_VALIDATED_HOUSE_EXTENSION_WITHOUT_HOUSE"
            Return "На проверку, нет дома"
         Case "NOT_VALIDATED_HAS_AMBI"
            Return "На проверку, неоднозначность"
         Case "NOT_VALIDATED_EXCEDED_HOUSE_NUMBER"
            Return "На проверку, большой номер дома"
         Case "NOT_VALIDATED_INCORRECT_HOUSE"
            Return "На проверку, некорректный дом"
         Case "NOT_VALIDATED_INCORRECT_HOUSE_EXTENSION"
            Return "На проверку, некорректное расширение дома"
         Case "NOT_VALIDATED_FOREIGN"
            Return "Иностранный адрес"
         Case "NOT_VALIDATED_DICTIONARY"
            Return "На проверку, не по справочнику"
         Case Else
            ' Unknown codes are returned unchanged.
            Return quality
      End Select

   End Function

   ''' <summary>
   ''' Проверка наименование получателей
   ''' </summary>
   ''' <param name="mailOutDS">исходящие письма</param>
   ''' <returns></returns>
   Public Shared Function CleanSenderNames(mailOutDS As MailOutDS) As List(Of CleanSenderNameResponse)
      ' There is no error handling here. Exceptions reach the caller unchanged.
      Dim DataString = JsonFunctions.WriteToString(GetCleanSenderNamesRequests(mailOutDS))
      Return GetRussianPostService().CleanSenderName(DataString)
   End Function
   ''' <summary>       
   ''' Подготавливает список адресов для Почта России
   ''' </summary>     
   ''' <param name="lstMailOutRow"></param>
   ''' <returns></returns>
   Private Shared Function GetCleanAddressRequests(lstMailOutRow As List(Of MailOutDS.MailOutRow)) As List(Of CleanAddressRequest)
      Dim lstCleanAddressRequest As New List(Of CleanAddressRequest)
      For Each row In lstMailOutRow
         Dim fullAddress = row.sender_address
         ' Each space-separated word of the comment is removed everywhere it occurs in the
         ' address, including inside longer words.
         If Not row.IscommentNull() AndAlso Not String.IsNullOrEmpty(row.comment) Then
            Dim temp = row.comment.Split(" "c)
            For Each part In temp
               If part <> String.Empty Then
                  fullAddress = fullAddress.Replace(part, "")
               End If
            Next
            ' Removing the words can leave a " ," behind, and that whole pair is dropped. So "Main
            ' St 5 attn Bob , City" with comment "attn Bob" becomes "Main St 5  City".
            fullAddress = fullAddress.Replace(" ,", "")
         End If

         ' The mail id is the request id, so each answer can be matched back to its outgoing
         ' letter.
         lstCleanAddressRequest.Add(New CleanAddressRequest(row.mail_id.ToString, fullAddress))
      Next
      Return lstCleanAddressRequest
   End Function
   ''' <summary>
   ''' Подготавливает наименования получателей для проверки на Почта России
   ''' </summary>
   ''' <param name="mailOutDS"></param>
   ''' <returns></returns>
   Private Shared Function GetCleanSenderNamesRequests(mailOutDS As MailOutDS) As List(Of CleanSenderNameRequest)
      Dim lstCleanSenderNameRequest As New List(Of CleanSenderNameRequest)
      For Each row As MailOutDS.MailOutRow In mailOutDS.MailOut
         lstCleanSenderNameRequest.Add(New CleanSenderNameRequest(row.mail_id.ToString, row.sender))
      Next
      Return lstCleanSenderNameRequest
   End Function
   ''' <summary>
   ''' Папка с Реестрами в Корреспонденции Почта России
   ''' </summary>
   ''' <returns></returns>
   Public Shared Function GetRegistryFolder(registryId As Guid) As String
      ' Both subfolders are created when they are missing, so the returned path always exists.
      Dim zkReestrFolder = FileStorageBO.GetProcedureFolderPath(registryId)

      zkReestrFolder = System.IO.Path.Combine(zkReestrFolder, "Корреспонденция")
      If Not System.IO.Directory.Exists(zkReestrFolder) Then
         System.IO.Directory.CreateDirectory(zkReestrFolder)
      End If

      zkReestrFolder = System.IO.Path.Combine(zkReestrFolder, "Реестры")
      If Not System.IO.Directory.Exists(zkReestrFolder) Then
         System.IO.Directory.CreateDirectory(zkReestrFolder)
      End If

      Return zkReestrFolder
   End Function

   ''' <summary>
   ''' Matches the value as an envelope code. DL maps to "110x220", and an unknown code gives an
   ''' empty string.
   ''' </summary>
   Public Shared Function GetEnvelopeFormat(batchName As String) As String

      Select Case batchName
         Case "C4" : Return "C4"
         Case "C5" : Return "C5"
         Case "C6" : Return "C6"
         Case "DL" : Return "110x220"
         Case "A6" : Return "A6_STICKER"
         Case "A7" : Return "A7_STICKER"
         Case Else
            Return String.Empty
      End Select
   End Function

   ''' <summary>
   ''' Распаковывает архив с реестрами в папку
   ''' </summary>
   ''' <param name="filePath">Файл который нужно распаковать</param>
   ''' <param name="folderPath">Папка где нужно распаковать файл</param>
   ''' <returns></returns>
   Public Shared Function ExtractZip2(filePath As String, folderPath As String) As Boolean
      Try
         Dim fz = New FastZip()
         ' A Nothing filter extracts every entry. Errors are logged and reported as False, not
         ' thrown.
         fz.ExtractZip(filePath, folderPath, Nothing)
      Catch ex As Exception
         log.ErrorFormat("Ошибка при распаковке файла {0}", ex.Message)
         Return False
      End Try
      Return True
   End Function

   ''' <summary>
   ''' Проверка стоимоси объявленной зачения для отправлений
   ''' </summary>
   ''' <param name="shipments"></param>
   ''' <returns></returns>
   Public Shared Function HasMixedDeclaredAmounts(shipments As System.Collections.IList) As Boolean
      Dim hasDeclared As Boolean, hasZero As Boolean
      ' An empty list leaves both flags False, so the result is False.
      If shipments.Count > 0 Then
         For Each shipmentRow As MailOutDS.MailOutRow In shipments
            If Convert.ToDouble(shipmentRow.declared_amount) = 0 Then
               hasZero = True
            Else
               hasDeclared = True
            End If
         Next
      End If

      ' The result is True only when zero and non-zero amounts are both present. For example, 0
      ' and 100 give True, while 0 and 0, or 50 and 100, give False.
      If hasDeclared = hasZero Then
         Return False
      End If

      Return True
   End Function

   ''' <summary>
   ''' Получает имя партии
   ''' </summary>
   ''' <param name="s">имя партии и текст</param>
   ''' <returns>Имя партии по которой можно находить заказы</returns>
   Public Shared Function ExtractBatchName(s As String) As String
      Dim result As String = String.Empty
      Try
         If s <> String.Empty Then
            ' Takes the first space-separated token and drops its first character, the "№". For
            ' example, "№123 Сдача в ..." gives "123". If the text starts with a space, Substring
            ' fails. The error is logged and an empty string is returned.
            result = s.Split(" "c)(0).Substring(1)
         End If
      Catch ex As Exception
         log.ErrorFormat("Ошибка при получении имени партии, {0}", ex.Message)
      End Try
      Return result
   End Function

   ''' <summary>
   ''' Получение имени zip-файла
   ''' </summary>
   ''' <param name="reestrNumber">номер реестра</param>
   ''' <param name="batchName">имя партии</param>
   ''' <param name="today">текущая дата</param>
   ''' <returns></returns>
   Public Shared Function BuildRegistryFileName(reestrNumber As String, batchName As String, today As String) As String
      ' Every dot in any of the three parts becomes a dash. For example, number "12.1" gives
      ' "12-1".
      Return String.Format("Реестр_Исх_{0}_партия_{1}_{2}", reestrNumber, batchName, today).Replace(".", "-")
   End Function

   ''' <summary>
   ''' Текст ошибки проверки длинны наименования
   ''' </summary>     
   ''' <param name="lstMailOutRow"></param>
   ''' <returns></returns>
   Public Shared Function ValidateRecipientNames(lstMailOutRow As List(Of MailOutDS.MailOutRow)) As String
      Dim sb As New StringBuilder
      For Each row In lstMailOutRow
         ' Every row over the 147-character limit is listed. An empty result means all names fit.
         If (row.sender.Length > 147) Then
            sb.AppendLine(String.Format("Исходящее №{0}. Имя получателя не может превышать 147 символов.", row.mail_number))
         End If
      Next row
      Return sb.ToString()
   End Function
   ''' <summary>
   ''' Форматирование текста ошибок сервиса
   ''' </summary>
   ''' <param name="errors">Ошибки от сервиса</param>
   ''' <returns>Текст ошибок</returns>
   Public Shared Function DescribePaymentError(errors As errors) As String
      ' Missing or empty error data gives an empty string.
      If IsNothing(errors) OrElse IsNothing(errors.error_codes) OrElse Not errors.error_codes.Any() Then
         Return ""
      End If

      Dim illegalPaymentMethodCode = "ILLEGAL_PAYMENT_METHOD"
      Dim stampsDetails = "POSTAGE_STAMPS_FRANKING"
      ' Only the first error code is checked. Only the franking case gets a message, and all
      ' others give an empty string.
      If errors.error_codes(0).code = illegalPaymentMethodCode AndAlso errors.error_codes(0).details = stampsDetails Then
         Return "Способ оплаты: Франкировка доступен только для юридического лица при наличии типового договора с Почтой России"
      Else
         Return ""
      End If
   End Function
End Class
End Namespace
