' The generator of the document templates (OBVEVO.Reports' own DocumentGenerator, which the first
' commit lacks), written from its callers: the element containers read its ids and its mail-out row,
' GenerationBO and the programs create it for a template and generate through its UserDocument.
Imports OBVEVO.Data
Imports OBVEVO.Reports.CS.ReportLib

Public Class DocumentGenerator
    Inherits BaseGenerator

    Public ActionID As Guid
    ''' <summary>Adds the creditor transfer block where the template has one.</summary>
    Public AddCreditorTransfer As Boolean

    ''' <summary>
    ''' The template row decides the document: a Word or Excel template (extend ending in "word" or
    ''' "excel") gets a UserDocument that the ReportLib engines fill; any other template is filled
    ''' from Params alone.
    ''' </summary>
    Public Sub New(ByVal documentId As Guid, ByVal manProcId As Guid, ByVal managerId As Guid, ByVal procedureId As Guid,
                   ByVal deptorId As Guid, ByVal actionId As Guid, ByVal authorId As Guid,
                   ByVal includeHeaderParams As Boolean, ByVal addCreditorTransfer As Boolean)
        MyBase.New(documentId, manProcId, managerId, deptorId, procedureId, includeHeaderParams, Date.MinValue, False)
        Me.ActionID = actionId
        Me.AuthorID = authorId
        Me.AddCreditorTransfer = addCreditorTransfer

        Dim rows As DocumentDS.DocumentRow() = Data.BO.DocumentBO.GetById(documentId).Document.ToArray()
        If rows.Length > 0 AndAlso Not rows(0).IsextendNull AndAlso
           (rows(0).extend.EndsWith("word") OrElse rows(0).extend.EndsWith("excel")) Then
            UserDocument = New AMADocument(rows(0), Me, EngineFor(rows(0)))
        End If
    End Sub

    ''' <summary>The ReportLib engine that fills the template, by the template file's extension.</summary>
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
