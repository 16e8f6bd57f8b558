' Builds the header data that documents show about the manager, the debtor and the procedure from
' dataset rows, and maps template and transaction GUIDs to kinds of header document.
' BuildManagerData copies and formats fields into a GetManagerData object, formatting the debtor
' name by procedure type and falling back between two sources for the manager address.
' GetHeaderDocumentId compares a GUID with the GUID that DBCommon.GetGuid gives for each known
' kind. GetDocumentId reads a header's document_id through HeaderBO, and IsSpecialDocument uses it
' to test for the Cases kind.
Imports OBVEVO.Data

Namespace Addresses
Public Class HeaderDataHelper
    ''' <summary>
    ''' Сгенерировать данные о менеджере для заголовка по данным из пакета
    ''' </summary>
    Public Shared Function BuildManagerData(managerProcedure As ManagerProcedureDS.ManagerProcedureRow, debtor As DeptorDS.DeptorRow, manager As ManagerDS.ManagerRow, procedure As ProcedureDS.ProcedureRow) As BO.HeaderBO.GetManagerData
        Dim data As BO.HeaderBO.GetManagerData = New BO.HeaderBO.GetManagerData()

        ' For procedures that DBCommon.ProcedureForPhysical reports as physical-person procedures,
        ' the name comes from GetPhysicalDebtorFioRod; otherwise the plain name column is used.
        If DBCommon.ProcedureForPhysical(managerProcedure.procedure_id) Then
            data.DeptorName = OBVEVO.Reports.BaseGenerator.GetPhysicalDebtorFioRod(debtor)
        Else
            data.DeptorName = debtor.name
        End If

        data.DefaultPostAddress = manager.default_post_address
        data.ManagerName = GetManagerFullName(manager)
        ' The c_address column wins when present; a null becomes an empty string, so the next
        ' check builds the address from index, region, city and street parts instead.
        data.ManagerAdress = If(manager.Isc_addressNull(), String.Empty, manager.c_address)

        If (String.IsNullOrEmpty(data.ManagerAdress)) Then
            data.ManagerAdress = OBVEVO.Common.StringUtils.Address(manager.a_index, manager.a_region, manager.a_city, manager.a_address, OBVEVO.Common.StringUtils.AddressForm.Full)
        End If

        ' A missing phone shows as "-", while a missing email becomes an empty string.
        data.ManagerPhone = If(manager.IsphoneNull(), "-", manager.phone)

        If (manager.IsemailNull()) Then
            data.ManagerEmail = String.Empty
        Else
            data.ManagerEmail = manager.email
        End If

        data.ManagerMemberOf = manager.memberof
        data.DeptorFax = manager.fax
        data.DeptorFullName = debtor.fullname
        data.DeptorINN = debtor.inn
        data.DeptorKPP = debtor.kpp
        data.DeptorAdress = OBVEVO.Common.StringUtils.Address(debtor.post_index, debtor.region1, debtor.city, debtor.a_address, OBVEVO.Common.StringUtils.AddressForm.Full)
        ' ProcedureTitle is the whole managertitle in upper case, while ProcedureManagerTitle
        ' capitalises only the first character, e.g. "конкурсный управляющий" becomes "Конкурсный
        ' управляющий". Both (0) and Substring(1) expect managertitle to have at least one
        ' character.
        data.ProcedureTitle = procedure.managertitle.ToString.ToUpper()
        data.ProcedureManagerTitle = (procedure.managertitle(0).ToString.ToUpper + procedure.managertitle.Substring(1))
        data.ManagerProcedure = managerProcedure

        Return data
    End Function

    ''' <summary>
    ''' Получить идентификатор бланка по transaction_template_id
    ''' </summary>
    Public Shared Function GetHeaderDocumentId(transactionTemplateId As Guid) As DBCommon.HeaderDocumentId
        ' An empty GUID returns Unknown without consulting DBCommon.
        If (transactionTemplateId = Guid.Empty) Then
            Return DBCommon.HeaderDocumentId.Unknown
        End If
        ' Each case compares against a GUID mapped from a known kind, and the first match wins;
        ' any GUID with no mapping falls to Unknown.
        Select Case transactionTemplateId
            Case DBCommon.GetGuid(DBCommon.HeaderDocumentId.Bankruptcy)
                Return DBCommon.HeaderDocumentId.Bankruptcy
            Case DBCommon.GetGuid(DBCommon.HeaderDocumentId.Creditor)
                Return DBCommon.HeaderDocumentId.Creditor
            Case DBCommon.GetGuid(DBCommon.HeaderDocumentId.Debtor)
                Return DBCommon.HeaderDocumentId.Debtor
            Case DBCommon.GetGuid(DBCommon.HeaderDocumentId.Persons)
                Return DBCommon.HeaderDocumentId.Persons
            Case DBCommon.GetGuid(DBCommon.HeaderDocumentId.Commissions)
                Return DBCommon.HeaderDocumentId.Commissions
            Case DBCommon.GetGuid(DBCommon.HeaderDocumentId.Cases)
                Return DBCommon.HeaderDocumentId.Cases
            Case Else
                Return DBCommon.HeaderDocumentId.Unknown
        End Select
    End Function

    ''' <summary>
    ''' Получить document_id по ИД бланка
    ''' </summary>
    Public Shared Function GetDocumentId(transactionId As Guid) As Guid
        ' Takes the first header row returned for the transaction; when there is none, Guid.Empty
        ' is returned.
        Dim header = BO.HeaderBO.GetByID(transactionId).Header.FirstOrDefault()
        If header IsNot Nothing Then
            Return header.document_id
        End If
        Return Guid.Empty
    End Function

    Public Shared Function IsSpecialDocument(transactionId As Guid) As Boolean
        Dim transactionTemplateId = GetDocumentId(transactionId)
        ' True only when the transaction's header document_id equals the GUID mapped to the Cases
        ' kind.
        Dim documentId = DBCommon.GetGuid(DBCommon.HeaderDocumentId.Cases)
        Return (transactionTemplateId = documentId)
    End Function

    ''' <summary>
    ''' Получить ФИО менеджера в формате "Фамилия Имя Отчество"
    ''' </summary>
    Private Shared Function GetManagerFullName(manager As ManagerDS.ManagerRow) As String
        ' Produces "Lastname Firstname", plus " Middlename" only when that column is not null, so
        ' a manager without a middle name gets exactly two words.
        Dim ret As String = String.Empty
        With manager
            ret &= .lastname & " " & .firstname
            If (Not .IsmiddlenameNull) Then
                ret &= " " & .middlename
            End If
        End With
        Return ret
    End Function

End Class
End Namespace
