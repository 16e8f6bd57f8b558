' The generator of the document templates: GenerationBO and the programs create it for a template,
' the element containers read its ids, its mail-out row and its data.
Imports OBVEVO.Data
Imports OBVEVO.Reports.CS.ReportLib

Public Class DocumentGenerator
    Inherits BaseGenerator

    ''' <summary>The action (event of the procedure) the document is made for.</summary>
    Public ActionID As Guid

    Public Sub New(ByVal documentId As Guid, ByVal manProcId As Guid, ByVal managerId As Guid, ByVal procedureId As Guid,
                   ByVal deptorId As Guid, ByVal actionId As Guid, ByVal authorId As Guid,
                   ByVal isView As Boolean, ByVal assemblyByProcedureIds As Boolean)
        MyBase.New(documentId, manProcId, managerId, deptorId, procedureId, isView, Date.MinValue, assemblyByProcedureIds)
        Me.ActionID = actionId
        Me.AuthorID = authorId
    End Sub

    ''' <summary>The ReportLib engine that fills a Word or Excel template, by the template file's extension.</summary>
    Friend Shared Function EngineFor(ByVal row As DocumentDS.DocumentRow) As String
        Dim extension As String = IO.Path.GetExtension(If(row.IstemplateNull, String.Empty, row.template)).ToLowerInvariant()
        If row.extend.EndsWith("excel") Then
            Return If(extension = ".xls", EngineFactory.EXCEL_XLS_ENGINE, EngineFactory.EXCEL_XSLT_ENGINE)
        End If
        Select Case extension
            Case ".doc"
                Return EngineFactory.WORD_DOC_ENGINE
            Case ".docx"
                Return EngineFactory.DOCX
            Case Else
                Return EngineFactory.WORD_XSLT_ENGINE
        End Select
    End Function

End Class
