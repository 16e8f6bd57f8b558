Imports OBVEVO.Data.MailAgreementDSTableAdapters

Namespace BO.Mail

    ''' <summary>The procedures' agreements: the MailOther rows of kind DBCommon.MailTypeEnum.MailAgreement.</summary>
    Public NotInheritable Class MailAgreementBO

        Private Const Kind As Integer = DBCommon.MailTypeEnum.MailAgreement

        Private Sub New()
        End Sub

        Public Shared Function GetNextMailNumber(ByVal manProcId As Guid) As Long
            Return MailOtherBO.NextNumberOfKind(manProcId, Kind)
        End Function

        Public Shared Function GetByFilter(ByVal manProcId As Guid, ByVal filterWhere As String, ByVal filterParams As IList) As MailAgreementDS
            Dim result As New MailAgreementDS()
            FillFiltered(New MailAgreementTableAdapter(), result.MailAgreement, MailAgreementTableAdapter.SelectText, filterWhere, filterParams,
                         "MailOther.manproc_id = @p0 AND MailOther.document_type = @p1", manProcId, Kind)
            Return result
        End Function

        Public Shared Sub Delete(ByVal mailId As Guid)
            Call New MailAgreementTableAdapter().DeleteById(mailId)
        End Sub

    End Class

End Namespace
