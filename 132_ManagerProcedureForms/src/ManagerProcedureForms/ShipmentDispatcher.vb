' Builds postal shipment requests from mail-out rows and sends them to the Russian Post API as one
' JSON batch. CreateShipments makes an order number for each row and has CreateShipmentRequest map
' that row and its cleaned address into a request. It then serializes the whole list and submits
' it in a single call. If the reply lists both created ids and errors, the created shipments are
' deleted so the batch is not left partly created, and Nothing is returned.
Imports OBVEVO.Data.MailOutDS
Imports OBVEVO.Analytics.RussianPost.Models
Imports Exchange
Imports Accounting

Namespace ManagerProcedureForms


    Public Class ShipmentDispatcher

        Private Shared _log As log4net.ILog

        ''' <summary>
        ''' Runs once, before the class is first used, so the logger and the
        ''' RussianPostHelper.ApplyTokens call are done before any CreateShipments call.
        ''' </summary>
        Shared Sub New()
            _log = log4net.LogManager.GetLogger(GetType(ShipmentDispatcher))
            RussianPostHelper.ApplyTokens()
        End Sub

        Public Shared Function CreateShipments(
            ByVal mailRows As List(Of MailOutRow),
             ByVal cleanAddresses As List(Of CleanAddressResponse),
              ByVal noticeType As String,
            ByVal orderPrefix As String, ByVal postOfficeCode As String, ByVal paymentMethod As String, ByVal deliveryOptions As PostalMailHelper.ReturnOption, ByVal mailFormat As PostalMailHelper.MailCategory) As ShipmentResponse
            Try
                Dim requests = New List(Of ShipmentRequest)
                For Each row In mailRows
                    ' Joins the row's mail number and the prefix; for example, mail number 15 with
                    ' prefix "A" gives "15@A".
                    Dim orderNum = String.Format("{0}@{1}", row.mail_number, orderPrefix)

                    requests.Add(ShipmentDispatcher.CreateShipmentRequest(row, cleanAddresses, noticeType, orderNum, postOfficeCode, paymentMethod, deliveryOptions, mailFormat))
                Next
                Dim response = OBVEVO.Analytics.RussianPost.RussianPostAPI.CreateShipment(Newtonsoft.Json.JsonConvert.SerializeObject(requests))
                ' Only a mixed reply triggers the delete. A reply with errors but no ids, or ids
                ' but no errors, is returned as it is.
                If response.ResultIdList.Any() AndAlso response.ErrorList.Any() Then
                    OBVEVO.Analytics.RussianPost.RussianPostAPI.DeleteShipments(Newtonsoft.Json.JsonConvert.SerializeObject(response.ResultIdList))
                    Return Nothing
                End If
                Return response
            Catch ex As Exception
                _log.ErrorFormat("Ошибка создания заказа: {0}", ex.Message)
                Throw New Exception("Ошибка создания заказа")
            End Try
        End Function

        Private Shared Function CreateShipmentRequest(
            ByVal row As MailOutRow,
            ByVal cleanAddresses As List(Of CleanAddressResponse),
            ByVal noticeType As String,
            ByVal orderNum As String, ByVal postOfficeCode As String, ByVal paymentMethod As String, ByVal deliveryOptions As PostalMailHelper.ReturnOption, ByVal mailFormat As PostalMailHelper.MailCategory) As ShipmentRequest
            ' Finds the cleaned address whose id equals the row's mail_id as a string. If none
            ' matches, address is Nothing and the first read of its fields below raises
            ' NullReferenceException.
            Dim address = (From m In cleanAddresses
                           Where m.id = row.mail_id.ToString()).FirstOrDefault()

            Dim request = New ShipmentRequest()

            ' A notice type not listed here sets no notice flag.
            Select Case noticeType
                Case "simple_notice"
                    request.with_simple_notice = True
                Case "order_notice"
                    request.with_order_of_notice = True
                Case "electronic_notice"
                    request.with_electronic_notice = True
                Case "uzeuv_notice"
                    request.with_uzeuv_notice = True
            End Select

            ' A category not listed here leaves mail_type and mail_category unset.
            Select Case mailFormat
                Case PostalMailHelper.MailCategory.SimpleLetter
                    request.mail_type = "LETTER"
                    request.mail_category = "SIMPLE"
                Case PostalMailHelper.MailCategory.OrderedLetter
                    request.mail_type = "LETTER"
                    request.mail_category = "ORDERED"
                Case PostalMailHelper.MailCategory.PremiumOrderedLetter
                    request.mail_type = "LETTER_CLASS_1"
                    request.mail_category = "ORDERED"
                Case PostalMailHelper.MailCategory.SimpleParcel
                    request.mail_type = "BANDEROL"
                    request.mail_category = "SIMPLE"
                Case PostalMailHelper.MailCategory.OrderedParcel
                    request.mail_type = "BANDEROL"
                    request.mail_category = "ORDERED"
            End Select

            ' A non-zero declared amount replaces the category chosen above and stores the insured
            ' value in hundredths; for example, 150.25 becomes 15025.
            If Convert.ToDouble(row.declared_amount) <> 0 Then
                request.insr_value = Convert.ToInt32(row.declared_amount * 100D)
                request.mail_category = "WITH_DECLARED_VALUE"
            End If

            ' The default payment is cashless when a value is declared and stamp otherwise. A
            ' method passed in by the caller is kept as it is.
            If Convert.ToDouble(row.declared_amount) <> 0 Then
                If String.IsNullOrEmpty(paymentMethod) Then
                    paymentMethod = "cashless"
                End If
            Else
                If String.IsNullOrEmpty(paymentMethod) Then
                    paymentMethod = "stamp"
                End If
            End If

            ' A method name not listed here leaves payment_method unset.
            Select Case paymentMethod
                Case "franking"
                    request.payment_method = RussianPostPaymentMethods.franking.ToString()
                Case "stamp"
                    request.payment_method = RussianPostPaymentMethods.stamp.ToString()
                Case "online_payment_mark"
                    request.payment_method = RussianPostPaymentMethods.online_payment_mark.ToString()
                Case "cashless"
                    request.payment_method = RussianPostPaymentMethods.cashless.ToString()
            End Select

            request.NoReturn = PostalMailHelper.GetReturnFlag(deliveryOptions)
            ' An unsupported envelope size throws here, and CreateShipments logs that and raises
            ' it again.
            request.envelope_type = GetEnvelopeType(row.type_envelope)
            request.recipient_name = row.sender
            request.mail_direct = 643
            request.address_type_to = address.address_type
            ' CInt converts the index text, so a non-numeric index throws.
            request.index_to = CInt(address.index)
            request.region_to = address.region
            request.location_to = address.location
            request.area_to = address.area
            request.place_to = address.place
            request.street_to = address.street
            request.num_address_type_to = address.num_address_type
            request.house_to = address.house
            request.letter_to = address.letter
            request.room_to = address.room
            request.slash_to = address.slash
            request.building_to = address.building
            request.corpus_to = address.corpus
            request.office_to = address.office
            request.mass = row.weight
            request.order_num = orderNum
            request.postOfficeCode = postOfficeCode
            ' A null comment column becomes an empty string instead of going through the typed
            ' accessor, which would raise on a null value.
            request.comment = If(row.Isrussian_post_commentNull(), String.Empty, row.russian_post_comment)

            Return request
        End Function

        ''' <summary>
        ''' Returns only the six listed sizes unchanged. Any other value, including Nothing, throws
        ''' NotSupportedException.
        ''' </summary>
        Private Shared Function GetEnvelopeType(ByVal envelopeType As String) As String
            Select Case envelopeType
                Case "C4"
                    Return "C4"
                Case "C5"
                    Return "C5"
                Case "C6"
                    Return "C6"
                Case "DL"
                    Return "DL"
                Case "A6"
                    Return "A6"
                Case "A7"
                    Return "A7"
                Case Else
                    Throw New NotSupportedException("Не поддерживается тип конверта")
            End Select
        End Function

    End Class

End Namespace
