' Converts delivery details between the MIRENOR API model and the domain model by copying each
' field of the same name into a new object. Both directions share one method name and are told
' apart by the argument type.
Namespace CreditorClaims
Public NotInheritable Class DeliveryDetailsMapper2

    ''' <summary>
    ''' A private constructor, since the class only offers shared functions.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>
    ''' Builds a new domain object and copies every listed field straight across from the API model.
    ''' </summary>
    Public Shared Function ToApiDeliveryDetails(ByVal v As MIRENOR.API.Models.DeliveryDetails) As OBVEVO.Domain.CreditorMeetings.Delivery.DeliveryDetails
        Return New OBVEVO.Domain.CreditorMeetings.Delivery.DeliveryDetails With {.FILE_NAME = v.FILE_NAME, .ADDRESSLINE_TO = v.ADDRESSLINE_TO, .RECIPIENT_TYPE = v.RECIPIENT_TYPE,
                 .RECIPIENT = v.RECIPIENT, .SNILS = v.SNILS, .INN = v.INN, .KPP = v.KPP, .LETTER_REG_NUMBER = v.LETTER_REG_NUMBER,
                 .LETTER_TITLE = v.LETTER_TITLE, .MAILCATEGORY = v.MAILCATEGORY, .ADDRESSLINE_RETURN = v.ADDRESSLINE_RETURN,
                 .WOMAILRANK = v.WOMAILRANK, .ADDITIONAL_INFO = v.ADDITIONAL_INFO, .LETTER_COMMENT = v.LETTER_COMMENT, .NOTIFICATIONTYPE = v.NOTIFICATIONTYPE,
                 .SENDERCOMMENT = v.SENDERCOMMENT, .NO_RETURN = v.NO_RETURN, .M4D_REFERENCE = v.M4D_REFERENCE, .M4D_INFO = v.M4D_INFO
        }
    End Function

    ''' <summary>
    ''' Copies the same fields in the other direction. WOMAILRANK is the one field read through
    ''' .Value rather than copied as it is.
    ''' </summary>
    Public Shared Function ToApiDeliveryDetails(ByVal v As OBVEVO.Domain.CreditorMeetings.Delivery.DeliveryDetails) As MIRENOR.API.Models.DeliveryDetails
        Return New MIRENOR.API.Models.DeliveryDetails With {.FILE_NAME = v.FILE_NAME, .ADDRESSLINE_TO = v.ADDRESSLINE_TO, .RECIPIENT_TYPE = v.RECIPIENT_TYPE,
                 .RECIPIENT = v.RECIPIENT, .SNILS = v.SNILS, .INN = v.INN, .KPP = v.KPP, .LETTER_REG_NUMBER = v.LETTER_REG_NUMBER,
                 .LETTER_TITLE = v.LETTER_TITLE, .MAILCATEGORY = v.MAILCATEGORY, .ADDRESSLINE_RETURN = v.ADDRESSLINE_RETURN,
                 .WOMAILRANK = v.WOMAILRANK.Value, .ADDITIONAL_INFO = v.ADDITIONAL_INFO, .LETTER_COMMENT = v.LETTER_COMMENT, .NOTIFICATIONTYPE = v.NOTIFICATIONTYPE,
                 .SENDERCOMMENT = v.SENDERCOMMENT, .NO_RETURN = v.NO_RETURN, .M4D_REFERENCE = v.M4D_REFERENCE, .M4D_INFO = v.M4D_INFO
        }
    End Function

End Class
End Namespace
