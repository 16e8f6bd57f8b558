' Gathers the data for a manager's report header and reads the header's HTML table for the
' preview. BuildManagerReport copies fields from the procedure, debtor, manager and procedure-type
' rows into one HeaderBO.GetManagerData. GetHeaderDocumentId maps a header GUID to its document
' kind, and IsSpecialHeaderDocument checks the header's stored first document against the Cases
' GUID. All members are Shared and keep no state.
Imports OBVEVO.Common
Imports OBVEVO.Data
Imports OBVEVO.Data.BO
Imports OBVEVO.Reports
Imports OBVEVO.Domain.ManagerReportPreview

Namespace Assembly.Views
    Public Class HeaderDataProvider

        Public Shared Function BuildManagerReport(managerProcedure As ManagerProcedureDS.ManagerProcedureRow, debtor As DeptorDS.DeptorRow, manager As ManagerDS.ManagerRow, procedure As ProcedureDS.ProcedureRow) As HeaderBO.GetManagerData
            Dim managerData As New HeaderBO.GetManagerData
            ' Procedures for physical persons get the debtor name from
            ' BaseGenerator.GetPhysicalDebtorFioRod; every other procedure uses the row's name
            ' column as stored.
            If DBCommon.ProcedureForPhysical(managerProcedure.procedure_id) Then
                managerData.DeptorName = BaseGenerator.GetPhysicalDebtorFioRod(debtor)
            Else
                managerData.DeptorName = debtor.name
            End If

            managerData.DefaultPostAddress = manager.default_post_address
            managerData.ManagerName = FormatManagerName(manager)
            ' The stored c_address wins; when it is null or empty, the address is built from the
            ' index, region, city and street parts as a single line.
            managerData.ManagerAdress = If(manager.Isc_addressNull(), String.Empty, manager.c_address)
            If String.IsNullOrEmpty(managerData.ManagerAdress) Then managerData.ManagerAdress = StringUtils.Address(manager.a_index, manager.a_region, manager.a_city, manager.a_address, StringUtils.AddressForm.OneString)
            ' A missing phone shows as a dash, while a missing email stays an empty string.
            managerData.ManagerPhone = If(manager.IsphoneNull(), "-", manager.phone)
            managerData.ManagerEmail = If(manager.IsemailNull(), String.Empty, manager.email)
            managerData.ManagerMemberOf = manager.memberof
            managerData.DeptorFax = manager.fax
            managerData.DeptorFullName = debtor.fullname
            managerData.DeptorINN = debtor.inn
            managerData.DeptorKPP = debtor.kpp
            managerData.DeptorAdress = StringUtils.Address(debtor.post_index, debtor.region1, debtor.city, debtor.a_address, StringUtils.AddressForm.OneString)
            managerData.ProcedureTitle = procedure.managertitle.ToString().ToUpper()
            ' Only the first character is upper-cased, unlike the all-caps title above: "temporary
            ' manager" gives "TEMPORARY MANAGER" and "Temporary manager".
            managerData.ProcedureManagerTitle = procedure.managertitle(0).ToString().ToUpper() + procedure.managertitle.Substring(1)
            managerData.ManagerProcedure = managerProcedure
            Return managerData

        End Function

        Public Shared Function GetHeaderDocumentId(headerId As Guid) As DBCommon.HeaderDocumentId
            If headerId = Guid.Empty Then Return DBCommon.HeaderDocumentId.Unknown
            ' Each case calls DBCommon.GetGuid and compares in order; the first match wins, and
            ' any GUID not listed falls to Unknown.
            Select Case headerId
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

        Public Shared Function GetFirstDocumentId(headerId As Guid) As Guid
            ' Only the first header row counts; with no row, the result is Guid.Empty.
            Dim headerData As HeaderDS = HeaderBO.GetByID(headerId)
            Dim HeaderRow As HeaderDS.HeaderRow = headerData.Header.FirstOrDefault
            If HeaderRow IsNot Nothing Then
                Return HeaderRow.document_id
            End If
            Return Guid.Empty
        End Function

        Public Shared Function IsSpecialHeaderDocument(headerId As Guid) As Boolean
            ' True only when the header's first document is the Cases document; a header with no
            ' rows compares Guid.Empty against that GUID.
            Return (GetFirstDocumentId(headerId) = DBCommon.GetGuid(DBCommon.HeaderDocumentId.Cases))
        End Function

        ''' <summary>
        ''' The header block for the report page: its kind (the six header documents in their order,
        ''' Header1 to Header6; an unknown document leaves the kind unset) and, per row of the
        ''' header table, the text of its cells, one paragraph a line.
        ''' </summary>
        Public Shared Function FillHeaderInfoFromManagerData(headerTable As String, documentId As DBCommon.HeaderDocumentId) As PreviewHeaderInfo
            Dim info As New PreviewHeaderInfo With {.HeaderData = New List(Of List(Of String))}
            If documentId <> DBCommon.HeaderDocumentId.Unknown Then
                ' The kind is the offset from Bankruptcy plus one, so Bankruptcy gives 1 and a
                ' member two values above it gives 3.
                info.HeaderType = CType(documentId - DBCommon.HeaderDocumentId.Bankruptcy + 1, HeaderDocumentType)
            End If
            If String.IsNullOrEmpty(headerTable) Then Return info

            Dim html As New HtmlAgilityPack.HtmlDocument()
            html.LoadHtml(headerTable)
            Dim rows = html.DocumentNode.SelectNodes("//tr")
            ' HtmlAgilityPack returns Nothing, not an empty collection, when the XPath finds no
            ' rows.
            If rows Is Nothing Then Return info
            For Each row In rows
                Dim cells As New List(Of String)
                ' Only direct td children are read, so th cells are skipped and a row made only of
                ' them adds an empty list.
                For Each cell In row.Elements("td")
                    Dim paragraphs = cell.Elements("p").Select(Function(p) HtmlAgilityPack.HtmlEntity.DeEntitize(p.InnerText)).ToList()
                    ' A cell with two p elements holding A and B gives A and B on separate lines;
                    ' a cell without p elements gives its whole decoded text.
                    cells.Add(If(paragraphs.Count > 0, String.Join(Environment.NewLine, paragraphs), HtmlAgilityPack.HtmlEntity.DeEntitize(cell.InnerText)))
                Next
                info.HeaderData.Add(cells)
            Next
            Return info
        End Function

        Private Shared Function FormatManagerName(managerRow As ManagerDS.ManagerRow) As String

            ' Builds "lastname firstname" and adds the middle name and its space only when
            ' present, so no trailing space is left.
            Dim fio As String = String.Empty
            With managerRow
                fio &= .lastname & " " & .firstname
                If Not .IsmiddlenameNull Then fio &= " " & .middlename
            End With
            Return fio

        End Function

    End Class
End Namespace
