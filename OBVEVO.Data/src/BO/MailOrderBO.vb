Imports OBVEVO.Data.MailOrderDSTableAdapters

Namespace BO

    ''' <summary>The procedures' orders: the MailOther rows of kind DBCommon.MailTypeEnum.MailOrder.</summary>
    Public NotInheritable Class MailOrderBO

        Private Const Kind As Integer = DBCommon.MailTypeEnum.MailOrder

        Private Sub New()
        End Sub

        Private Shared Function Adapter(Optional ByVal transaction As IDbTransaction = Nothing) As MailOrderTableAdapter
            Return New MailOrderTableAdapter() With {.Transaction = transaction}
        End Function

        Public Shared Function GetNextMailNumber(ByVal manProcId As Guid) As Long
            Return MailOtherBO.NextNumberOfKind(manProcId, Kind)
        End Function

        ''' <summary>A new order row of the data set (not yet added): new id, kind "order".</summary>
        Public Shared Function NewMailOrderRow(ByVal ds As MailOrderDS) As MailOrderDS.MailOrderRow
            Dim row As MailOrderDS.MailOrderRow = ds.MailOrder.NewMailOrderRow()
            row.mail_id = Guid.NewGuid()
            row.document_type = Kind
            Return row
        End Function

        Public Shared Function Create(ByVal ds As MailOrderDS, Optional ByVal transaction As IDbTransaction = Nothing) As Guid
            Return SaveNew(Adapter(transaction), ds.MailOrder, "mail_id")
        End Function

        Public Shared Sub Update(ByVal ds As MailOrderDS)
            Adapter().Update(ds.MailOrder)
        End Sub

        Public Shared Sub Delete(ByVal mailId As Guid)
            Adapter().DeleteById(mailId)
        End Sub

        Public Shared Function GetById(ByVal mailId As Guid) As MailOrderDS
            Dim result As New MailOrderDS()
            Adapter().FillByIdAndType(result.MailOrder, mailId, Kind)
            Return result
        End Function

        Public Shared Function GetByFilter(ByVal manProcId As Guid, ByVal filterWhere As String, ByVal filterParams As IList) As MailOrderDS
            Dim result As New MailOrderDS()
            FillFiltered(Adapter(), result.MailOrder, MailOrderTableAdapter.SelectText, filterWhere, filterParams, "MailOther.manproc_id = @p0 AND MailOther.document_type = @p1", manProcId, Kind)
            Return result
        End Function

        ''' <summary>The order made from a template document, Guid.Empty when there is none.</summary>
        Public Shared Function FindDocument(ByVal originalDocumentId As Guid) As Guid
            Return MailOtherBO.FindDocumentOfKind(originalDocumentId, Kind)
        End Function

    End Class

End Namespace
