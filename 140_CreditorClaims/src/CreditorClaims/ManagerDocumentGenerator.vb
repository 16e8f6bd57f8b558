' Builds and opens a document for a manager procedure. It loads the procedure row and maps its
' procedure_id to a template id and an object id. It then prepares generator parameters and edits
' the shared parameter cache before generating and opening the result. GenerateDocument drives the
' whole flow. Remove_SignData strips or restores the three signature parameters depending on
' withSign, AddProperties overwrites values by name, and GoogleAction reports the choice to
' analytics. The parameter cache and the managerSignNewAll table are instance fields, so they
' persist between calls on one instance. Signature rows are copied before Remove_SignData runs,
' and every cache edit must come before GenerationBO.GenerateDocument reads the cache.
Imports log4net
Imports OBVEVO.Analytics
Imports OBVEVO.Data
Imports OBVEVO.Data.BO
Imports OBVEVO.Reports
Imports OBVEVO.Reports.BO

Namespace CreditorClaims
Public Class ManagerDocumentGenerator

    Private Shared ReadOnly log As ILog = LogManager.GetLogger(GetType(ManagerDocumentGenerator))

    ''' <summary>
    ''' Holds paramCache, into which each call merges the generator's parameters. It is not
    ''' recreated between calls, so a second GenerateDocument on the same instance merges into rows
    ''' already present.
    ''' </summary>
    Private generationCtx As New GenerationContext()
    ''' <summary>
    ''' Replaced on every GenerateDocument call. Its AuthorID is passed on when the document is
    ''' opened.
    ''' </summary>
    Private generator As BaseGenerator
    ''' <summary>
    ''' Collects value copies of the signature parameter rows, so Remove_SignData can put them back
    ''' into the cache when a later call asks for the signature.
    ''' </summary>
    Private managerSignNewAll As New InternalDS

    ''' <summary>
    ''' documentTypeId is not interpreted here; it is passed straight through to
    ''' GenerationBO.GenerateDocument. recipient is JSON text, and id is only used as the folder
    ''' part of the display name.
    ''' </summary>
    Public Sub GenerateDocument(manProcId As Guid, documentTypeId As DateTime, Sum As String, withSign As Boolean, recipient As String, Optional cal_group_title As Boolean = False, Optional id As String = "")
        Dim manProcDS As ManagerProcedureDS =
                ManagerProcedureBO.GetByManProcId(manProcId)

        ' An unknown manProcId yields an empty table, and the method stops with ArgumentException
        ' before anything is generated.
        If manProcDS.ManagerProcedure.Count = 0 Then
            Throw New ArgumentException("Такая процедура не существует")
        End If

        Dim manProcRow As ManagerProcedureDS.ManagerProcedureRow =
                manProcDS.ManagerProcedure(0)

        ' Both helpers throw ArgumentException for a procedure_id outside the five values they
        ' handle, so unsupported procedures stop here before any generator is built.
        Dim documentBaseId As Guid = GetTemplateId(manProcRow)
        Dim caseAidocId As Guid = GetObjId(manProcRow)
        ' Stays empty and is passed unchanged to both the generator and
        ' GenerationBO.GenerateDocument.
        Dim SubjectId As Guid = Guid.Empty 'Идентификатор участника судебного дела

        generator =
            New DocumentGenerator(documentBaseId,
                                  manProcId,
                                  manProcRow.manager_id,
                                  manProcRow.procedure_id,
                                  manProcRow.deptor_id,
                                  caseAidocId, SubjectId, False, False)

        generator.PrepareParameters(documentBaseId)
        ' From here on, all edits target generationCtx.paramCache.Props rather than
        ' generator.Params.
        generationCtx.paramCache.Merge(generator.Params)

        Dim props = generationCtx.paramCache.Props
        ' Copies the ItemArray values of the three signature parameters into managerSignNewAll. It
        ' replaces report_recipient with text built from the recipient JSON only when recipient is
        ' non-empty; otherwise the merged value stays.
        For Each row As InternalDS.PropsRow In props
            Select Case row.dataname
                Case "manager_sign"
                    managerSignNewAll.Props.Rows.Add(row.ItemArray)
                Case "manager_sign_custom"
                    managerSignNewAll.Props.Rows.Add(row.ItemArray)
                Case "manager_sign_min"
                    managerSignNewAll.Props.Rows.Add(row.ItemArray)
                Case "report_recipient"
                    If Not String.IsNullOrEmpty(recipient) Then
                        Dim job As New RecipientTextBuilder(manProcId, "system", True, True)
                        row.value = job.RecipientsFromJson(recipient)
                    End If
            End Select
        Next

        ' With withSign False, the signature rows are removed from the cache; with True, any
        ' missing ones are restored from managerSignNewAll. RemoveList is not passed here, so only
        ' the cache is touched.
        Remove_SignData(withSign) 'Удаляем факсимиле заменяем подписью

        ' Analytics errors are logged and swallowed, so generation continues either way.
        GoogleAction(withSign)

        ' Example: Sum "" or Nothing gives Sum_data Nothing, and nothing is updated. Sum "1500"
        ' sets the value of an existing row named mail_out to "1500". A missing mail_out row is
        ' not created.
        Dim Sum_data As String = IIf(String.IsNullOrEmpty(Sum), Nothing, Sum)

        If Not String.IsNullOrEmpty(Sum_data) Then
            Dim ParametrNew As New Dictionary(Of String, String)
            ParametrNew.Add("mail_out", Sum_data)

            Dim Update_property As New ArrayList
            Update_property.Add(generationCtx.paramCache.Props)
            AddProperties(ParametrNew, Update_property)
        End If


        ' The cache passed here must already reflect the signature and mail_out edits made above.
        Dim documentId As Guid = GenerationBO.GenerateDocument(caseAidocId,
                    documentBaseId, generator, documentTypeId,
                    generationCtx.paramCache.Props, False, SubjectId, "", Launcher.Host.IsTrial, "").Value

        ' True only when the manager's name equals the fixed test name exactly. It is passed to
        ' OpenDocument separately from Launcher.Host.IsTrial.
        Dim TrialView As Boolean = IIf(ManagerBO.GetManagerName(manProcRow.manager_id, False, Nothing, False, Nothing).Equals("Тестов Тест Тестович"), True, False)

        Dim change_view_name As String = String.Empty
        ' Only when cal_group_title is True does the opened document get a display name; otherwise
        ' change_view_name stays empty.
        If cal_group_title = True Then

            Dim ProcName As String = DBCommon.GetShortCurrentProcedureName(DBCommon.GetProcedureType(manProcRow.procedure_id, Nothing))
            Dim ReportName As String = "Отчет арбитражного управляющего"

            ' The short procedure code picks the report title. Any code not listed, including an
            ' empty one, falls back to the generic title.
            Select Case ProcName
                Case "Н"
                    ReportName = "Отчет временного управляющего"
                Case "КП"
                    ReportName = "Отчет конкурсного управляющего"
                Case "РД", "РИ"
                    ReportName = "Отчет финансового управляющего"
                Case Else
                    ReportName = "Отчет арбитражного управляющего"
            End Select

            Dim Date_update As String = DateTime.Now.ToString("dd.MM.yyyy")

            Dim NewDocName As String = String.Format("{0} ({1}) от {2}", ReportName, ProcName, Date_update)
            ' Example: ProcName "КП" and id "Folder" give Folder combined with "<title> (КП) от
            ' dd.MM.yyyy.pdf", dated with the current local date. With id empty, Path.Combine
            ' returns just the file name.
            change_view_name = IO.Path.Combine(id, NewDocName & ".pdf")
        End If

        GenerationBO.OpenDocument(documentId, Launcher.Host.IsTrial, TrialView, cal_group_title, change_view_name, generator.AuthorID)
    End Sub

    ''' <summary>
    ''' Sends one of two analytics actions, chosen by withSign.
    ''' </summary>
    Private Sub GoogleAction(withSign As Boolean)
        Try
            If withSign Then
                GoogleAnalytics.Instance().SendAction("Подпись", "Генерация документа с подписью АУ",
                                                      "Документ с подписью АУ")
            Else
                GoogleAnalytics.Instance().SendAction("Подпись", "Генерация документа без подписи АУ",
                                                      "Документ без подписи АУ")
            End If
        Catch ex As Exception
            log.ErrorFormat("Ошибка при отправке события о генерации документа с подписью АУ: {0}", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Toggles manager_sign, manager_sign_custom and manager_sign_min in the cache, and optionally
    ''' in each PropsDataTable of RemoveList. Errors are logged and swallowed, both for the whole
    ''' method and per table, so a failure can leave the cache partly changed without the caller
    ''' knowing.
    ''' </summary>
    Private Sub Remove_SignData(withSign As Boolean, Optional ByRef RemoveList As ArrayList = Nothing)
        Try
            If withSign = False Then
                ' Each of the three names is handled the same way. The row is looked up in the
                ' cache, and a copy of its values goes to managerSignNewAll only when that table
                ' already holds a row of the same name. The row is then deleted from the cache.
                Dim manager_sign As InternalDS.PropsRow = generationCtx.paramCache.Props.FirstOrDefault(Function(x) x.dataname = "manager_sign")
                If manager_sign Is Nothing = False Then
                    Dim old_propert = managerSignNewAll.Props.FirstOrDefault(Function(x) x.dataname = "manager_sign")
                    If old_propert Is Nothing = False Then managerSignNewAll.Props.Rows.Add(manager_sign.ItemArray)
                    generationCtx.paramCache.Props.RemovePropsRow(manager_sign)
                End If
                Dim manager_sign_custom As InternalDS.PropsRow = generationCtx.paramCache.Props.FirstOrDefault(Function(x) x.dataname = "manager_sign_custom")
                If manager_sign_custom Is Nothing = False Then
                    Dim old_propert = managerSignNewAll.Props.FirstOrDefault(Function(x) x.dataname = "manager_sign_custom")
                    If old_propert Is Nothing = False Then managerSignNewAll.Props.Rows.Add(manager_sign_custom.ItemArray)
                    generationCtx.paramCache.Props.RemovePropsRow(manager_sign_custom)
                End If
                Dim manager_sign_min As InternalDS.PropsRow = generationCtx.paramCache.Props.FirstOrDefault(Function(x) x.dataname = "manager_sign_min")
                If manager_sign_min Is Nothing = False Then
                    Dim old_propert = managerSignNewAll.Props.FirstOrDefault(Function(x) x.dataname = "manager_sign_min")
                    If old_propert Is Nothing = False Then managerSignNewAll.Props.Rows.Add(manager_sign_min.ItemArray)
                    generationCtx.paramCache.Props.RemovePropsRow(manager_sign_min)
                End If
                ' Each RemoveList item is cast to PropsDataTable. An item of another type fails
                ' the cast, is logged, and the loop moves on to the next item.
                If RemoveList Is Nothing = False Then
                    For Each CollList In RemoveList
                        Try
                            Dim SignatureTable As InternalDS.PropsDataTable = CType(CollList, InternalDS.PropsDataTable)
                            If SignatureTable.FirstOrDefault(Function(x) x.dataname = "manager_sign") Is Nothing = False Then
                                SignatureTable.RemovePropsRow(SignatureTable.FirstOrDefault(Function(x) x.dataname = "manager_sign"))
                            End If
                            If SignatureTable.FirstOrDefault(Function(x) x.dataname = "manager_sign_custom") Is Nothing = False Then
                                SignatureTable.RemovePropsRow(SignatureTable.FirstOrDefault(Function(x) x.dataname = "manager_sign_custom"))
                            End If
                            If SignatureTable.FirstOrDefault(Function(x) x.dataname = "manager_sign_min") Is Nothing = False Then
                                SignatureTable.RemovePropsRow(SignatureTable.FirstOrDefault(Function(x) x.dataname = "manager_sign_min"))
                            End If
                        Catch ex As Exception
                            log.ErrorFormat("Ошибка при удалении параметра факсимиле подписи АУ: {0}", ex)
                        End Try
                    Next
                End If
            Else
                ' Restores only names absent from the cache, so a row still present is not added
                ' twice. When managerSignNewAll holds several copies of a name, FirstOrDefault
                ' takes the earliest one.
                Dim old_manager_sign_new As InternalDS.PropsRow = managerSignNewAll.Props.FirstOrDefault(Function(x) x.dataname = "manager_sign")
                Dim old_manager_sign_custom_new As InternalDS.PropsRow = managerSignNewAll.Props.FirstOrDefault(Function(x) x.dataname = "manager_sign_custom")
                Dim old_manager_sign_min_new As InternalDS.PropsRow = managerSignNewAll.Props.FirstOrDefault(Function(x) x.dataname = "manager_sign_min")
                If old_manager_sign_new Is Nothing = False Then
                    Dim new_propert = generationCtx.paramCache.Props.FirstOrDefault(Function(x) x.dataname = "manager_sign")
                    If new_propert Is Nothing = True Then generationCtx.paramCache.Props.Rows.Add(old_manager_sign_new.ItemArray)
                End If
                If old_manager_sign_custom_new Is Nothing = False Then
                    Dim new_propert = generationCtx.paramCache.Props.FirstOrDefault(Function(x) x.dataname = "manager_sign_custom")
                    If new_propert Is Nothing = True Then generationCtx.paramCache.Props.Rows.Add(old_manager_sign_custom_new.ItemArray)
                End If
                If old_manager_sign_min_new Is Nothing = False Then
                    Dim new_propert = generationCtx.paramCache.Props.FirstOrDefault(Function(x) x.dataname = "manager_sign_min")
                    If new_propert Is Nothing = True Then generationCtx.paramCache.Props.Rows.Add(old_manager_sign_min_new.ItemArray)
                End If
                If RemoveList Is Nothing = False Then
                    For Each CollList In RemoveList
                        Try
                            Dim SignatureTable As InternalDS.PropsDataTable = CType(CollList, InternalDS.PropsDataTable)
                            Dim old_manager_sign_new_update = SignatureTable.FirstOrDefault(Function(x) x.dataname = "manager_sign")
                            ' The same rule applies to each table: the saved copy is added only
                            ' when the table lacks that name and a saved copy exists.
                            If old_manager_sign_new_update Is Nothing = True Then
                                If Not old_manager_sign_new Is Nothing = True Then
                                    SignatureTable.Rows.Add(old_manager_sign_new.ItemArray)
                                End If
                            End If
                            Dim old_manager_sign_custom_update = SignatureTable.FirstOrDefault(Function(x) x.dataname = "manager_sign_custom")
                            If old_manager_sign_custom_update Is Nothing = True Then
                                If Not old_manager_sign_custom_new Is Nothing = True Then
                                    SignatureTable.Rows.Add(old_manager_sign_custom_new.ItemArray)
                                End If
                            End If
                            Dim old_manager_sign_min_update = SignatureTable.FirstOrDefault(Function(x) x.dataname = "manager_sign_min")
                            If old_manager_sign_min_update Is Nothing = True Then
                                If Not old_manager_sign_min_new Is Nothing = True Then
                                    SignatureTable.Rows.Add(old_manager_sign_min_new.ItemArray)
                                End If
                            End If
                        Catch ex As Exception
                            log.ErrorFormat("Ошибка при добавлении параметра факсимиле подписи АУ: {0}", ex)
                        End Try
                    Next
                End If
            End If
        Catch ex As Exception
            log.ErrorFormat("Ошибка при работе с факсимиле подписи АУ: {0}", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Maps procedure_id to the template id used by DocumentGenerator and GenerationBO. Five
    ''' procedure ids are recognised; any other throws ArgumentException.
    ''' </summary>
    Private Function GetTemplateId(manProcRow As ManagerProcedureDS.ManagerProcedureRow) As Guid
        Dim TemplateId As Guid
        Dim _nBank As Guid = New Guid("00000032-0000-0000-0000-000000000000")
        Dim _nCreditOrg As Guid = New Guid("000001cd-0000-0000-0000-000000000000")
        Dim _nCreditOrg2 As Guid = New Guid("000001b3-0000-0000-0000-000000000000")
        Dim _nGroupCreditOrg As Guid = New Guid("000001b4-0000-0000-0000-000000000000")
        Dim _nIpGroup As Guid = New Guid("000001cd-0000-0000-0000-000000000000")

        Select Case manProcRow.procedure_id
            Case Guid.Parse("00000005-0000-0000-0000-000000000000") 'Конкурсное производство - банкротство гражданина
                TemplateId = _nBank
            Case Guid.Parse("00000006-0000-0000-0000-000000000000") 'Конкурное производство - Банкротство предприятий
                TemplateId = _nCreditOrg
            Case Guid.Parse("00000009-0000-0000-0000-000000000000") 'реструктуризация долгов гражданина
                TemplateId = _nCreditOrg2
            Case Guid.Parse("0000000A-0000-0000-0000-000000000000") 'реализация имущества гражданина
                TemplateId = _nGroupCreditOrg
            Case Guid.Parse("00000008-0000-0000-0000-000000000000") 'процедуры наблюдения
                TemplateId = _nIpGroup
            Case Else
                Throw New ArgumentException("Неверный тип процедуры")
        End Select

        Return TemplateId
    End Function

    ''' <summary>
    ''' Covers the same five procedure ids as GetTemplateId and returns the id passed on as
    ''' caseAidocId. Keep both Select blocks in step when adding a procedure, or one helper will
    ''' throw while the other succeeds.
    ''' </summary>
    Private Function GetObjId(manProcRow As ManagerProcedureDS.ManagerProcedureRow) As Guid
        Dim TypeRegion As Guid
        Dim _nTypeTreatingTypeDelivery As Guid = New Guid("000003f7-0000-0000-0000-000000000000")
        Dim _nTypeTreating As Guid = New Guid("00000464-0000-0000-0000-000000000000")
        Dim _nTypeDelivery As Guid = New Guid("00000485-0000-0000-0000-000000000000")
        Dim _nTypeDelivery2 As Guid = New Guid("00000495-0000-0000-0000-000000000000")
        Dim _nTypeTreatingTypeDeliveryIn As Guid = New Guid("0000052d-0000-0000-0000-000000000000")

        Select Case manProcRow.procedure_id
            Case Guid.Parse("00000005-0000-0000-0000-000000000000") 'Конкурсное производство - банкротство гражданина
                TypeRegion = _nTypeTreatingTypeDelivery
            Case Guid.Parse("00000006-0000-0000-0000-000000000000") 'Конкурное производство - Банкротство предприятий
                TypeRegion = _nTypeTreating
            Case Guid.Parse("00000009-0000-0000-0000-000000000000") 'реструктуризация долгов гражданина
                TypeRegion = _nTypeDelivery
            Case Guid.Parse("0000000A-0000-0000-0000-000000000000") 'реализация имущества гражданина
                TypeRegion = _nTypeDelivery2
            Case Guid.Parse("00000008-0000-0000-0000-000000000000") 'процедуры наблюдения
                TypeRegion = _nTypeTreatingTypeDeliveryIn
            Case Else
                Throw New ArgumentException("Неверный тип процедуры")
        End Select

        Return TypeRegion
    End Function

    ''' <summary>
    ''' Overwrites the value only of rows whose dataname is a key in ParametrNew; keys with no
    ''' matching row are ignored. Every ArrayList item must be a PropsDataTable, or the For Each
    ''' conversion throws.
    ''' </summary>
    Private Sub AddProperties(ParametrNew As Dictionary(Of String, String), ChangeProperty As ArrayList)
        For Each collection As InternalDS.PropsDataTable In ChangeProperty
            For Each row As InternalDS.PropsRow In collection.Rows
                If ParametrNew.ContainsKey(row.dataname) Then
                    row.value = ParametrNew(row.dataname)
                End If
            Next
        Next
    End Sub
End Class
End Namespace
