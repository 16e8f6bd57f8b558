' Converts postal delivery details between the API model type and the domain DeliveryDetails type.
' It does this through two shared overloads of one name, chosen by the declared type of the
' argument. Each overload builds a new object with an object initializer and copies the same
' nineteen fields by direct assignment. No validation is done and no defaults are added.
Namespace ManagerProcedureForms
    ''' <summary>
    ''' Copies postal delivery details field by field between the MIRENOR API model and the domain
    ''' model. A field added to either type must be added to both overloads or its value is lost.
    ''' </summary>
    Public NotInheritable Class DeliveryDetailsMapper2

        ''' <summary>
        ''' The constructor is private because the class offers only shared functions and cannot be
        ''' instantiated from outside.
        ''' </summary>
        Private Sub New()
        End Sub

        ''' <summary>
        ''' Takes the API model and returns the domain model. Because the direction is chosen by
        ''' overload resolution, a variable declared as the other model type runs the other
        ''' conversion. A Nothing argument throws NullReferenceException on the first field read.
        ''' </summary>
        Public Shared Function ToApiDeliveryDetails(ByVal apiEntity As MIRENOR.API.Models.DeliveryDetails) As OBVEVO.Domain.CreditorMeetings.Delivery.DeliveryDetails
            Return New OBVEVO.Domain.CreditorMeetings.Delivery.DeliveryDetails() With {
                    .FILE_NAME = apiEntity.FILE_NAME,
                    .ADDRESSLINE_TO = apiEntity.ADDRESSLINE_TO,
                    .RECIPIENT_TYPE = apiEntity.RECIPIENT_TYPE,
                    .RECIPIENT = apiEntity.RECIPIENT,
                    .SNILS = apiEntity.SNILS,
                    .INN = apiEntity.INN,
                    .KPP = apiEntity.KPP,
                    .LETTER_REG_NUMBER = apiEntity.LETTER_REG_NUMBER,
                    .LETTER_TITLE = apiEntity.LETTER_TITLE,
                    .MAILCATEGORY = apiEntity.MAILCATEGORY,
                    .ADDRESSLINE_RETURN = apiEntity.ADDRESSLINE_RETURN,
                    .WOMAILRANK = apiEntity.WOMAILRANK,
                    .ADDITIONAL_INFO = apiEntity.ADDITIONAL_INFO,
                    .LETTER_COMMENT = apiEntity.LETTER_COMMENT,
                    .NOTIFICATIONTYPE = apiEntity.NOTIFICATIONTYPE,
                    .SENDERCOMMENT = apiEntity.SENDERCOMMENT,
                    .NO_RETURN = apiEntity.NO_RETURN,
                    .M4D_REFERENCE = apiEntity.M4D_REFERENCE,
                    .M4D_INFO = apiEntity.M4D_INFO
            }
        End Function

        ''' <summary>
        ''' Reverse direction: takes the domain model and returns a new API model. A Nothing
        ''' argument likewise fails on the first field read.
        ''' </summary>
        Public Shared Function ToApiDeliveryDetails(ByVal creditorClaim As OBVEVO.Domain.CreditorMeetings.Delivery.DeliveryDetails) As MIRENOR.API.Models.DeliveryDetails
            Return New MIRENOR.API.Models.DeliveryDetails() With {
                    .FILE_NAME = creditorClaim.FILE_NAME,
                    .ADDRESSLINE_TO = creditorClaim.ADDRESSLINE_TO,
                    .RECIPIENT_TYPE = creditorClaim.RECIPIENT_TYPE,
                    .RECIPIENT = creditorClaim.RECIPIENT,
                    .SNILS = creditorClaim.SNILS,
                    .INN = creditorClaim.INN,
                    .KPP = creditorClaim.KPP,
                    .LETTER_REG_NUMBER = creditorClaim.LETTER_REG_NUMBER,
                    .LETTER_TITLE = creditorClaim.LETTER_TITLE,
                    .MAILCATEGORY = creditorClaim.MAILCATEGORY,
                    .ADDRESSLINE_RETURN = creditorClaim.ADDRESSLINE_RETURN,
                    .WOMAILRANK = creditorClaim.WOMAILRANK,
                    .ADDITIONAL_INFO = creditorClaim.ADDITIONAL_INFO,
                    .LETTER_COMMENT = creditorClaim.LETTER_COMMENT,
                    .NOTIFICATIONTYPE = creditorClaim.NOTIFICATIONTYPE,
                    .SENDERCOMMENT = creditorClaim.SENDERCOMMENT,
                    .NO_RETURN = creditorClaim.NO_RETURN,
                    .M4D_REFERENCE = creditorClaim.M4D_REFERENCE,
                    .M4D_INFO = creditorClaim.M4D_INFO
            }
        End Function
    End Class
End Namespace
