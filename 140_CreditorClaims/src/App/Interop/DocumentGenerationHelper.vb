Imports System.IO
Imports OBVEVO.Common
Imports OBVEVO.Data
Imports OBVEVO.Data.BO
Imports OBVEVO.Reports
Imports OBVEVO.Reports.BO
Imports OBVEVO.RecipientsSerialization

Namespace App.Interop
''' <summary>
''' The steps that DocumentGenerator2 and DocumentGenerationService run around
''' GenerationBO: the outgoing-registry entries made before the file, the signature, recipient and
''' continue-reason parameters, the document archive and the link between a registry entry and its
''' archived file. ActionDocumentForm.GenerateDocument does the same steps on the form's own state.
''' </summary>
Public NotInheritable Class DocumentGenerationHelper

    Private Const EmptyMailNumber As String = "________________"
    Private Const MailOutField As String = "mail_out"

    Private Sub New()
    End Sub

#Region "Parameters"

    ''' <summary>
    ''' With the manager's signature the signature and court-address rows of internalData are
    ''' added to the cache and to each table of tables where missing; without it they are taken
    ''' out of them.
    ''' </summary>
    Public Shared Sub FillInternalDs(ByVal context As GenerationContext, ByVal internalData As InternalDS, ByVal withSignature As Boolean, ByVal tables As ArrayList)
        Dim targets As New List(Of InternalDS.PropsDataTable) From {context.paramCache.Props}
        If tables IsNot Nothing Then targets.AddRange(tables.OfType(Of InternalDS.PropsDataTable)())
        For Each key In {({"officesign", "manage"}), ({"officesign", "fax"}), ({"judge", "address"})}
            Dim source As InternalDS.PropsRow = FindRow(internalData.Props, key(0), key(1))
            For Each table In targets
                Dim present As InternalDS.PropsRow = FindRow(table, key(0), key(1))
                If withSignature AndAlso present Is Nothing AndAlso source IsNot Nothing Then
                    table.Rows.Add(source.ItemArray)
                ElseIf Not withSignature AndAlso present IsNot Nothing Then
                    table.RemovePropsRow(present)
                End If
            Next
        Next
    End Sub

    ''' <summary>
    ''' Fills the recipients row (object.employee) from the recipients JSON, or from the context's
    ''' recipient list when there is none, sets the continue-reason text and replaces the
    ''' unfilled "Выбрать…" placeholders.
    ''' </summary>
    Public Shared Sub PrepareGenerator(ByVal context As GenerationContext, ByVal generator As BaseGenerator, ByVal manProcId As Guid,
                                       ByVal documentId As Guid, ByVal procedureId As Guid, ByVal continueReason As [Enum],
                                       ByVal continueReasonText As String, ByVal recipientsJson As String)
        PrepareGenerator(context, generator, manProcId, documentId, recipientsJson)
        Dim confirmRow As InternalDS.PropsRow = FindRow(context.paramCache.Props, Nothing, "decision.confirm_type")
        If confirmRow IsNot Nothing Then
            confirmRow.value = GARTARO.Data.CS.ProcedureContinueReason.ProcedureContinueReasonHelper.GetTextByContinueReason(
                DBCommon.GetProcedureType(procedureId, Nothing), continueReason, continueReasonText, ", ")
        End If
    End Sub

    Public Shared Sub PrepareGenerator(ByVal context As GenerationContext, ByVal generator As BaseGenerator, ByVal manProcId As Guid,
                                       ByVal documentId As Guid, ByVal recipientsJson As String)
        Dim employeeRow As InternalDS.PropsRow = FindRow(context.paramCache.Props, Nothing, "object.employee")
        If employeeRow IsNot Nothing Then
            If String.IsNullOrEmpty(recipientsJson) Then
                employeeRow.value = CreditorClaims.RecipientsBuilder.GetRecipientsDisplay(manProcId, documentId, "system", GetRecipients(context))
            Else
                employeeRow.value = New CreditorClaims.RecipientTextBuilder(manProcId, "system", True, True).RecipientsFromJson(recipientsJson)
            End If
        End If
        For Each row As InternalDS.PropsRow In context.paramCache.Props
            If row.value <> "Выбрать…" Then Continue For
            Select Case row.dataname
                Case "creditor.demandedsum"
                    row.value = "0"
                Case "creditor.claims.1"
                    row.value = "__.__.____ г. ________________ направил в ________________ требование о включении в ____________ очередь " &
                                "реестра требований кредиторов должника задолженности в общей сумме ____________ рублей."
            End Select
        Next
    End Sub

    ''' <summary>
    ''' After generation: the recipients row gets the recipient summary back, the continue-reason
    ''' row its note, and the outgoing number the blank placeholder, so the next document from this
    ''' cache does not carry the registry number.
    ''' </summary>
    Public Shared Sub ReleaseGenerator(ByVal context As GenerationContext, ByVal continueReasonNote As String)
        Dim props As InternalDS.PropsDataTable = context.paramCache.Props
        Dim employeeRow As InternalDS.PropsRow = FindRow(props, Nothing, "object.employee")
        If employeeRow IsNot Nothing Then employeeRow.value = CreditorClaims.RecipientsBuilder.GetRecipientsSummary(GetRecipients(context))
        Dim confirmRow As InternalDS.PropsRow = FindRow(props, Nothing, "decision.confirm_type")
        If confirmRow IsNot Nothing Then confirmRow.value = continueReasonNote
        SetMailNumber(props, EmptyMailNumber)
        props.AcceptChanges()
    End Sub

#End Region

#Region "Outgoing registry"

    ''' <summary>
    ''' Registers the document in the outgoing registry before it is generated. With recipients
    ''' in the context, the user confirms and the mailer registers one entry per recipient (no
    ''' single entry is returned); otherwise one entry is made for the document and its number is
    ''' written into the outgoing-number parameter.
    ''' </summary>
    Public Shared Function PacketRequest(ByVal context As GenerationContext, ByVal generator As BaseGenerator, ByVal isRecipientCourt As Boolean,
                                         ByVal documentRow As DocumentDS.DocumentRow, ByVal manProcId As Guid, ByVal mailer As CreditorClaims.MailOutManager,
                                         ByVal owner As IWin32Window) As CreditorClaims.ActionDocumentForm.MailOutResult
        Dim entry = RegisterDocument(context, documentRow, manProcId, owner,
                                     Sub(recipients, name) mailer.CreateMailOuts(recipients, documentTitle:=name, templateId:=documentRow.document_id))
        Return If(entry Is Nothing, Nothing, New CreditorClaims.ActionDocumentForm.MailOutResult(entry.Item1, entry.Item2))
    End Function

    Public Shared Function PacketRequest(ByVal context As GenerationContext, ByVal generator As BaseGenerator, ByVal isRecipientCourt As Boolean,
                                         ByVal documentRow As DocumentDS.DocumentRow, ByVal manProcId As Guid, ByVal mailer As ManagerProcedureForms.MailOutCreator,
                                         ByVal owner As IWin32Window) As ManagerProcedureForms.ActionEditForm.MailOutResult
        Dim entry = RegisterDocument(context, documentRow, manProcId, owner,
                                     Sub(recipients, name) mailer.CreateRecipientMailOuts(recipients, documentName:=name, documentId:=documentRow.document_id))
        Return If(entry Is Nothing, Nothing, New ManagerProcedureForms.ActionEditForm.MailOutResult(entry.Item1, entry.Item2))
    End Function

    ''' <summary>The merged document: one entry for the generator's document, as above without recipients.</summary>
    Public Shared Function PacketRequest(ByVal context As GenerationContext, ByVal generator As BaseGenerator, ByVal isRecipientCourt As Boolean,
                                         ByVal owner As IWin32Window) As CreditorClaims.ActionDocumentForm.MailOutResult
        Dim entry = CreateEntry(generator.ManProcID, DocumentBO.GetRowById(generator.DocumentID).name, context.paramCache.Props)
        Return New CreditorClaims.ActionDocumentForm.MailOutResult(entry.Item1, entry.Item2)
    End Function

    ''' <summary>The same for ActionEditForm, whose result type differs; it keeps the name that form's service calls.</summary>
    Public Shared Function CreateReportResponseLetter(ByVal context As GenerationContext, ByVal generator As BaseGenerator, ByVal isRecipientCourt As Boolean,
                                         ByVal owner As IWin32Window) As ManagerProcedureForms.ActionEditForm.MailOutResult
        Dim entry = CreateEntry(generator.ManProcID, DocumentBO.GetRowById(generator.DocumentID).name, context.paramCache.Props)
        Return New ManagerProcedureForms.ActionEditForm.MailOutResult(entry.Item1, entry.Item2)
    End Function

    ''' <summary>
    ''' One document per contact: one entry per contact, its number written into that contact's
    ''' parameter table (tables and contactIds are paired by position), results in the same order.
    ''' </summary>
    Public Shared Function PacketRequest(ByVal context As GenerationContext, ByVal generator As BaseGenerator, ByVal oneForAll As Boolean,
                                         ByVal tables As ArrayList, ByVal mailer As CreditorClaims.MailOutManager, ByVal documentRow As DocumentDS.DocumentRow,
                                         ByVal contactIds() As String, ByVal isRecipientCourt As Boolean, ByVal groupByAddress As Boolean,
                                         ByVal mergeDocuments As Boolean, ByVal numerate As Boolean, ByVal owner As IWin32Window) As IEnumerable(Of CreditorClaims.ActionDocumentForm.MailOutResult)
        Return CreateContactEntries(generator.ManProcID, documentRow, tables, contactIds).
            Select(Function(e) New CreditorClaims.ActionDocumentForm.MailOutResult(e.Item1, e.Item2)).ToList()
    End Function

    Public Shared Function PacketRequest(ByVal context As GenerationContext, ByVal generator As BaseGenerator, ByVal oneForAll As Boolean,
                                         ByVal tables As ArrayList, ByVal mailer As ManagerProcedureForms.MailOutCreator, ByVal documentRow As DocumentDS.DocumentRow,
                                         ByVal contactIds() As String, ByVal isRecipientCourt As Boolean, ByVal groupByAddress As Boolean,
                                         ByVal mergeDocuments As Boolean, ByVal numerate As Boolean, ByVal owner As IWin32Window) As IEnumerable(Of ManagerProcedureForms.ActionEditForm.MailOutResult)
        Return CreateContactEntries(generator.ManProcID, documentRow, tables, contactIds).
            Select(Function(e) New ManagerProcedureForms.ActionEditForm.MailOutResult(e.Item1, e.Item2)).ToList()
    End Function

    Private Shared Function RegisterDocument(ByVal context As GenerationContext, ByVal documentRow As DocumentDS.DocumentRow, ByVal manProcId As Guid,
                                             ByVal owner As IWin32Window, ByVal registerRecipients As Action(Of RecipientsModel(), String)) As Tuple(Of Guid, String)
        Dim recipients As RecipientsModel() = GetRecipients(context)
        If recipients.Length = 0 Then Return CreateEntry(manProcId, documentRow.name, context.paramCache.Props)

        Dim mailNumber As String = MailOutBO.GetNextMailNumber(manProcId, Nothing)
        Dim question As New System.Text.StringBuilder()
        question.AppendFormat("В реестр исходящей корреспонденции {0} {1}", StringUtils.GetNumEnding(recipients.Length, {"будет добавлена", "будет добавлено", "будет добавлено"}), recipients.Length)
        question.AppendFormat(vbCrLf & "{0}", StringUtils.GetNumEnding(recipients.Length, {"запись", "записи", "записей"}))
        If recipients.Length = 1 Then question.AppendFormat(" под номером {0}", mailNumber)
        question.Append(". Продолжить?")
        If Alert.OkCancel(owner, question.ToString()) Then
            SetMailNumber(context.paramCache.Props, mailNumber)
            registerRecipients(recipients, documentRow.name)
        End If
        Return Nothing
    End Function

    Private Shared Function CreateContactEntries(ByVal manProcId As Guid, ByVal documentRow As DocumentDS.DocumentRow, ByVal tables As ArrayList,
                                                 ByVal contactIds() As String) As List(Of Tuple(Of Guid, String))
        Dim entries As New List(Of Tuple(Of Guid, String))
        For i As Integer = 0 To If(contactIds Is Nothing, 0, contactIds.Length) - 1
            Dim table As InternalDS.PropsDataTable = If(tables IsNot Nothing AndAlso i < tables.Count, TryCast(tables(i), InternalDS.PropsDataTable), Nothing)
            entries.Add(CreateEntry(manProcId, documentRow.name, table))
        Next
        Return entries
    End Function

    ''' <summary>A new outgoing letter for the document under the next number of the procedure.</summary>
    Private Shared Function CreateEntry(ByVal manProcId As Guid, ByVal documentName As String, ByVal props As InternalDS.PropsDataTable) As Tuple(Of Guid, String)
        Dim data As New MailOutDS()
        Dim row As MailOutDS.MailOutRow = MailOutBO.NewMailOutRow(data)
        Dim mailNumber As String = MailOutBO.GetNextMailNumber(manProcId, Nothing)
        row.manproc_id = manProcId
        row.document_name = documentName
        row.send_date = Date.Now
        row.mail_number = mailNumber
        row.Setoriginal_document_idNull()
        row.sender = String.Empty
        row.sender_address = String.Empty
        row.include_report = False
        data.MailOut.AddMailOutRow(row)
        MailOutBO.Create(data)
        If props IsNot Nothing Then SetMailNumber(props, mailNumber)
        Return Tuple.Create(row.mail_id, mailNumber)
    End Function

#End Region

#Region "Archive"

    ''' <summary>
    ''' Stores the generated file in the document archive of the generator's procedure under the
    ''' action; Word output is stored compressed. No file gives Guid.Empty.
    ''' </summary>
    Public Shared Function ArchiveDocument(ByVal generator As BaseGenerator, ByVal documentRow As DocumentDS.DocumentRow, ByVal actionId As Guid,
                                           ByVal filePath As String, ByVal owner As IWin32Window) As Guid
        If String.IsNullOrEmpty(filePath) OrElse Not File.Exists(filePath) Then Return Guid.Empty
        Dim zipped As Boolean = Not documentRow.extend.EndsWith("excel")
        Dim content As Byte() = File.ReadAllBytes(filePath)
        If zipped Then content = ZippedData.Compress(content)
        Return DocumentArchiveBO.Insert(generator.ManProcID, actionId, documentRow.document_id, Date.Now, Date.Now,
                                        GenerationBO.GetDocumentName(documentRow.name, String.Empty), CShort(documentRow.type), content, New Byte() {}, zipped)
    End Function

    ''' <summary>Points the registry entry's original document at the archived file.</summary>
    Public Shared Sub RelatePacketRequestDocumentAndDocArchiveDocument(ByVal entry As CreditorClaims.ActionDocumentForm.MailOutResult, ByVal archiveId As Guid)
        RelateEntry(entry.MailOutId, archiveId)
    End Sub

    Public Shared Sub RelatePacketRequestDocumentAndDocArchiveDocument(ByVal entry As ManagerProcedureForms.ActionEditForm.MailOutResult, ByVal archiveId As Guid)
        RelateEntry(entry.MailId, archiveId)
    End Sub

    Private Shared Sub RelateEntry(ByVal mailId As Guid, ByVal archiveId As Guid)
        Dim data As MailOutDS = MailOutBO.GetById(mailId)
        Dim row As MailOutDS.MailOutRow = data.MailOut.FindBymail_id(mailId)
        If row Is Nothing Then Return
        DBCommon.SetDbValue(row, "original_document_id", Util.FormatGuid(archiveId), DBCommon.DBTypeEnum.Guid)
        MailOutBO.Update(data, Nothing, Nothing)
    End Sub

#End Region

    Private Shared Function GetRecipients(ByVal context As GenerationContext) As RecipientsModel()
        Return If(TryCast(context.mailOutList, RecipientsModel()), New RecipientsModel(-1) {})
    End Function

    Private Shared Function FindRow(ByVal table As InternalDS.PropsDataTable, ByVal datasource As String, ByVal dataname As String) As InternalDS.PropsRow
        Return table.FirstOrDefault(Function(r) r.dataname = dataname AndAlso (datasource Is Nothing OrElse r.datasource = datasource))
    End Function

    Private Shared Sub SetMailNumber(ByVal props As InternalDS.PropsDataTable, ByVal mailNumber As String)
        For Each row As InternalDS.PropsRow In props
            If row.dataname = MailOutField Then row.value = mailNumber
        Next
    End Sub

End Class
End Namespace
