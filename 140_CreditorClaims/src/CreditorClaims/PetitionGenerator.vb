' Generates one court petition per selected procedure, each from its own parameter set. For each
' procedure row it maps the procedure to a registry code, builds a DocumentGenerator and copies
' its parameters into a fresh GenerationContext. It then strips or restores the manager signature
' rows through ApplyManagerSign, which relies on the signProps table being filled from that same
' context just before the call. Finally it optionally writes the outgoing mail value, picks a free
' file name in the target folder and hands everything to the report generation call. The first
' exception ends the whole batch and is logged and shown to the user.
Imports OBVEVO.[Data]
Imports OBVEVO.Data.BO
Imports OBVEVO.Analytics
Imports OBVEVO.Common
Imports OBVEVO.Reports

Namespace CreditorClaims
Public Class PetitionGenerator
    ''' <summary>
    ''' Lives as long as this generator and holds the signature parameter rows of the procedure
    ''' being generated. ApplyManagerSign restores signatures from it.
    ''' </summary>
    Private signProps As New InternalDS
    Private Shared log As log4net.ILog = log4net.LogManager.GetLogger(GetType(PetitionGenerator))
    ''' <summary>
    ''' Ходатайство в суд после завершения процедуры
    ''' </summary>
    Public Sub GeneratePetitions(procedures As List(Of ManagerProcedureDS.ManagerProcedureRow), petitionDate As Date, mailOut As String, withSign As Boolean, Optional toPdf As Boolean = False, Optional openFolder As Boolean = False, Optional folderPath As String = "")
        Try
            ' regionID stays Guid.Empty and is passed unchanged to every DocumentGenerator.
            ' filePath is declared outside the loop so that after the loop it still holds the
            ' folder of the last processed procedure, which is the folder later opened.
            Dim ManagerID As Guid = New Guid("{0000299B-0000-0000-0000-000000000000}"), regionID As Guid = Guid.Empty, filePath As String = String.Empty
            Dim ok As Boolean = True
            ' Each procedure is handled on its own; an exception for one of them, such as an
            ' unsupported procedure type from GetRegistryCode, skips all remaining procedures
            ' because the only handler wraps the whole loop.
            For Each row In procedures
                Dim procType = Me.GetRegistryCode(row)
                Dim manager = ManagerBO.GetById(row.manager_id).Manager(0)
                ' A manager without a signature image turns the signature off for that procedure
                ' only; later procedures whose managers have images still get it.
                Dim signThis As Boolean = withSign AndAlso Not manager.Issign_imageNull

                'получаем необходимые данные
                Dim generator As BaseGenerator = New DocumentGenerator(ManagerID, row.manproc_id, row.manager_id, row.procedure_id, row.deptor_id, procType, regionID, False, False)

                'Сохраняем общие параметры
                generator.PrepareParameters(ManagerID)
                ' A new context per procedure keeps parameter edits (signature removal, mail
                ' value) from leaking into the next procedure's document.
                Dim context As New GenerationContext
                context.paramCache.Merge(generator.Params)
                ' signProps is cleared and refilled from this procedure's parameters so that
                ' ApplyManagerSign restores this manager's signature rows, not a previous one's.
                ' The three names copied here are exactly the ones ApplyManagerSign removes or
                ' restores.
                signProps.Props.Clear()
                For Each prop In context.paramCache.Props
                    Select Case prop.dataname
                        Case "manager_sign"
                            signProps.Props.Rows.Add(prop.ItemArray)
                        Case "manager_sign_custom"
                            signProps.Props.Rows.Add(prop.ItemArray)
                        Case "manager_sign_min"
                            signProps.Props.Rows.Add(prop.ItemArray)
                    End Select
                Next
                ' Must run after signProps is filled; with the signature off, the three signature
                ' rows are removed from the context before generation.
                ApplyManagerSign(signThis, context)
                ' Called on each loop pass, so one event is sent per procedure, reflecting that
                ' procedure's own signature decision.
                SendSignAnalytics(signThis)


                ' Empty and null both become Nothing, so a blank value never overwrites the
                ' template's mail_out row.
                Dim mailOutText As String = IIf(String.IsNullOrEmpty(mailOut), Nothing, mailOut)
                If Not String.IsNullOrEmpty(mailOutText) Then
                    Dim param As New Dictionary(Of String, String)
                    param.Add("mail_out", mailOutText)
                    Dim tables = New ArrayList
                    tables.Add(context.paramCache.Props)
                    ' Only an existing mail_out row gets its value replaced; if the parameter set
                    ' has no such row, nothing is added.
                    SetPropValues(param, tables)
                End If

                'получаем имя АУ
                Dim managerName = ManagerBO.GetManagerName(row.manager_id, False, Nothing, False, Nothing)
                ' The debtor is read through the generator's DeptorID and the first returned row
                ' is used for the short name in the file name.
                Dim deptor = DeptorBO.GetById(generator.DeptorID).Deptor(0)
                'Формируем путь где лежит файл и имя файла

                Dim file As String = String.Empty, basePath As String = String.Empty
                ' ext is used for the name collision check; the PDF extension is chosen only when
                ' toPdf is set.
                Dim ext As String = ".doc"
                If toPdf Then
                    ext = ".pdf"
                End If
                Dim procedureName = DBCommon.GetShortCurrentProcedureName(DBCommon.GetProcedureType(row.procedure_id, Nothing))
                Dim deptorName = DeptorBO.GetShortDebtorName(deptor)

                Dim docname = "Ходатайство_о_перечислении_с_депозита_суда"
                If String.IsNullOrEmpty(folderPath) Then
                    filePath = FileStorageBO.InitDepositFolder(row.manager_id)
                Else
                    filePath = folderPath
                End If
                ' The target folder, whether supplied or taken from storage, is created if missing
                ' so the file checks and generation can write into it.
                If Not IO.Directory.Exists(filePath) Then
                    IO.Directory.CreateDirectory(filePath)
                End If
                ' The name joins document name, short debtor name and short procedure name with
                ' underscores, for example "Ходатайство_о_перечислении_с_депозита_суда_D_P" for
                ' debtor D and procedure P.
                Dim fileName = String.Format("{0}_{1}_{2}", docname, deptorName, procedureName)
                'проверяем файл с таким именем
                If IO.File.Exists(IO.Path.Combine(filePath, fileName & ext)) Then
                    ' Suffix starts from the count of files whose path contains both the name and
                    ' the extension, and moves up past any number already taken. For example, if
                    ' "X.doc" exists, this gives "X(1)"; once "X(1).doc" also exists, it gives "X(2)".
                    Dim suffixNumber As Integer = CInt(CountExistingFiles(filePath, fileName, ext))
                    While IO.File.Exists(IO.Path.Combine(filePath, String.Format("{0}({1}){2}", fileName, suffixNumber, ext)))
                        suffixNumber += 1
                    End While
                    ' The chosen number is appended in parentheses and the result combined with
                    ' the folder, so basePath holds a full path without extension.
                    Dim datecount = String.Format("({0})", suffixNumber)
                    fileName += datecount
                    fileName = IO.Path.Combine(filePath, fileName)
                    file = fileName & ".doc"
                    basePath = fileName
                Else
                    ' Without a collision, file and basePath are built from the plain name;
                    ' basePath never carries an extension and is passed with toPdf to the
                    ' generation call.
                    file = IO.Path.Combine(filePath, fileName & ".doc")
                    basePath = IO.Path.Combine(filePath, fileName)
                End If
                ' With a single procedure the generation call receives True as its last argument,
                ' with several it receives False; with several procedures and Word output,
                ' openFolder is forced on so the folder opens after the loop.
                If procedures.Count = 1 Then
                    OBVEVO.Reports.BO.GenerationBO.GeneratePetitionToCourtForOneOrMoreProcedure(procType, ManagerID, generator, petitionDate, generator.AuthorID, file, context.paramCache.Props, toPdf, basePath, True)
                Else
                    If toPdf = False Then
                        openFolder = True
                    End If
                    OBVEVO.Reports.BO.GenerationBO.GeneratePetitionToCourtForOneOrMoreProcedure(procType, ManagerID, generator, petitionDate, generator.AuthorID, file, context.paramCache.Props, toPdf, basePath, False)
                End If
            Next
            ' The folder is opened only for a batch of more than one procedure and only when a
            ' path was set during the loop.
            If procedures.Count > 1 AndAlso Not String.IsNullOrEmpty(filePath) AndAlso openFolder And ok Then
                Diagnostics.Process.Start(filePath)
            End If
        Catch ex As Exception
            ' Only the message is logged here; the full exception goes to the user alert.
            log.Error($"Ошибка при генерации документа Ходатайство в суд после завершения процедуры: {ex.Message}")
            Alert.ErrorMessage(Nothing, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Cобытие подписи документа
    ''' </summary>
    Private Sub SendSignAnalytics(withSign As Boolean)
        Try
            If withSign Then
                GoogleAnalytics.Instance().SendAction("Подпись", "Генерация документа с подписью АУ", "Документ с подписью АУ")
            Else
                GoogleAnalytics.Instance().SendAction("Подпись", "Генерация документа без подписи АУ", "Документ без подписи АУ")
            End If
        Catch ex As Exception
            log.ErrorFormat("Ошибка при отправке события о генерации документа с подписью АУ: {0}", ex)
        End Try
    End Sub
    ''' <summary>
    ''' With withSign False, moves the three signature rows out of the context (and out of each
    ''' table in propsTables, if given), keeping a copy in signProps. With True, adds back from
    ''' signProps any signature row the context or those tables lack. Rows are never duplicated,
    ''' because each add is guarded by a lookup by name.
    ''' </summary>
    Private Sub ApplyManagerSign(withSign As Boolean, context As GenerationContext, Optional ByRef propsTables As ArrayList = Nothing)
        Try
            If withSign = False Then
                Dim signRow = context.paramCache.Props.FirstOrDefault(Function(p) p.dataname = "manager_sign")
                If signRow IsNot Nothing Then
                    ' The copy is saved only if signProps has no row of that name yet, so the
                    ' first saved copy wins over later ones.
                    If signProps.Props.FirstOrDefault(Function(p) p.dataname = "manager_sign") Is Nothing Then
                        signProps.Props.Rows.Add(signRow.ItemArray)
                    End If
                    context.paramCache.Props.RemovePropsRow(signRow)
                End If
                Dim customSignRow = context.paramCache.Props.FirstOrDefault(Function(p) p.dataname = "manager_sign_custom")
                If customSignRow IsNot Nothing Then
                    If signProps.Props.FirstOrDefault(Function(p) p.dataname = "manager_sign_custom") Is Nothing Then
                        signProps.Props.Rows.Add(customSignRow.ItemArray)
                    End If
                    context.paramCache.Props.RemovePropsRow(customSignRow)
                End If
                Dim minSignRow = context.paramCache.Props.FirstOrDefault(Function(p) p.dataname = "manager_sign_min")
                If minSignRow IsNot Nothing Then
                    If signProps.Props.FirstOrDefault(Function(p) p.dataname = "manager_sign_min") Is Nothing Then
                        signProps.Props.Rows.Add(minSignRow.ItemArray)
                    End If
                    context.paramCache.Props.RemovePropsRow(minSignRow)
                End If
                If propsTables IsNot Nothing Then


                    ' Each item is cast to a props table inside its own handler, so an item of
                    ' another type is logged and the loop goes on with the next one.
                    For Each item As Object In propsTables
                        Try
                            Dim propsTable = CType(item, InternalDS.PropsDataTable)
                            If propsTable.FirstOrDefault(Function(p) p.dataname = "manager_sign") IsNot Nothing Then
                                propsTable.RemovePropsRow(propsTable.FirstOrDefault(Function(p) p.dataname = "manager_sign"))
                            End If
                            If propsTable.FirstOrDefault(Function(p) p.dataname = "manager_sign_custom") IsNot Nothing Then
                                propsTable.RemovePropsRow(propsTable.FirstOrDefault(Function(p) p.dataname = "manager_sign_custom"))
                            End If
                            If propsTable.FirstOrDefault(Function(p) p.dataname = "manager_sign_min") IsNot Nothing Then
                                propsTable.RemovePropsRow(propsTable.FirstOrDefault(Function(p) p.dataname = "manager_sign_min"))
                            End If

                        Catch ex As Exception
                            log.ErrorFormat("Ошибка при удалении параметра факсимиле подписи АУ: {0}", ex)
                        End Try

                    Next
                End If
            Else
                ' If signProps never received a row of a given name, that signature part cannot be
                ' restored and is silently left out.
                Dim signRow = signProps.Props.FirstOrDefault(Function(p) p.dataname = "manager_sign")
                Dim customSignRow = signProps.Props.FirstOrDefault(Function(p) p.dataname = "manager_sign_custom")
                Dim minSignRow = signProps.Props.FirstOrDefault(Function(p) p.dataname = "manager_sign_min")
                If signRow IsNot Nothing Then
                    If context.paramCache.Props.FirstOrDefault(Function(p) p.dataname = "manager_sign") Is Nothing Then
                        context.paramCache.Props.Rows.Add(signRow.ItemArray)
                    End If

                End If
                If customSignRow IsNot Nothing Then
                    If context.paramCache.Props.FirstOrDefault(Function(p) p.dataname = "manager_sign_custom") Is Nothing Then
                        context.paramCache.Props.Rows.Add(customSignRow.ItemArray)
                    End If
                End If
                If minSignRow IsNot Nothing Then
                    If context.paramCache.Props.FirstOrDefault(Function(p) p.dataname = "manager_sign_min") Is Nothing Then
                        context.paramCache.Props.Rows.Add(minSignRow.ItemArray)
                    End If

                End If
                If propsTables IsNot Nothing Then
                    For Each item As Object In propsTables
                        Try
                            Dim propsTable = CType(item, InternalDS.PropsDataTable)
                            If propsTable.FirstOrDefault(Function(p) p.dataname = "manager_sign") Is Nothing Then
                                If signRow IsNot Nothing Then
                                    propsTable.Rows.Add(signRow.ItemArray)
                                End If

                            End If
                            If propsTable.FirstOrDefault(Function(p) p.dataname = "manager_sign_custom") Is Nothing Then
                                If customSignRow IsNot Nothing Then
                                    propsTable.Rows.Add(customSignRow.ItemArray)
                                End If

                            End If
                            If propsTable.FirstOrDefault(Function(p) p.dataname = "manager_sign_min") Is Nothing Then
                                If minSignRow IsNot Nothing Then
                                    propsTable.Rows.Add(minSignRow.ItemArray)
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
    ''' Maps the procedure's type identifier to a registry code. Exactly three procedure types are
    ''' accepted; any other throws ArgumentException, which the caller's handler turns into a logged
    ''' error and an alert.
    ''' </summary>
    Private Function GetRegistryCode(row As ManagerProcedureDS.ManagerProcedureRow) As Guid
        'Получаем код в реестре по процедуре
        Dim BS07 = New Guid("{00000486-0000-0000-0000-000000000000}”)
        Dim BS08 = New Guid("{00000498-0000-0000-0000-000000000000}”)
        Dim BS09 = New Guid("{0000054B-0000-0000-0000-000000000000}”)

        Dim result As Guid
        Select Case row.procedure_id
            Case New Guid("{00000009-0000-0000-0000-000000000000}") : result = BS07
            Case New Guid("{0000000A-0000-0000-0000-000000000000}") : result = BS08
            Case New Guid("{0000000B-0000-0000-0000-000000000000}") : result = BS09
            Case Else : Throw New ArgumentException("Неверный тип процедуры")
        End Select

        Return result
    End Function
    ''' <summary>
    ''' Overwrites the value of every row in the given tables whose dataname is a key of param. Keys
    ''' with no matching row are ignored, and no rows are created. Each element of tables must be a
    ''' props table, otherwise the loop's cast throws.
    ''' </summary>
    Private Sub SetPropValues(param As Dictionary(Of String, String), tables As ArrayList)
        'Собираем список Props для каждого договора
        For Each dataTable As InternalDS.PropsDataTable In tables
            'добавляем параметр документу
            For Each propRow As InternalDS.PropsRow In dataTable.Rows
                If param.ContainsKey(propRow.dataname) Then
                    propRow.value = param(propRow.dataname)
                End If
            Next
        Next
    End Sub
    ''' <summary>
    ''' Counts files in the folder whose full path contains both fileName and extension as
    ''' case-sensitive substrings. Any file with a longer name containing fileName also counts, so
    ''' the starting suffix may be above the lowest free number. The count is returned as text and
    ''' converted back with CInt by the caller.
    ''' </summary>
    Private Function CountExistingFiles(ByRef folder As String, ByRef fileName As String, extension As String) As String
        Dim matches As New List(Of String)
        Dim files = IO.Directory.GetFiles(folder)
        ' Example: with "X.doc" and "X(1).doc" in the folder, both paths contain "X" and ".doc",
        ' so "2" is returned and the caller tries "X(2).doc" first.
        For i = 0 To files.Length - 1
            If files(i).Contains(fileName) Then
                If files(i).Contains(extension) Then
                    matches.Add(files(i))
                End If
            End If
        Next
        Return (matches.Count.ToString())
    End Function
End Class
End Namespace
