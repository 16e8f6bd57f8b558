Imports System.Net
Imports System.Text
Imports OBVEVO.Data.HeaderDSTableAdapters

Namespace BO

    ''' <summary>
    ''' The headers of the manager's documents (Header: the header document chosen and the logo
    ''' with its size) and the header block a document starts with.
    ''' </summary>
    Public NotInheritable Class HeaderBO

        ''' <summary>What the header block of a manager's document shows.</summary>
        Public Class GetManagerData
            Public Property DeptorName As String
            Public Property DefaultPostAddress As Integer
            Public Property ManagerName As String
            Public Property ManagerAdress As String
            Public Property ManagerPhone As String
            Public Property ManagerEmail As String
            Public Property ManagerMemberOf As String
            Public Property DeptorFax As String
            Public Property DeptorFullName As String
            Public Property DeptorINN As String
            Public Property DeptorKPP As String
            Public Property DeptorAdress As String
            Public Property ProcedureTitle As String
            Public Property ProcedureManagerTitle As String
            Public Property ManagerProcedure As ManagerProcedureDS.ManagerProcedureRow
        End Class

        Private Sub New()
        End Sub

        ''' <summary>The header of the manager's documents.</summary>
        Public Shared Function GetByID(ByVal managerId As Guid) As HeaderDS
            Dim result As New HeaderDS()
            Dim adapter As New HeaderTableAdapter()
            adapter.FillByManagerId(result.Header, managerId)
            Return result
        End Function

        Public Shared Sub Insert(ByVal managerId As Guid, ByVal documentId As Guid, ByVal logo As String, ByVal dontUseLogo As Boolean, ByVal logoZoom As Long, ByVal logoWidth As Long, ByVal logoHeight As Long, ByVal logoImage As Byte())
            Dim ds As New HeaderDS()
            Dim row As HeaderDS.HeaderRow = ds.Header.NewHeaderRow()
            row.manager_id = managerId
            ds.Header.AddHeaderRow(row)
            SetValues(row, documentId, logo, dontUseLogo, logoZoom, logoWidth, logoHeight, logoImage)
            Dim adapter As New HeaderTableAdapter()
            adapter.Update(ds.Header)
        End Sub

        Public Shared Sub Update(ByVal managerId As Guid, ByVal documentId As Guid, ByVal logo As String, ByVal dontUseLogo As Boolean, ByVal logoZoom As Long, ByVal logoWidth As Long, ByVal logoHeight As Long, ByVal logoImage As Byte())
            Dim ds As HeaderDS = GetByID(managerId)
            For Each row As HeaderDS.HeaderRow In ds.Header
                SetValues(row, documentId, logo, dontUseLogo, logoZoom, logoWidth, logoHeight, logoImage)
            Next
            Dim adapter As New HeaderTableAdapter()
            adapter.Update(ds.Header)
        End Sub

        Private Shared Sub SetValues(ByVal row As HeaderDS.HeaderRow, ByVal documentId As Guid, ByVal logo As String, ByVal dontUseLogo As Boolean, ByVal logoZoom As Long, ByVal logoWidth As Long, ByVal logoHeight As Long, ByVal logoImage As Byte())
            row("document_id") = If(documentId = Guid.Empty, DBNull.Value, CObj(documentId))
            row("logo") = DBCommon.DBValue(logo)
            row.dont_use_logo = dontUseLogo
            row.logo_zoom = logoZoom
            row.logo_width = logoWidth
            row.logo_height = logoHeight
            row("logo_image") = If(logoImage, CObj(DBNull.Value))
        End Sub

        ''' <summary>
        ''' The header block (HTML) a manager's document starts with: the manager's title and name,
        ''' the debtor, the manager's address, phone, e-mail and SRO, and the case number of the
        ''' procedure; Nothing when no header document is chosen.
        ''' </summary>
        Public Shared Function GetTableByDocumentId(ByVal documentId As Guid, ByVal data As GetManagerData, ByVal manProcRow As ManagerProcedureDS.ManagerProcedureRow) As String
            If documentId = Guid.Empty OrElse data Is Nothing Then Return Nothing
            Dim lines As New List(Of String) From {
                Join(data.ProcedureManagerTitle, data.DeptorName),
                data.ManagerName,
                Join("ИНН", data.DeptorINN) & If(String.IsNullOrEmpty(data.DeptorKPP), "", ", КПП " & data.DeptorKPP),
                data.DeptorAdress,
                Join("Адрес для корреспонденции:", data.ManagerAdress),
                Join("Тел.:", data.ManagerPhone),
                Join("E-mail:", data.ManagerEmail),
                Join("Член", data.ManagerMemberOf)}
            If manProcRow IsNot Nothing AndAlso Not manProcRow.Isverdict_idNull() Then lines.Add(Join("Дело №", manProcRow.verdict_id))
            Dim html As New StringBuilder("<table width=""100%""><tr><td width=""50%""></td><td>")
            For Each line As String In lines.Where(Function(l) Not String.IsNullOrWhiteSpace(l))
                html.Append("<p>").Append(WebUtility.HtmlEncode(line)).Append("</p>")
            Next
            Return html.Append("</td></tr></table>").ToString()
        End Function

        ''' <summary>The label and the value, or nothing when the value is empty.</summary>
        Private Shared Function Join(ByVal label As String, ByVal value As String) As String
            Return If(String.IsNullOrWhiteSpace(value), String.Empty, (label & " " & value).Trim())
        End Function

    End Class

End Namespace
