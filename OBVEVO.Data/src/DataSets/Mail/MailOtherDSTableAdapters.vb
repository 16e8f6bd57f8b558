Namespace MailOtherDSTableAdapters

    ''' <summary>
    ''' Reads and writes the procedures' agreements, orders and other documents: MailOther rows,
    ''' whose document_type is the kind (DBCommon.MailTypeEnum: 3 agreement, 4 order, 5 other).
    ''' </summary>
    Public Class MailOtherTableAdapter
        Inherits TableAdapterBase

        Public Const SelectText As String = "SELECT MailOther.* FROM MailOther"

        Public Sub New()
            MyBase.New("MailOther", SelectText, "mail_id")
        End Sub

        Public Function FillById(ByVal table As DataTable, ByVal mailId As Guid) As Integer
            Return FillWhere(table, "MailOther.mail_id = @p0", mailId)
        End Function

        Public Function FillByIdAndType(ByVal table As DataTable, ByVal mailId As Guid, ByVal mailType As Integer) As Integer
            Return FillWhere(table, "MailOther.mail_id = @p0 AND MailOther.document_type = @p1", mailId, mailType)
        End Function

        Public Function FillByManProcIdAndType(ByVal table As DataTable, ByVal manProcId As Guid, ByVal mailType As Integer) As Integer
            Return FillWhere(table, "MailOther.manproc_id = @p0 AND MailOther.document_type = @p1 ORDER BY MailOther.send_date", manProcId, mailType)
        End Function

        ''' <summary>The document of a kind made from a template document (its original).</summary>
        Public Function FillByOriginalDocumentId(ByVal table As DataTable, ByVal originalDocumentId As Guid, ByVal mailType As Integer) As Integer
            Return FillWhere(table, "MailOther.original_document_id = @p0 AND MailOther.document_type = @p1", originalDocumentId, mailType)
        End Function

        Public Function UpdateColumn(ByVal mailId As Guid, ByVal column As String, ByVal value As Object) As Integer
            Return Execute("UPDATE MailOther SET " & column & " = @p0 WHERE mail_id = @p1", value, mailId)
        End Function

        Public Function DeleteById(ByVal mailId As Guid) As Integer
            Return Execute("DELETE FROM MailOther WHERE mail_id = @p0", mailId)
        End Function

    End Class

End Namespace

Namespace MailOrderDSTableAdapters

    ''' <summary>Reads and writes the procedures' orders: the MailOther rows of kind 4.</summary>
    Public Class MailOrderTableAdapter
        Inherits MailOtherDSTableAdapters.MailOtherTableAdapter
    End Class

End Namespace

Namespace MailAgreementDSTableAdapters

    ''' <summary>Reads the procedures' agreements: the MailOther rows of kind 3.</summary>
    Public Class MailAgreementTableAdapter
        Inherits MailOtherDSTableAdapters.MailOtherTableAdapter
    End Class

End Namespace
