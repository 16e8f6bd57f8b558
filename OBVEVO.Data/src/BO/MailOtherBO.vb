Imports OBVEVO.Data.MailOtherDSTableAdapters

Namespace BO

    ''' <summary>
    ''' The procedures' other documents (MailOther rows of kind DBCommon.MailTypeEnum.MailOther),
    ''' and the reading of agreements and orders, which the same table holds.
    ''' </summary>
    Public NotInheritable Class MailOtherBO

        Private Const Kind As Integer = DBCommon.MailTypeEnum.MailOther

        Private Sub New()
        End Sub

        Private Shared Function Adapter(Optional ByVal transaction As IDbTransaction = Nothing) As MailOtherTableAdapter
            Return New MailOtherTableAdapter() With {.Transaction = transaction}
        End Function

        ''' <summary>The next number of a kind of the procedure's documents: one more than the greatest.</summary>
        Friend Shared Function NextNumberOfKind(ByVal manProcId As Guid, ByVal mailType As Integer) As Long
            Return NextNumber("MailOther", "mail_number", "manproc_id = @p0 AND document_type = @p1", Nothing, manProcId, mailType)
        End Function

        Public Shared Function GetNextMailNumber(ByVal manProcId As Guid) As Long
            Return NextNumberOfKind(manProcId, Kind)
        End Function

        ''' <summary>A new document row of the data set (not yet added): new id, kind "other".</summary>
        Public Shared Function NewMailOtherRow(ByVal ds As MailOtherDS) As MailOtherDS.MailOtherRow
            Dim row As MailOtherDS.MailOtherRow = ds.MailOther.NewMailOtherRow()
            row.mail_id = Guid.NewGuid()
            row.document_type = Kind
            Return row
        End Function

        ''' <summary>Saves the new documents of the data set (those of any kind) and returns the id of the first.</summary>
        Public Shared Function Create(ByVal ds As MailOtherDS, Optional ByVal transaction As IDbTransaction = Nothing) As Guid
            Return SaveNew(Adapter(transaction), ds.MailOther, "mail_id")
        End Function

        Public Shared Sub Update(ByVal ds As MailOtherDS, Optional ByVal transaction As IDbTransaction = Nothing)
            Adapter(transaction).Update(ds.MailOther)
        End Sub

        Public Shared Sub Delete(ByVal mailId As Guid)
            Adapter().DeleteById(mailId)
        End Sub

        Public Shared Function GetById(ByVal mailId As Guid) As MailOtherDS
            Dim result As New MailOtherDS()
            Adapter().FillById(result.MailOther, mailId)
            Return result
        End Function

        ''' <summary>A document of the given kind (agreement, order or other).</summary>
        Public Shared Function GetByIdAndType(ByVal mailId As Guid, ByVal mailType As Integer) As MailOtherDS
            Dim result As New MailOtherDS()
            Adapter().FillByIdAndType(result.MailOther, mailId, mailType)
            Return result
        End Function

        ''' <summary>The procedure's documents of one kind.</summary>
        Public Shared Function GetAll(ByVal manProcId As Guid, ByVal mailType As DBCommon.MailTypeEnum) As MailOtherDS
            Dim result As New MailOtherDS()
            Adapter().FillByManProcIdAndType(result.MailOther, manProcId, mailType)
            Return result
        End Function

        Public Shared Function GetByFilter(ByVal manProcId As Guid, ByVal filterWhere As String, ByVal filterParams As IList) As MailOtherDS
            Dim result As New MailOtherDS()
            FillFiltered(Adapter(), result.MailOther, MailOtherTableAdapter.SelectText, filterWhere, filterParams, "MailOther.manproc_id = @p0 AND MailOther.document_type = @p1", manProcId, Kind)
            Return result
        End Function

        ''' <summary>The other document made from a template document, Guid.Empty when there is none.</summary>
        Public Shared Function FindDocument(ByVal originalDocumentId As Guid) As Guid
            Return FindDocumentOfKind(originalDocumentId, Kind)
        End Function

        Friend Shared Function FindDocumentOfKind(ByVal originalDocumentId As Guid, ByVal mailType As Integer) As Guid
            Dim found As New MailOtherDS()
            Adapter().FillByOriginalDocumentId(found.MailOther, originalDocumentId, mailType)
            Return If(found.MailOther.Count = 0, Guid.Empty, found.MailOther(0).mail_id)
        End Function

        Public Shared Sub UpdateHasPinnedFile(ByVal mailId As Guid, ByVal hasPinnedFile As Boolean, Optional ByVal transaction As IDbTransaction = Nothing)
            Adapter(transaction).UpdateColumn(mailId, "has_pinned_file", hasPinnedFile)
        End Sub

    End Class

End Namespace
