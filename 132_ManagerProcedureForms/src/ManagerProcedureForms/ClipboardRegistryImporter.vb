' Imports residential-premises registry claims pasted from the clipboard into the current
' procedure, then recomputes the affected buildings' totals. ImportFromClipboard drives the flow:
' it builds a default reason text with GetDocumentId and lets the user confirm it in
' ClaimReasonDialog. It then checks the first row's column count, parses each row with
' ParsedImportRecord.ParseLine, assigns co-owner group ids and hands the list to RegistryImporter,
' whose returned ids feed UpdateBuildings before the grid refresh. Failures inside the import
' reset the wait cursor and show a message box linking to the sample spreadsheet that
' OpenSampleFile opens.
Imports System.IO
Imports log4net
Imports OBVEVO.Common
Imports OBVEVO.Data
Imports OBVEVO.Data.BO
Imports OBVEVO.Domain.Common
Imports OBVEVO.Domain.RegistryBuilding
Imports OBVEVO.UIBase
Imports GARTARO.Data.CS
Imports Interop.Datamart
Imports Approvals
Imports App.Analytics.CardIndex

Namespace ManagerProcedureForms
    Public Class ClipboardRegistryImporter
        Dim _logger As ILog = LogManager.GetLogger(GetType(ClipboardRegistryImporter))

        ''' <summary>
        ''' Each read goes through AMABaseController.Instance, so ManProcId and MainForm reflect the
        ''' procedure open at the moment of the call.
        ''' </summary>
        Private ReadOnly Property CurrentState() As WorkspaceState
            Get
                Return CType(AMABaseController.Instance, MainController).AMAState
            End Get
        End Property

#Region "Импорт из буфера обмена"

        ''' <summary>
        ''' The alert comes before the clipboard is read, giving the user time to copy the rows
        ''' first.
        ''' </summary>
        Public Sub ImportFromClipboard()
            Alert.Info(CurrentState.MainForm, "Скопируйте в буфер обмена данные для импорта РЖП, после этого нажмите ОК")
            ' This text is only a default: the dialog's SubmittedReason replaces it and becomes
            ' the document id passed to the importer. The call sits outside the Try, so an
            ' exception from it propagates to the caller.
            Dim _initDocumentID = GetDocumentId()

            Dim buildingData = My.Computer.Clipboard.GetText

            If String.IsNullOrEmpty(buildingData) Then
                Alert.Info(CurrentState.MainForm, "Не найдено данных для импорта в РЖП")
                Return
            End If

            ' Вызываем форму настройки импорта
            Using setsForm As ClaimReasonDialog = New ClaimReasonDialog(_initDocumentID)

                ' Cancelling ends the import before any parsing or cursor change.
                If setsForm.ShowDialog(CurrentState.MainForm) <> DialogResult.OK Then Return
                ' Определения и решения
                _initDocumentID = setsForm.SubmittedReason
            End Using

            ' Импорт РЖП
            CurrentState.MainForm.Cursor = Cursors.WaitCursor

            ' There is no Finally, so each exit path below sets the cursor back to Default itself.
            Try

                _logger.Info("Начат импорт РЖП из буфера обмена")

                Dim buildingImportInfos As List(Of RegistryBuildingImportInfo) = New List(Of RegistryBuildingImportInfo)

                _logger.Info("Разбиение данных")

                ' Файл может содержать строки с различными дескрипторами
                Dim dataRows = buildingData.Split(vbCrLf)

                If dataRows.Length < 1 Then
                    CurrentState.MainForm.Cursor = Cursors.Default
                    ShowInvalidImportDataMessage()
                    Return
                End If

                ' На первом шаге будем считать, что файл содержит только одну таблицу, следовательно, только одно определение или решение
                Dim firstRow = dataRows(0)

                If String.IsNullOrEmpty(firstRow) Then
                    CurrentState.MainForm.Cursor = Cursors.Default
                    ShowInvalidImportDataMessage()
                    Return
                End If

                ' Обрабатываем строки из файла
                firstRow = firstRow.Replace(ControlChars.Lf, String.Empty)

                ' Only the first row is checked against NEED_ROWS_COUNT; later rows are left to
                ' ParseLine and the record's own HasError flag.
                If firstRow.Split(vbTab).Length < RegistryBuildingImportInfo.NEED_ROWS_COUNT Then
                    CurrentState.MainForm.Cursor = Cursors.Default
                    ShowInvalidImportDataMessage()
                    Return
                End If

                _logger.Info("Обработка данных")

                Dim cur_br As Integer = 0
                Dim err_br As Integer = 0

                For Each csvRow In dataRows
                    Dim buildingImportInfo As ParsedImportRecord
                    ' Rows made only of tabs, spaces and line feeds are skipped without being
                    ' counted.
                    If csvRow.Replace(ControlChars.Lf, "").Replace(vbTab, "").Trim = String.Empty Then Continue For
                    buildingImportInfo = ParsedImportRecord.ParseLine(csvRow)
                    If buildingImportInfo Is Nothing Then
                        cur_br += 1
                        Continue For
                    End If

                    ' A co-owner row that matches an earlier co-owner record on building number,
                    ' paid and unpaid sums, square, project and house number reuses that record's
                    ' ClaimGroupId. Otherwise it gets a new GUID, e.g. two co-owners of the same
                    ' flat with identical sums both end up in group G. DamageClaimGroupId follows
                    ' the same rule, but only for rows with AmountOfDamage above 0.
                    If buildingImportInfo.IsCoOwner Then
                        Dim hasDD = buildingImportInfo.AmountOfDamage > 0
                        'проверка на дубль с дд:
                        If buildingImportInfos.Count > 0 Then
                            Dim dblDoc = buildingImportInfos.FirstOrDefault(
                                Function(sonDoc) sonDoc.IsCoOwner AndAlso sonDoc.BuildingNumber = buildingImportInfo.BuildingNumber AndAlso
                                    sonDoc.ClaimSumPaid = buildingImportInfo.ClaimSumPaid AndAlso
                                    sonDoc.ClaimSumUnpaid = buildingImportInfo.ClaimSumUnpaid AndAlso sonDoc.BuildingSquare = buildingImportInfo.BuildingSquare AndAlso
                                    sonDoc.ProjectName = buildingImportInfo.ProjectName AndAlso
                                    sonDoc.HouseNumber = buildingImportInfo.HouseNumber
                            )
                            If Not dblDoc Is Nothing Then
                                buildingImportInfo.ClaimGroupId = dblDoc.ClaimGroupId
                                If hasDD Then buildingImportInfo.DamageClaimGroupId = dblDoc.DamageClaimGroupId
                            Else
                                buildingImportInfo.ClaimGroupId = Guid.NewGuid
                                If hasDD Then buildingImportInfo.DamageClaimGroupId = Guid.NewGuid
                            End If
                        Else
                            buildingImportInfo.ClaimGroupId = Guid.NewGuid
                            If hasDD Then buildingImportInfo.DamageClaimGroupId = Guid.NewGuid
                        End If
                    End If

                    buildingImportInfos.Add(buildingImportInfo)

                    ' Records with HasError have already been added and will be imported; err_br
                    ' only counts them.
                    If buildingImportInfo.HasError Then
                        err_br += 1
                    End If
                Next

                ' The returned list holds ids compared with building_id in UpdateBuildings, so
                ' only those buildings get their totals recomputed.
                Dim updatedClaims = RegistryImporter.ImportRegistryClaims(buildingImportInfos, CurrentState.ManProcId, _initDocumentID)

                DMStatisticSender.Instance.SendStatisticByManprocId(DB.g_Connection, CurrentState.ManProcId, DMStatisticSections.ImportBuildingCreditorClaimsFromClipboard, Nothing)

                _logger.Info("Импорт РЖП из буфера обмена закончен. Обновление грида")

                ' With nothing updated, building totals and the grid are left as they are.
                If updatedClaims.Count > 0 Then
                    UpdateBuildings(updatedClaims)

                    _logger.Info("Обновлены суммы по объектам строительства")

                    ' Обновляем грид
                    AMABaseController.Instance.DoCommand("Refresh")

                    _logger.Info("Грид обновлён")
                End If

                CurrentState.MainForm.Cursor = Cursors.Default
            Catch ex As Exception
                ' Any exception, including the wrapped one from UpdateBuildings, is logged and
                ' reported to the user as invalid import data.
                CurrentState.MainForm.Cursor = Cursors.Default

                _logger.Error("Ошибка при импорте РЖП из буфера обмена", ex)

                ShowInvalidImportDataMessage()
            End Try
        End Sub

        ''' <summary>
        ''' Recomputes building_sum and building_rest for each listed building from its included
        ''' claims as of DateTime.MaxValue, counting only root claims (root_id equal to claim_id)
        ''' with no exclude date and a status other than Excluded. Ungrouped claims are summed one
        ''' by one, while grouped ones, included and not archived, count once per claim_group_id.
        ''' E.g. three co-owners in group G at 5,000,000 each plus one ungrouped claim at 3,000,000
        ''' give 8,000,000.
        ''' </summary>
        Private Sub UpdateBuildings(incUpdate As List(Of Guid))
            Try
                Dim buildingDS As BuildingDS = BuildingBO.GetByManProc(CurrentState.ManProcId)

                Dim _building As BuildingDS.BuildingRow

                For Each _building In buildingDS.Building

                    If incUpdate.Contains(_building.building_id) Then

                        Dim claimsDS As CreditorRegistryDS = New CreditorRegistryDS
                        CreditorClaimBO.GetByBuildingIncluded(_building.building_id, DateTime.MaxValue, claimsDS, Nothing)
                        Dim claimsT = From sonDoc In claimsDS.CreditorClaim Where sonDoc._have_group_id = False AndAlso sonDoc.Isroot_idNull = False AndAlso sonDoc.root_id = sonDoc.claim_id AndAlso sonDoc.Isexclude_dateNull AndAlso sonDoc.status <> CInt(CreditorClaimStatus.Excluded)
                        Dim claims = claimsT.ToList
                        Dim claimsF = From sonDoc In claimsDS.CreditorClaim Where sonDoc._have_group_id AndAlso sonDoc.include = True AndAlso sonDoc.Isexclude_dateNull AndAlso sonDoc.Isroot_idNull = False AndAlso sonDoc.root_id = sonDoc.claim_id AndAlso sonDoc.status <> CInt(CreditorClaimStatus.Excluded) AndAlso sonDoc.is_archive = False
                        Dim claimsFG = From sonDoc In claimsF.ToList Select sonDoc.claim_group_id Distinct
                        Dim claimsFL = claimsFG.ToList
                        Dim building_sum As Decimal = (From sonDoc In claims Select bSum = sonDoc.building_sum).Sum
                        Dim building_rest As Decimal = (From sonDoc In claims Select bRest = sonDoc.building_rest).Sum

                        For Each claim As Guid In claimsFL
                            ' The first matching row in table order supplies the group's sums; the
                            ' other members' values are ignored.
                            Dim fClaim = (From sonDoc In claimsF Where sonDoc.claim_group_id = claim).First()
                            building_sum += fClaim.building_sum
                            building_rest += fClaim.building_rest
                        Next

                        _building.building_sum = building_sum
                        _building.building_rest = building_rest
                    End If
                Next
                ' BuildingBO.Update runs only when at least one building row actually changed.
                If buildingDS.Building.Count > 0 Then
                    If buildingDS.HasChanges = True Then
                        BuildingBO.Update(buildingDS)
                    End If
                End If

            Catch ex As Exception
                ' The original exception is kept as InnerException, so the caller's log still
                ' shows the root cause.
                Throw New Exception("Ошибка при обновлении сумм по объектам строительства", ex)
            End Try
        End Sub

        ''' <summary>
        ''' Builds the default reason text: "Определение " or "Решение " depending on
        ''' beginFoundation, then the short court name, " по делу № " and verdict_id. The court name
        ''' is derived from the contact's last name in the genitive, falling back to the full name
        ''' when declension gives an empty string. Only row 0 of the procedure and contact tables is
        ''' read.
        ''' </summary>
        Private Function GetDocumentId() As String

            Dim managerProcedureDS As ManagerProcedureDS = ManagerProcedureBO.GetByManProcId(CurrentState.ManProcId)

            ' поиск контакта
            Dim pContact = ContactBO.GetById(managerProcedureDS.ManagerProcedure(0).contact_id, Nothing, Nothing)
            Dim contactRow As ContactDS.ContactRow = pContact.Contact(0)
            Dim procedure As ManagerProcedureDS.ManagerProcedureRow = managerProcedureDS.ManagerProcedure(0)
            Dim padezhContact As String = GARTARO.NameDeclension.Core.DeclensionUtils.GetTextToPadezh(contactRow.lastname, OBVEVO.Domain.Declension.Padezh.Genitive)

            If padezhContact = String.Empty Then
                padezhContact = contactRow.ContactFullName
            End If

            ' Получаем полное и краткое наименование суда
            Dim fullCourtName As String = padezhContact
            Dim shortCourtName As String = String.Empty

            StringUtils.GetFullAndShortCourt(padezhContact, fullCourtName, shortCourtName)

            Return CType(IIf(procedure.beginFoundation <> OBVEVO.Domain.ManagerProcedure.DocumentOnInproductionProcedure.Solution, "Определение ", "Решение "), String) & shortCourtName & " по делу № " & procedure.verdict_id
        End Function

        ''' <summary>
        ''' Opens the sample spreadsheet with its associated program through the shell. A missing
        ''' file gets a warning, and any exception from the launch is reported as a possible
        ''' spreadsheet-application problem.
        ''' </summary>
        Public Sub OpenSampleFile()
            Try
                Dim excelPath As String = ExamplePath()

                If Not File.Exists(excelPath) Then
                    Alert.Warning(CurrentState.MainForm, "Отсутствует файл с примером импорта реестра жилых помещений из буфера обмена.")

                    Return
                End If

                WinAPIWrapper.ShellExecute(excelPath)
            Catch
                Alert.Warning(Nothing, "Ошибка при открытии документа BuildingImportFromClipboard.xls. " & ControlChars.CrLf & ControlChars.CrLf & "Проверьте, что Microsoft Excel корректно установлен на этом компьютере.")
            End Try
        End Sub

        ''' <summary>
        ''' The sample lives in a Docs folder under the application's base directory.
        ''' </summary>
        Private Function ExamplePath() As String
            Return Path.Combine(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Docs"), "BuildingImportFromClipboard.xls")
        End Function

        Private Sub ShowInvalidImportDataMessage()
            Dim message As String = "Импортируемые данные некорректны." & ControlChars.CrLf &
            "Для успешного импорта приведите выбранные данные в порядок" & ControlChars.CrLf &
            "в соответствии с образцом и повторите попытку." & ControlChars.CrLf & ControlChars.CrLf &
            "Открыть образец файла для импорта"

            ' The link target is ExamplePath, so the message box links to the same sample file
            ' that OpenSampleFile opens.
            CustomMessageBox.LinkMessageBox.Show(Nothing, message, 145, 33, ExamplePath(), Application.ProductName, MessageBoxIcon.Exclamation, MessageBoxButtons.OK, 450)
        End Sub

#End Region

    End Class
End Namespace
