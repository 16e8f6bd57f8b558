' Imports the creditor registry of residential premises that the user has copied, for example from
' a spreadsheet, into the current procedure. ImportFromClipboard reads the clipboard and asks for
' a claim reason through BuildingImportDialog, which is prefilled by GetManagerInfo. It parses
' each line with ImportRow.ParseLine and links co-owner rows through shared group ids. It then
' hands the list to RegistryImporter.ImportRegistry. The building ids returned drive
' UpdateCreditorsSums, which recalculates the stored sums per building before the grid is
' refreshed. Invalid input leads to ShowUserReadableMessage, which links to the sample file that
' OpenSampleFile also opens.
Imports System.IO
Imports App.Hashing
Imports App.Messaging
Imports Interop.Datamart
Imports OBVEVO.Common
Imports OBVEVO.Data
Imports OBVEVO.Data.BO
Imports OBVEVO.Domain
Imports OBVEVO.Domain.RegistryBuilding
Imports OBVEVO.UIBase

Namespace CreditorClaims
Public Class BuildingClipboardImporter

    Private Log As log4net.ILog = log4net.LogManager.GetLogger(GetType(BuildingClipboardImporter))

    ''' <summary>
    ''' Read on every use from the controller singleton, cast to MainController, to supply the main
    ''' form and the current procedure id.
    ''' </summary>
    Private ReadOnly Property AMAState() As WorkspaceState
        Get
            Return CType(AMABaseController.Instance, MainController).AMAState
        End Get
    End Property

    ''' <summary>
    ''' The clipboard is read only after the user confirms the prompt, so there is time to copy the
    ''' data first.
    ''' </summary>
    Public Sub ImportFromClipboard()
        Alert.Info(AMAState.MainForm, "Скопируйте в буфер обмена данные для импорта РЖП, после этого нажмите ОК")
        Dim managerProcInfo = GetManagerInfo()
        Dim text = My.Computer.Clipboard.GetText()

        If String.IsNullOrEmpty(text) Then
            Alert.Info(AMAState.MainForm, "Не найдено данных для импорта в РЖП")
            Return
        End If

        ' The dialog may replace the default reason text, and its choice is what gets passed to
        ' ImportRegistry.
        Dim dialog As New BuildingImportDialog(managerProcInfo)
        If dialog.ShowDialog(AMAState.MainForm) = Windows.Forms.DialogResult.OK Then
            managerProcInfo = dialog.SelectedClaimReason
            dialog.Dispose()
            ' There is no Finally block, so every exit path below resets the cursor itself.
            AMAState.MainForm.Cursor = Cursors.WaitCursor
            Try
                Log.Info("Начат импорт РЖП из буфера обмена")
                Dim realEstates = New List(Of RegistryBuildingImportInfo)()
                Log.Info("Разбиение данных")

                ' Splits on CR and on LF separately, so CRLF text yields empty entries between
                ' lines. The blank check in the loop skips these.
                Dim rows = text.Split(vbCrLf.ToCharArray)

                If rows.Length < 1 Then
                    AMAState.MainForm.Cursor = Cursors.Default
                    ShowUserReadableMessage()
                    Return
                End If

                Dim firstrow = rows(0)
                If String.IsNullOrEmpty(firstrow) Then
                    AMAState.MainForm.Cursor = Cursors.Default
                    ShowUserReadableMessage()
                    Return
                End If

                firstrow = firstrow.Replace(vbLf, String.Empty)

                ' Only the first line's column count is checked before processing. Later short
                ' lines become ImportRow objects with HasError set.
                If firstrow.Split(vbTab).Length < RegistryBuildingImportInfo.NEED_ROWS_COUNT Then
                    AMAState.MainForm.Cursor = Cursors.Default
                    ShowUserReadableMessage()
                    Return
                End If

                Log.Info("Обработка данных")
                Dim incorrectRowsCount As Integer
                Dim parentsWithErrorsCount As Integer

                For Each row In rows
                    Dim parent As ImportRow
                    ' Lines made only of tabs, LF characters or spaces are ignored without being
                    ' counted.
                    If row.Replace(vbLf, "").Replace(vbTab, "").Trim() <> String.Empty Then
                        parent = ImportRow.ParseLine(row)
                        If parent Is Nothing Then
                            incorrectRowsCount += 1
                            Continue For
                        End If

                        ' A co-owner row joins the first earlier co-owner row with the same
                        ' building number, paid and unpaid sums, square, project name and house
                        ' number, and takes its ClaimGroupId. It also takes that row's
                        ' DamageClaimGroupId when it has a damage amount. With no match, it starts
                        ' a new group.
                        If parent.IsCoOwner Then
                            Dim hasDamageSuit = (parent.AmountOfDamage > 0)
                            If realEstates.Count > 0 Then
                                Dim parentRegDogovor = realEstates.FirstOrDefault(New Func(Of RegistryBuildingImportInfo, Boolean)(Function(r) r.IsCoOwner AndAlso (r.BuildingNumber = parent.BuildingNumber AndAlso r.ClaimSumPaid = parent.ClaimSumPaid AndAlso r.ClaimSumUnpaid = parent.ClaimSumUnpaid AndAlso r.BuildingSquare = parent.BuildingSquare AndAlso r.ProjectName = parent.ProjectName AndAlso r.HouseNumber = parent.HouseNumber)))
                                If (parentRegDogovor IsNot Nothing) Then
                                    parent.ClaimGroupId = parentRegDogovor.ClaimGroupId
                                    If hasDamageSuit Then parent.DamageClaimGroupId = parentRegDogovor.DamageClaimGroupId
                                Else
                                    parent.ClaimGroupId = Guid.NewGuid
                                    If hasDamageSuit Then parent.DamageClaimGroupId = Guid.NewGuid
                                End If
                            Else
                                parent.ClaimGroupId = Guid.NewGuid
                                If hasDamageSuit Then parent.DamageClaimGroupId = Guid.NewGuid
                            End If
                        End If

                        realEstates.Add(parent)
                        ' Rows with errors are still imported. They are only counted for the
                        ' warning shown afterwards.
                        If parent.HasError Then parentsWithErrorsCount += 1
                    End If
                Next

                ' The list returned holds the ids of the buildings that are affected, and only
                ' those are recalculated.
                Dim updateList = RegistryImporter.ImportRegistry(realEstates, AMAState.ManProcId, managerProcInfo)

                DMStatisticSender.Instance.SendStatisticByManprocId(DB.g_Connection, AMAState.ManProcId, DMStatisticSections.ImportBuildingCreditorClaimsFromClipboard, Nothing)
                Log.Info("Импорт РЖП из буфера обмена закончен. Обновление грида")
                If updateList.Count > 0 Then
                    UpdateCreditorsSums(updateList)
                    Log.Info("Обновлены суммы по объектам строительства")
                    AMABaseController.Instance.DoCommand("Refresh")
                    Log.Info("Грид обновлён")
                End If
                AMAState.MainForm.Cursor = Cursors.Default
                If parentsWithErrorsCount > 0 Then
                    Alert.Warning(AMAState.MainForm, "Строк, импортированных с ошибками: " & parentsWithErrorsCount)
                End If
            Catch ex As Exception
                AMAState.MainForm.Cursor = Cursors.Default
                Log.Error("Ошибка при импорте РЖП из буфера обмена", ex)
                ShowUserReadableMessage()
            End Try
        Else
            dialog.Dispose()
        End If
    End Sub

    ''' <summary>
    ''' For each affected building, the total claim and the remaining debt are the sums of
    ''' building_sum and building_rest. Ungrouped active root claims count individually. Grouped
    ''' included, non-archived root claims count once per claim_group_id. For example, two co-owners
    ''' in one group at 1,000,000 each plus a single creditor at 500,000 give 1,500,000.
    ''' </summary>
    Private Sub UpdateCreditorsSums(ByVal listWithParent As List(Of Guid))

        Dim sumClaim As Decimal
        Dim sumDuty As Decimal
        Try
            Dim bds = BuildingBO.GetByManProc(AMAState.ManProcId)
            For Each row As BuildingDS.BuildingRow In bds.Building
                If listWithParent.Contains(row.building_id) Then 'condition for speed improvement(less to BO)
                    Dim ds = New CreditorRegistryDS()
                    ' DateTime.MaxValue as the date loads every claim regardless of its date.
                    CreditorClaimBO.GetByBuildingIncluded(row.building_id, DateTime.MaxValue, ds, Nothing)
                    ' Root claims are those whose root_id equals their own claim_id. Excluded
                    ' claims and claims with status 1 are left out.
                    Dim creditors = ds.CreditorClaim.Where(Function(c As CreditorRegistryDS.CreditorClaimRow) Not c._have_group_id AndAlso Not c.Isroot_idNull AndAlso c.root_id = c.claim_id AndAlso c.Isexclude_dateNull AndAlso c.status <> 1).ToList()
                    Dim parentClaims = ds.CreditorClaim.Where(Function(c As CreditorRegistryDS.CreditorClaimRow) c._have_group_id AndAlso c.include AndAlso c.Isexclude_dateNull AndAlso Not c.Isroot_idNull AndAlso c.root_id = c.claim_id AndAlso c.status <> 1 AndAlso Not c.is_archive).ToList()
                    Dim uniqueParent = parentClaims.Select(Function(claim) claim.claim_group_id).Distinct().ToList()
                    sumClaim = creditors.Sum(Function(c) c.building_sum)
                    sumDuty = creditors.Sum(Function(c) c.building_rest)
                    For Each parentId In uniqueParent
                        ' Only the first claim of each group is added, so co-owners sharing one
                        ' claim do not double the building total.
                        Dim cr = parentClaims.First(Function(i) i.claim_group_id = parentId)
                        sumClaim += cr.building_sum
                        sumDuty += cr.building_rest
                    Next
                    row.building_sum = sumClaim
                    row.building_rest = sumDuty
                End If
            Next
            ' Saves only when a building row was actually changed.
            If bds.Building.Count > 0 Then
                If (bds.HasChanges()) Then
                    BuildingBO.Update(bds)
                End If
            End If
        Catch ex As Exception
            ' Wrapped so the caller's log entry names the recalculation step as well as the
            ' original error.
            Throw New Exception("Ошибка при обновлении сумм по объектам строительства", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Builds the default claim reason, such as "Решение &lt;court&gt; по делу № &lt;case&gt;". It
    ''' uses "Определение" when beginFoundation is nonzero. Needs at least one procedure row and one
    ''' contact row, because index 0 is read without a check.
    ''' </summary>
    Private Function GetManagerInfo() As String
        Dim mpDs = ManagerProcedureBO.GetByManProcId(AMAState.ManProcId)
        Dim defPerm = ContactBO.GetById(mpDs.ManagerProcedure(0).contact_id, Nothing)
        Dim mpRow = mpDs.ManagerProcedure(0)
        Dim person = defPerm.Contact(0)
        ' The genitive form of the manager's last name is the input passed to the court helper.
        ' When declension returns empty, the contact's full name is used instead.
        Dim p As String = GARTARO.NameDeclension.Core.DeclensionUtils.GetTextToPadezh(person.lastname, OBVEVO.Domain.Declension.Padezh.Genitive)
        If p = String.Empty Then p = person.ContactFullName
        Dim last_name As String = p
        Dim court As String = String.Empty
        StringUtils.GetFullAndShortCourt(p, last_name, court)
        Dim info As String = IIf(mpRow.beginFoundation <> 0, "Определение ", "Решение ") + court + " по делу № " + mpRow.verdict_id
        Return info
    End Function


    ''' <summary>
    ''' Any failure during the shell launch is reported as a warning that points to the spreadsheet
    ''' application instead of being thrown.
    ''' </summary>
    Public Sub OpenSampleFile()
        Try
            Dim path As String = GetSampleDocPath()
            If Not File.Exists(path) Then
                Alert.Warning(Nothing, "Отсутствует файл с примером импорта реестра жилых помещений из буфера обмена.")
            Else
                WinAPIWrapper.ShellExecute(path)
            End If
        Catch ex As Exception
            Alert.Warning(Nothing, "Ошибка при открытии документа BuildingImportFromClipboard.xls. " + vbCrLf + vbCrLf + "Проверьте, что Microsoft Excel корректно установлен на этом компьютере.")
        End Try
    End Sub

    ''' <summary>
    ''' The sample is expected in a Docs folder next to the application's base directory.
    ''' </summary>
    Private Function GetSampleDocPath() As String
        Return IO.Path.Combine(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Docs"), "BuildingImportFromClipboard.xls")
    End Function

    Private Sub ShowUserReadableMessage()
        Dim message = "Импортируемые данные некорректны." + vbCrLf +
                        "Для успешного импорта приведите выбранные данные в порядок" + vbCrLf +
                        "в соответствии с образцом и повторите попытку." + vbCrLf + vbCrLf +
                        "Открыть образец файла для импорта"
        ' The sample file path is passed so the message can open it as a link.
        GARTARO.Data.CS.CustomMessageBox.LinkMessageBox.Show(Nothing, message, 145, 33, GetSampleDocPath(), Application.ProductName, MessageBoxIcon.Warning, MessageBoxButtons.OK, 450)
    End Sub

End Class

End Namespace
