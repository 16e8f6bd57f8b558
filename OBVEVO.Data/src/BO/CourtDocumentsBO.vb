Imports GARTARO.Domain
Imports OBVEVO.Common
Imports OBVEVO.Data.CourtDocumentsDSTableAdapters

''' <summary>
''' The court acts of the procedures (CourtDocuments): the acts loaded from the case file or
''' attached by the user, whose files lie in the file store (path relative to its root) or
''' elsewhere (full path).
''' </summary>
Public NotInheritable Class CourtDocumentsBO

    Private Sub New()
    End Sub

    Private Shared Function Read(ByVal condition As String, ByVal ParamArray values As Object()) As CourtDocumentsDS
        Dim result As New CourtDocumentsDS()
        Call New CourtDocumentsTableAdapter().FillWhere2(result.CourtDocuments, condition, values)
        Return result
    End Function

    Public Shared Function GetAll() As CourtDocumentsDS
        Return Read(Nothing)
    End Function

    Public Shared Function GetCourtDocumentsById(ByVal id As Guid) As CourtDocumentsDS
        Return Read("CD.id = @p0", id)
    End Function

    Public Shared Function GetCourtDocumentByCaseBookId(ByVal caseBookDocId As Guid) As CourtDocumentsDS
        Return Read("CD.casebook_doc_id = @p0", caseBookDocId)
    End Function

    Public Shared Function GetCourtDocumentByManProcIdAndCaseBookId(ByVal manProcId As Guid, ByVal caseBookDocId As Guid) As CourtDocumentsDS
        Return Read("CD.manproc_id = @p0 AND CD.casebook_doc_id = @p1", manProcId, caseBookDocId)
    End Function

    Public Shared Function GetCountByManprocId(ByVal manProcId As Guid) As Integer
        Return New CourtDocumentsTableAdapter().CountByManProcId(manProcId)
    End Function

    ''' <summary>The date of the latest act loaded from the case file (Nothing for none).</summary>
    Public Shared Function GetCaseBookCourtDocMaxDateByManProcId(ByVal manProcId As Guid) As Date?
        Dim day As Object = New CourtDocumentsTableAdapter().MaxCaseBookDate(manProcId)
        Return If(day Is Nothing, CType(Nothing, Date?), CDate(day))
    End Function

    ''' <summary>An act's row as a CourtDocInfo.</summary>
    Public Shared Function GetCourtDocInfo(ByVal row As CourtDocumentsDS.CourtDocumentsRow) As CourtDocInfo
        Dim value As Func(Of String, Object) = Function(c) If(row.Table.Columns.Contains(c) AndAlso Not row.IsNull(c), row(c), Nothing)
        Return New CourtDocInfo() With {
            .ID = row.id, .ManprocId = If(row.Ismanproc_idNull(), Guid.Empty, row.manproc_id), .Type = If(row.IstypeNull(), 0, CInt(row.type)),
            .FilePath = If(row.Isfile_pathNull(), String.Empty, row.file_path), .Name = CStr(If(value("name"), String.Empty)),
            .PublishDate = CDate(If(value("publish_date"), Date.MinValue)), .IncludeType = CInt(If(value("include_type"), 0)),
            .CaseNumber = CStr(If(value("case_number"), String.Empty)), .InFileStorage = CBool(If(value("in_file_storage"), False)),
            .CaseBookDocId = CType(If(value("casebook_doc_id"), Guid.Empty), Guid), .IsClaimsSaved = CBool(If(value("is_claims_saved"), False))}
    End Function

    ''' <summary>An act, Nothing when there is none.</summary>
    Public Shared Function GetCourtDocumentsInfoById(ByVal id As Guid) As CourtDocInfo
        Dim row As CourtDocumentsDS.CourtDocumentsRow = GetCourtDocumentsById(id).CourtDocuments.FirstOrDefault()
        Return If(row Is Nothing, Nothing, GetCourtDocInfo(row))
    End Function

    ''' <summary>The act of the procedure published on a day (the first of them), Nothing when there is none.</summary>
    Public Shared Function GetCourtDocByDateAndManProcId(ByVal day As Date, ByVal manProcId As Guid) As CourtDocInfo
        Dim row As CourtDocumentsDS.CourtDocumentsRow = Read("CD.manproc_id = @p0 AND CD.publish_date >= @p1 AND CD.publish_date < @p2", manProcId, day.Date, day.Date.AddDays(1)).CourtDocuments.FirstOrDefault()
        Return If(row Is Nothing, Nothing, GetCourtDocInfo(row))
    End Function

    ''' <summary>The acts of the procedure by publication date, with their files' full paths when asked.</summary>
    Public Shared Function GetCourtDocList(ByVal manProcId As Guid, ByVal withFullPaths As Boolean) As List(Of CourtDocInfo)
        Dim result As List(Of CourtDocInfo) = Read("CD.manproc_id = @p0", manProcId).CourtDocuments.Select(Function(r) GetCourtDocInfo(r)).ToList()
        If withFullPaths Then result.ForEach(Sub(d) d.FilePath = GetCourtDocFullPath(d))
        Return result
    End Function

    ''' <summary>Whether a path is a full one (else it is relative to the file store root).</summary>
    Public Shared Function IsPathRooted(ByVal path As String) As Boolean
        Return Not String.IsNullOrEmpty(path) AndAlso IO.Path.IsPathRooted(path) AndAlso Not (path.StartsWith("\") AndAlso Not path.StartsWith("\\"))
    End Function

    ''' <summary>The full path of an act's file: as kept when full, else under the file store root.</summary>
    Public Shared Function GetCourtDocFullPath(ByVal info As CourtDocInfo) As String
        If info Is Nothing OrElse String.IsNullOrEmpty(info.FilePath) Then Return String.Empty
        If IsPathRooted(info.FilePath) Then Return info.FilePath
        Return IO.Path.Combine(Settings.Instance.AFMRoot, info.FilePath.TrimStart("\"c, "/"c))
    End Function

    Public Shared Function GetCourtDocFullPath(ByVal row As CourtDocumentsDS.CourtDocumentsRow) As String
        Return GetCourtDocFullPath(GetCourtDocInfo(row))
    End Function

    ''' <summary>Saves a new act and returns its id.</summary>
    Public Shared Function Create(ByVal info As CourtDocInfo) As Guid
        If info.ID = Guid.Empty Then info.ID = Guid.NewGuid()
        Call New BO.BOQuery().Run("INSERT INTO CourtDocuments (id, manproc_id, type, file_path, name, publish_date, include_type, case_number, in_file_storage, casebook_doc_id, is_claims_saved)" &
            " VALUES (@p0, @p1, @p2, @p3, @p4, @p5, @p6, @p7, @p8, @p9, @p10)", Values(info))
        Return info.ID
    End Function

    Public Shared Sub UpdateCourtDocById(ByVal info As CourtDocInfo)
        Call New BO.BOQuery().Run("UPDATE CourtDocuments SET manproc_id = @p1, type = @p2, file_path = @p3, name = @p4, publish_date = @p5, include_type = @p6, case_number = @p7," &
            " in_file_storage = @p8, casebook_doc_id = @p9, is_claims_saved = @p10 WHERE id = @p0", Values(info))
    End Sub

    Private Shared Function Values(ByVal info As CourtDocInfo) As Object()
        Return {info.ID, If(info.ManprocId = Guid.Empty, Nothing, CObj(info.ManprocId)), CShort(info.Type), info.FilePath, info.Name,
                If(info.PublishDate = Date.MinValue, Nothing, CObj(info.PublishDate)), info.IncludeType, info.CaseNumber, info.InFileStorage,
                If(info.CaseBookDocId = Guid.Empty, Nothing, CObj(info.CaseBookDocId)), info.IsClaimsSaved}
    End Function

    Public Shared Sub DeleteById(ByVal id As Guid)
        Call New CourtDocumentsTableAdapter().DeleteById(id)
    End Sub

End Class
