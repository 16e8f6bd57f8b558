' Generates one petition document per manager procedure in a batch. GeneratePetitions drives the
' run. For each procedure it picks a document type, builds a DocumentGenerator and copies its
' parameters into a GenerationContext. It then caches and either strips or restores the three
' facsimile signature rows through ApplySignParams, fills in the outgoing mail value with
' UpdatePropValues, finds a free file name with the help of CountSameNameFiles, and hands
' everything to GenerationBO. The paramCache field is the only state these steps share, and it is
' emptied and refilled on every pass.
Imports OBVEVO.Data
Imports OBVEVO.Reports
Imports OBVEVO.Analytics
Imports log4net
Imports OBVEVO.Common
Imports System.IO

Namespace ManagerProcedureForms
Public Class PetitionGenerator
   Private Shared Logger As ILog = LogManager.GetLogger(GetType(PetitionGenerator))
    ''' <summary>
    ''' Lives as long as this instance and holds the signature rows of the procedure being
    ''' generated, so that they can be put back into its parameters.
    ''' </summary>
    Private paramCache As InternalDS

    ''' <summary>
    ''' The cache is created once per instance, so it outlives a single GeneratePetitions call, but
    ''' each procedure's pass clears it before use.
    ''' </summary>
    Public Sub New()
        paramCache = New InternalDS
    End Sub

    ''' <summary>
    ''' Procedures are handled in list order inside one Try, so an exception on any procedure skips
    ''' the rest and the folder opening. The error is logged and shown, not rethrown. The list's
    ''' size also decides the last argument passed to GenerationBO and whether the folder is opened.
    ''' </summary>
    Public Sub GeneratePetitions(ByVal procedures As List(Of ManagerProcedureDS.ManagerProcedureRow), ByVal documentDate As DateTime, ByVal mailOut As String,
                 ByVal withSign As Boolean, Optional ByVal toPdf As Boolean = False,
                 Optional ByVal openFolder As Boolean = False, Optional ByVal targetFolder As String = "")
        Try
            ' Every procedure in the batch uses this one template and an empty parent id.
            Dim templateId As New Guid("{0000299B-0000-0000-0000-000000000000}")
            Dim parentId As Guid = Guid.Empty
            Dim folder As String = String.Empty
            Dim canOpenFolder As Boolean = True

            For Each procRow As ManagerProcedureDS.ManagerProcedureRow In procedures
                ' Throws for any procedure type outside the three mapped ones, which ends the
                ' batch in the Catch below.
                Dim docTypeId As Guid = GetDocumentTypeId(procRow)
                ' Takes the first row of the lookup result, so the manager must exist for the
                ' procedure to be generated.
                Dim manager As ManagerDS.ManagerRow = BO.ManagerBO.GetById(procRow.manager_id).Manager(0)

                ' A manager without a signature image turns the signature off for that procedure
                ' only; later procedures whose managers have images still get it.
                Dim signThis As Boolean = withSign AndAlso Not manager.Issign_imageNull

                Dim generator As BaseGenerator = New DocumentGenerator(templateId, procRow.manproc_id, procRow.manager_id,
                                                   procRow.procedure_id, procRow.deptor_id,
                                                   docTypeId, parentId,
                                                   False, False)

                ' Parameters must be prepared before generator.Params is read on the next lines.
                generator.PrepareParameters(templateId)

                Dim context As New GenerationContext()
                ' The generator's parameter table is merged into the context, and the rest of the
                ' method reads and edits only these merged Props rows.
                context.paramCache.Merge(CType(generator.Params, DataTable))

                ' Each pass replaces the cached signature rows with this procedure's own.
                paramCache.Props.Clear()
                ' Every row with one of the three signature names is copied, so duplicate rows
                ' with the same name are all cached.
                For Each propRow As InternalDS.PropsRow In context.paramCache.Props

                    Dim dataName As String = propRow.dataname

                    Select Case (dataName)
                        Case "manager_sign"
                            paramCache.Props.Rows.Add(propRow.ItemArray)
                        Case "manager_sign_custom"
                            paramCache.Props.Rows.Add(propRow.ItemArray)
                        Case "manager_sign_min"
                            paramCache.Props.Rows.Add(propRow.ItemArray)
                    End Select
                Next


                '21466 подпись
                ApplySignParams(signThis, context)
                ' One analytics event is sent per procedure, reflecting that procedure's own
                ' signature decision.
                AnalyticsEvendSend(signThis)

                ' An empty or Nothing mailOut leaves the template's mail_out value untouched. Any
                ' other text replaces the value of every row named mail_out.
                Dim mailValue As String = CStr(IIf(String.IsNullOrEmpty(mailOut), Nothing, mailOut))
                If (Not String.IsNullOrEmpty(mailValue)) Then
                    Dim values As New Dictionary(Of String, String)
                    values.Add("mail_out", mailValue)

                    Dim tables As New ArrayList
                    tables.Add(context.paramCache.Props)
                    UpdatePropValues(values, tables)
                End If

                BO.ManagerBO.GetManagerName(procRow.manager_id, False, Nothing, False, Nothing)
                ' The debtor comes from the generator's DeptorID and is used only for its short
                ' name in the file name.
                Dim debtor As DeptorDS.DeptorRow = BO.DeptorBO.GetById(generator.DeptorID).Deptor(0)
                Dim docPath, outputPath, ext, procedureName, debtorName, docTitle, fileName As String
                docPath = String.Empty
                outputPath = String.Empty
                ext = ".doc"
                ' Only the extension used in the collision check depends on toPdf. docPath always
                ' gets ".doc", and outputPath carries no extension.
                If toPdf Then ext = ".pdf"
                procedureName = DBCommon.GetShortCurrentProcedureName(DBCommon.GetProcedureType(procRow.procedure_id, Nothing))
                debtorName = BO.DeptorBO.GetShortDebtorName(debtor)
                docTitle = "Ходатайство_о_перечислении_с_депозита_суда"

                ' An explicit targetFolder wins. Otherwise the manager's deposit folder is used,
                ' so in a batch the folder can differ per procedure.
                If String.IsNullOrEmpty(targetFolder) Then
                    folder = BO.FileStorageBO.InitDepositFolder(procRow.manager_id)
                Else
                    folder = targetFolder
                End If

                If Not Directory.Exists(folder) Then
                    Directory.CreateDirectory(folder)
                End If

                ' Base name is title, debtor short name and procedure short name joined by
                ' underscores.
                fileName = String.Format("{0}_{1}_{2}", docTitle, debtorName, procedureName)

                ' The suffix starts from the count of files whose path contains both the base name
                ' and the extension, and moves up past any number already taken. For example, with
                ' "X.pdf" and "X(1).pdf" present the count is 2, giving "X(2)".
                If File.Exists(Path.Combine(folder, fileName + ext)) Then
                    ' The count alone can land on a taken number when suffixes have gaps. With
                    ' "X.pdf" and "X(2).pdf" present the count is 2, "X(2).pdf" exists, so the
                    ' loop moves on to "X(3)".
                    Dim suffixNumber As Integer = CInt(CountSameNameFiles(folder, fileName, ext))
                    While File.Exists(Path.Combine(folder, String.Format("{0}({1}){2}", fileName, suffixNumber, ext)))
                        suffixNumber += 1
                    End While
                    Dim sameNamesSuffix As String = String.Format("({0})", suffixNumber)
                    fileName = fileName + sameNamesSuffix
                    ' From here fileName is a full path, and both outputs are built from it in the
                    ' same way as the branch without a suffix.
                    fileName = Path.Combine(folder, fileName)
                    docPath = fileName + ".doc"
                    outputPath = fileName
                Else
                    docPath = Path.Combine(folder, fileName + ".doc")
                    outputPath = Path.Combine(folder, fileName)
                End If

                ' The last argument is True only when exactly one procedure is generated.
                If procedures.Count = 1 Then
                    BO.GenerationBO.GeneratePetitionToCourtForOneOrMoreProcedure(docTypeId,
                                                                                 templateId,
                                                                                 generator,
                                                                                 documentDate,
                                                                                 generator.AuthorID,
                                                                                 docPath,
                                                                                 context.paramCache.Props, toPdf, outputPath, True)
                Else
                    ' For a batch of Word documents the folder is opened even if the caller passed
                    ' openFolder as False.
                    If Not toPdf Then openFolder = True
                    BO.GenerationBO.GeneratePetitionToCourtForOneOrMoreProcedure(docTypeId,
                                                   templateId,
                                                   generator,
                                                   documentDate,
                                                   generator.AuthorID,
                                                   docPath,
                                                   context.paramCache.Props, toPdf, outputPath, False)
                End If
            Next

            ' The folder opened is the one from the last procedure processed. A single-procedure
            ' run never opens it here.
            If procedures.Count > 1 AndAlso Not String.IsNullOrEmpty(folder) AndAlso openFolder And canOpenFolder Then
                Process.Start(folder)
            End If

        Catch ex As Exception
            ' Only the message is logged here. The full exception goes to the alert shown to the
            ' user.
            Logger.Error(String.Format("Ошибка при генерации документа Ходатайство в суд после завершения процедуры: {0}", ex.Message))
            Alert.ErrorMessage(Nothing, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Sends one of two analytics actions depending on the flag. A failure is only logged, so
    ''' generation carries on without the event.
    ''' </summary>
    Private Sub AnalyticsEvendSend(ByVal withSign As Boolean)
        Try
            If (withSign) Then
                GoogleAnalytics.Instance().SendAction("Подпись", "Генерация документа с подписью АУ", "Документ с подписью АУ")
            Else
                GoogleAnalytics.Instance().SendAction("Подпись", "Генерация документа без подписи АУ", "Документ без подписи АУ")
            End If
        Catch ex As Exception
            Logger.ErrorFormat("Ошибка при отправке события о генерации документа с подписью АУ: {0}", ex)
        End Try
    End Sub

    ''' <summary>
    ''' When withSign is False, the three facsimile rows are removed from the context and, if given,
    ''' from each table in propTables. When it is True, the cached rows are added back wherever a
    ''' row with that name is missing, so repeated calls never duplicate one. Errors in the whole
    ''' method are logged and swallowed.
    ''' </summary>
    Private Sub ApplySignParams(ByVal withSign As Boolean, ByVal context As GenerationContext,
                         Optional ByRef propTables As ArrayList = Nothing)

        Try
            ' Without a signature, the three facsimile rows are removed from this document's
            ' parameters. A row is copied back to the cache only when the cache holds no row
            ' with that name yet.
            If withSign = False Then
                ' Only the first row with each name is looked at. Any further duplicates stay in
                ' the context.
                Dim signRow As InternalDS.PropsRow = context.paramCache.Props.FirstOrDefault(Function(x) x.dataname = "manager_sign")
                If Not signRow Is Nothing Then
                    If paramCache.Props.FirstOrDefault(Function(x) x.dataname = "manager_sign") Is Nothing Then
                        paramCache.Props.Rows.Add(signRow.ItemArray)
                    End If
                    context.paramCache.Props.RemovePropsRow(signRow)
                End If

                Dim customRow As InternalDS.PropsRow = context.paramCache.Props.FirstOrDefault(Function(x) x.dataname = "manager_sign_custom")
                If Not customRow Is Nothing Then
                    If paramCache.Props.FirstOrDefault(Function(x) x.dataname = "manager_sign_custom") Is Nothing Then
                        paramCache.Props.Rows.Add(customRow.ItemArray)
                    End If
                    context.paramCache.Props.RemovePropsRow(customRow)
                End If

                Dim minRow As InternalDS.PropsRow = context.paramCache.Props.FirstOrDefault(Function(x) x.dataname = "manager_sign_min")
                If Not minRow Is Nothing Then
                    If paramCache.Props.FirstOrDefault(Function(x) x.dataname = "manager_sign_min") Is Nothing Then
                        paramCache.Props.Rows.Add(minRow.ItemArray)
                    End If
                    context.paramCache.Props.RemovePropsRow(minRow)
                End If

                ' Each table is handled in its own Try, so a table that fails the cast or removal
                ' is logged and the remaining tables are still processed.
                If Not propTables Is Nothing Then
                    For Each tableItem In propTables
                        Try
                            Dim table As InternalDS.PropsDataTable = CType(tableItem, InternalDS.PropsDataTable)
                            ' Removes only the first matching row per name from each extra table.
                            If Not table.FirstOrDefault(Function(x) x.dataname = "manager_sign") Is Nothing Then
                                table.RemovePropsRow(table.FirstOrDefault(Function(x) x.dataname = "manager_sign"))
                            End If

                            If Not table.FirstOrDefault(Function(x) x.dataname = "manager_sign_custom") Is Nothing Then
                                table.RemovePropsRow(table.FirstOrDefault(Function(x) x.dataname = "manager_sign_custom"))
                            End If

                            If Not table.FirstOrDefault(Function(x) x.dataname = "manager_sign_min") Is Nothing Then
                                table.RemovePropsRow(table.FirstOrDefault(Function(x) x.dataname = "manager_sign_min"))
                            End If
                        Catch ex As Exception
                            Logger.ErrorFormat("Ошибка при удалении параметра факсимиле подписи АУ: {0}", ex)
                        End Try
                    Next
                End If
            Else
                ' The cached rows are looked up once and reused for the context and for every
                ' extra table.
                Dim cachedSign As InternalDS.PropsRow = paramCache.Props.FirstOrDefault(Function(x) x.dataname = "manager_sign")
                Dim cachedCustom As InternalDS.PropsRow = paramCache.Props.FirstOrDefault(Function(x) x.dataname = "manager_sign_custom")
                Dim cachedMin As InternalDS.PropsRow = paramCache.Props.FirstOrDefault(Function(x) x.dataname = "manager_sign_min")

                If Not cachedSign Is Nothing Then
                    ' A row already present in the context keeps its own value. The cache only
                    ' fills in missing names.
                    If Not context.paramCache.Props.FirstOrDefault(Function(x) x.dataname = "manager_sign") Is Nothing Then
                    Else
                        context.paramCache.Props.Rows.Add(cachedSign.ItemArray)
                    End If
                End If

                If Not cachedCustom Is Nothing Then
                    If Not context.paramCache.Props.FirstOrDefault(Function(x) x.dataname = "manager_sign_custom") Is Nothing Then
                    Else
                        context.paramCache.Props.Rows.Add(cachedCustom.ItemArray)
                    End If
                End If

                If Not cachedMin Is Nothing Then
                    If Not context.paramCache.Props.FirstOrDefault(Function(x) x.dataname = "manager_sign_min") Is Nothing Then
                    Else
                        context.paramCache.Props.Rows.Add(cachedMin.ItemArray)
                    End If
                End If

                If Not propTables Is Nothing Then
                    For Each tableItem In propTables
                        Try
                            Dim table As InternalDS.PropsDataTable = CType(tableItem, InternalDS.PropsDataTable)
                            ' Extra tables get a cached row only where that name is absent and the
                            ' cache actually holds such a row.
                            If table.FirstOrDefault(Function(x) x.dataname = "manager_sign") Is Nothing Then
                                If Not cachedSign Is Nothing Then
                                    table.Rows.Add(cachedSign.ItemArray)
                                End If
                            End If
                            If table.FirstOrDefault(Function(x) x.dataname = "manager_sign_custom") Is Nothing Then
                                If Not cachedCustom Is Nothing Then
                                    table.Rows.Add(cachedCustom.ItemArray)
                                End If
                            End If
                            If table.FirstOrDefault(Function(x) x.dataname = "manager_sign_min") Is Nothing Then
                                If Not cachedMin Is Nothing Then
                                    table.Rows.Add(cachedMin.ItemArray)
                                End If
                            End If
                        Catch ex As Exception
                            Logger.ErrorFormat("Ошибка при добавлении параметра факсимиле подписи АУ: {0}", ex)
                        End Try
                    Next
                End If
            End If
        Catch ex As Exception
            Logger.ErrorFormat("Ошибка при работе с факсимиле подписи АУ: {0}", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Maps each of three procedure ids to its own document type id. Any other id raises
    ''' ArgumentException.
    ''' </summary>
    Private Function GetDocumentTypeId(ByVal procRow As ManagerProcedureDS.ManagerProcedureRow) As Guid
        Dim firstDocTypeId As New Guid("00000486-0000-0000-0000-000000000000")
        Dim secondDocTypeId As New Guid("00000498-0000-0000-0000-000000000000")
        Dim thirdDocTypeId As New Guid("0000054B-0000-0000-0000-000000000000")

        Select Case procRow.procedure_id
            Case New Guid("00000009-0000-0000-0000-000000000000")
                Return firstDocTypeId
            Case New Guid("0000000A-0000-0000-0000-000000000000")
                Return secondDocTypeId
            Case New Guid("0000000B-0000-0000-0000-000000000000")
                Return thirdDocTypeId
            Case Else
                Throw New ArgumentException("Неверный тип процедуры")
        End Select
    End Function

    ''' <summary>
    ''' Every row in every table is checked, and a row whose dataname is a key gets that key's
    ''' value. Names missing from the dictionary leave rows unchanged. An item that is not a Props
    ''' table throws to the caller.
    ''' </summary>
    Private Sub UpdatePropValues(ByVal values As Dictionary(Of String, String), ByVal tables As ArrayList)
        Dim propsTable As InternalDS.PropsDataTable
        For Each tableItem In tables
            propsTable = CType(tableItem, InternalDS.PropsDataTable)
            For Each propRow As InternalDS.PropsRow In propsTable.Rows
                If values.ContainsKey(propRow.dataname) Then
                    propRow.value = values.Item(propRow.dataname)
                End If
            Next
        Next
    End Sub

    ''' <summary>
    ''' Counts only files directly in the folder, using a plain substring test on the full path. Any
    ''' file whose path contains both the name and the extension is counted, including longer names
    ''' that start with the same text. The count is returned as text and converted back by the
    ''' caller.
    ''' </summary>
    Private Function CountSameNameFiles(ByRef folderPath As String, ByRef namePart As String, ByVal ext As String) As String
        Dim matches As New List(Of String)
        Dim files As String() = Directory.GetFiles(folderPath)
        For i As Integer = 0 To files.Length - 1
            If files(i).Contains(namePart) AndAlso files(i).Contains(ext) Then
                matches.Add(files(i))
            End If
        Next
        Return matches.Count.ToString()
    End Function

End Class
End Namespace
