' Builds postal shipment orders from mail-out rows and cleaned addresses, then submits them to the
' Russian Post API as one batch. CreateShipments turns each row into a request through
' CreateShipmentRequest, which maps notice type, mail category, declared value, payment method,
' envelope and the matched address onto the request. The whole list is serialized to JSON and sent
' in a single call. If the response holds both created ids and errors, the created shipments are
' deleted and Nothing is returned. The shared constructor configures API tokens once, before the
' class is first used.
Imports Accounting
Imports OBVEVO.Analytics.RussianPost
Imports OBVEVO.Analytics.RussianPost.Models
Imports OBVEVO.Data
Imports log4net
Imports Newtonsoft.Json


Namespace CreditorClaims
Public Class ShipmentService

    Private Shared Logger As ILog = LogManager.GetLogger(GetType(ShipmentService))

    ''' <summary>
    ''' Runs once before any shared member is first used, so tokens are set before the first API
    ''' call.
    ''' </summary>
    Shared Sub New()
        RussianPostHelper.ConfigureTokens()
    End Sub

    Public Shared Function CreateShipments(mailRows As List(Of MailOutDS.MailOutRow), addresses As List(Of CleanAddressResponse), noticeType As String, orderSuffix As String, postOfficeCode As String, paymentMethod As String, returnOption As PostalMailHelper.ReturnOption, category As PostalMailHelper.MailCategory) As ShipmentResponse
        Try
            Dim requests As List(Of ShipmentRequest) = New List(Of ShipmentRequest)()

            For Each row In mailRows
                ' Row mail_number 123 with suffix "B7" gives order number "123@B7".
                Dim orderNumber As String = $"{row.mail_number}@{orderSuffix}"
                requests.Add(CreateShipmentRequest(row, addresses, noticeType, orderNumber, postOfficeCode, paymentMethod, returnOption, category))
            Next

            Dim response As ShipmentResponse = RussianPostAPI.CreateShipment(JsonConvert.SerializeObject(requests))

            ' A partly accepted batch is rolled back so that no orders are left half created. If
            ' there are errors but no created ids, the response is returned to the caller
            ' unchanged.
            If response.ResultIdList.Any() AndAlso response.ErrorList.Any Then
                RussianPostAPI.DeleteShipments(JsonConvert.SerializeObject(response.ResultIdList))
                Return Nothing
            End If

            Return response
        Catch e As Exception
            Logger.ErrorFormat("Ошибка создания заказа: {0}", e.Message)
            Throw New Exception("Ошибка создания заказа")
        End Try
    End Function

    Private Shared Function CreateShipmentRequest(row As MailOutDS.MailOutRow, addresses As List(Of CleanAddressResponse), noticeType As String, orderNumber As String, postOfficeCode As String, paymentMethod As String, returnOption As PostalMailHelper.ReturnOption, category As PostalMailHelper.MailCategory) As ShipmentRequest
        ' The address is matched by its id against mail_id as a string. With no match, address is
        ' Nothing and the address reads below fail.
        Dim address As CleanAddressResponse = addresses.FirstOrDefault(Function(item) item.id = row.mail_id.ToString())

        Dim request As ShipmentRequest = New ShipmentRequest()

        ' Any other notice type leaves both notice flags unset.
        Select Case noticeType
            Case "simple_notice"
                request.with_simple_notice = True
            Case "order_notice"
                request.with_order_of_notice = True
        End Select

        ' A category not listed here leaves mail_type and mail_category unset.
        Select Case category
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

        ' A declared amount of 150.25 becomes insr_value 15025. The category is overridden to
        ' WITH_DECLARED_VALUE whatever was chosen above.
        If Convert.ToDouble(row.declared_amount) <> 0 Then
            request.insr_value = System.Convert.ToInt32(row.declared_amount * 100)
            request.mail_category = "WITH_DECLARED_VALUE"
        End If

        ' An empty payment method defaults to cashless when a value is declared and to stamp
        ' otherwise. An explicitly given method is kept.
        If Convert.ToDouble(row.declared_amount) <> 0 Then
            If String.IsNullOrEmpty(paymentMethod) Then
                paymentMethod = "cashless"
            End If
        Else
            If String.IsNullOrEmpty(paymentMethod) Then
                paymentMethod = "stamp"
            End If
        End If

        ' An unrecognised method string leaves payment_method unset.
        Select Case paymentMethod
            Case "franking"
                request.payment_method = RussianPostPaymentMethods.FRANKING.ToString()
            Case "stamp"
                request.payment_method = RussianPostPaymentMethods.STAMP.ToString()
            Case "online_payment_mark"
                request.payment_method = RussianPostPaymentMethods.ONLINE_PAYMENT_MARK.ToString()
            Case "cashless"
                request.payment_method = RussianPostPaymentMethods.CASHLESS.ToString()
        End Select

        request.NoReturn = PostalMailHelper.GetReturnFlag(returnOption)

        request.envelope_type = GetEnvelopeType(row.type_envelope)

        request.recipient_name = row.sender

        request.mail_direct = 643

        request.address_type_to = address.address_type
        ' CInt throws if the cleaned index is not numeric.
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

        request.order_num = orderNumber
        request.postOfficeCode = postOfficeCode
        ' A null comment column is sent as an empty string.
        request.comment = If(row.Isrussian_post_commentNull(), String.Empty, row.russian_post_comment)
        Return request
    End Function

    ''' <summary>
    ''' Only these six codes pass through unchanged. Anything else, Nothing included, throws
    ''' NotSupportedException, which aborts the whole batch in CreateShipments.
    ''' </summary>
    Private Shared Function GetEnvelopeType(envelopeType As String) As String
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
        End Select

        Throw New NotSupportedException("Не поддерживается тип конверта")
    End Function
End Class
End Namespace
