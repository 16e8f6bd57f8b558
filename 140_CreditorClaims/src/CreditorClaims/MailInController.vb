' Controller for the incoming-mail register: it decides which toolbar, menu and print commands are
' enabled, routes them to handlers, and reloads the grid through the base "Refresh" command after
' each change. Mark commands go through a lazily created mark controller, and its mark list is
' cached and used to build the mark submenu. Saving a new incoming record can also trigger
' SendDocumentsArchive. That method zips changed request-package documents from the outgoing-mail
' folder and sends them with the debtor's identifiers. Create, copy, delete, print and export
' first pass an enterprise permission check, and if that check throws, the error is logged and the
' action stops.
Imports System.IO
Imports OBVEVO.Common
Imports OBVEVO.Data.ManagerProcedureDS
Imports OBVEVO.Data.BO.ManagerProcedureBO
Imports OBVEVO.Data.DBCommon
Imports OBVEVO.UIBase
Imports OBVEVO.Data.BO
Imports OBVEVO.Data.BO.Mail
Imports ICSharpCode.SharpZipLib.Zip
Imports GARTARO.UserPermission
Imports GARTARO.Common.CS
Imports GARTARO.Data.CS.AttachedFile
Imports GARTARO.Data.CS.Documents.ExportExcel
Imports GARTARO.MailMark
Imports GARTARO.MailMark.Interface
Imports GARTARO.MailMark.Model
Imports Interop.Datamart
Imports App.Interop
Imports MailRegistryForms

Namespace CreditorClaims
Public Class MailInController
    Inherits MailController

#Region "Поля"
    Private Shared log As log4net.ILog = log4net.LogManager.GetLogger(GetType(MailInController))
    ''' <summary>
    ''' Created on first read of MarkController and reused for every later mark operation.
    ''' </summary>
    Dim _MailMarkController As IMailMarkController
    ''' <summary>
    ''' Cache behind MailMarks; it is reloaded from the mark controller whenever it is Nothing or
    ''' empty.
    ''' </summary>
    Dim MailMarkList As IEnumerable(Of MailMarkModel)
#End Region

#Region "Переменные"
    ''' <summary>
    ''' Holds the most recently constructed controller, because both the constructor and Initialize
    ''' overwrite it.
    ''' </summary>
    Private Shared _instance As MailInController = Nothing
#End Region

#Region "Конструкторы"
    Public Sub New(view As OBVEVO.UIBase.IView)
        MyBase.New(view)
        _instance = Me
    End Sub

    Public Shared Sub Initialize(view As IView)
        _instance = New MailInController(view)
    End Sub

#End Region

#Region "Свойства"

    Public Shared Property MailInControllerInstance As MailInController
        Get
            Return _instance
        End Get
        Set(value As MailInController)
            _instance = value
        End Set
    End Property

    ''' <summary>
    ''' Действия для панели инструментов
    ''' </summary>
    Public Overrides ReadOnly Property ToolbarActions() As OBVEVO.UIBase.Action()
        Get
            Return {FirstAction, MailActions.CopyMailAction, MailActions.DeleteMailAction}
        End Get
    End Property

    ''' <summary>
    ''' Действия для контекстного меню
    ''' </summary>
    Public Overrides ReadOnly Property PopupActions() As OBVEVO.UIBase.Action()
        Get
            Return {MailActions.ShowMailPropsAction, MailActions.CopyMailAction, MailActions.DeleteMailAction, AddMark, MailActions.ClearMarkAction}
        End Get
    End Property

    Public Overrides ReadOnly Property PrintActions() As OBVEVO.UIBase.Action()
        Get
            Return {MailActions.ExportExcelAction, ActionDefinitions.PrintAction}
        End Get
    End Property

    Protected Overrides ReadOnly Property FirstAction As OBVEVO.UIBase.Action
        Get
            Return New ActionToolbar("NewMail", "Зарегистрировать входящее", "TAddButton.png") With {.IsAdd = True, .IsVisibleText = True}
        End Get
    End Property

    ''' <summary>
    ''' Builds the mark submenu with one item per cached mark, named "AddMark" plus the mark's code
    ''' number; for example, code 3 gives "AddMark3", which DoCommand sends to DoAddMark as "3". The
    ''' separator is added only when at least one mark exists, so with no marks the menu holds just
    ''' "EditMark".
    ''' </summary>
    Protected Overridable ReadOnly Property AddMark As OBVEVO.UIBase.Action
        Get
            Dim actions As New List(Of OBVEVO.UIBase.Action)
            For Each mark As MailMarkModel In MailMarks
                actions.Add(New OBVEVO.UIBase.Action("AddMark" & CInt(mark.CodeNumber), mark.Name, mark.ColorCode, ActionTypes.Mark))
            Next
            If actions.Any Then
                actions.Add(New OBVEVO.UIBase.Action(String.Empty, String.Empty, String.Empty, ActionTypes.Empty))
            End If
            actions.Add(New OBVEVO.UIBase.Action("EditMark", "Редактировать", String.Empty))
            Return New OBVEVO.UIBase.Action("AddMarkMenu", "Добавить метку", String.Empty, ActionTypes.Menu, actions.ToArray)
        End Get
    End Property

    ''' <summary>
    ''' On first access this creates the controller with a callback that turns the two known
    ''' statistic sections into fixed statistic codes. Any other section throws ArgumentException.
    ''' </summary>
    Public ReadOnly Property MarkController As IMailMarkController
        Get
            If _MailMarkController Is Nothing Then
                _MailMarkController = MailMarkFactory.GetMailInMarkController(OBVEVO.Data.DB.g_Connection,
                    Sub(section As MarkStatisticSection)
                        Select Case section
                            Case MarkStatisticSection.AddNewMark
                                DMStatisticSender.Instance.SendStatistic(String.Empty, String.Empty, String.Empty, 403)
                            Case MarkStatisticSection.ChangeColor
                                DMStatisticSender.Instance.SendStatistic(String.Empty, String.Empty, String.Empty, 402)
                            Case Else
                                Throw New ArgumentException("Неизвстная метка статистики")
                        End Select
                    End Sub)
            End If
            Return _MailMarkController
        End Get
    End Property

    Public Property MailMarks() As IEnumerable(Of MailMarkModel)
        Get
            ' An empty result is not cached as final, so each read re-queries while the mark list
            ' stays empty, and setting Nothing forces a reload.
            If MailMarkList Is Nothing OrElse Not MailMarkList.Any Then
                MailMarkList = MarkController.GetMarks(True)
            End If
            Return MailMarkList
        End Get
        Set(value As IEnumerable(Of MailMarkModel))
            MailMarkList = value
        End Set
    End Property

#End Region

#Region "Методы"

    Public Overrides Function EnabledCommand(command As String) As Boolean
        ' Most commands start from "a procedure is selected" and may add a selection rule; NewMail
        ' and FilterMail use that rule alone.
        Dim flag As Boolean = AMAState.IsProcedureSelected
        Select Case command
            Case "NewMail" ' Зарегистрировать входящее
            Case "FilterMail" ' Фильтр
            Case "ShowMailProps" ' Просмотр / Изменение свойств
                flag = flag AndAlso AMAState.IsSingle
            Case "CopyMail" ' Добавить / Копия записи
                flag = flag AndAlso AMAState.IsSingle
            Case "DeleteMail" ' Удалить
                flag = flag AndAlso AMAState.IsHasSelection
            Case "Print" ' Печать
                flag = flag AndAlso AMAState.IsHasSelection
            Case "ClearMark"
                ' ClearMark ignores procedure selection and is enabled only when at least one
                ' selected row has a non-null, non-empty mark code.
                flag = AMAState.SelectedRows.Cast(Of OBVEVO.Data.MailDS.MailInRow).Any(Function(z) Not z.Iscode_markNull AndAlso Not String.IsNullOrEmpty(CStr(z.code_mark)))
            Case "CreateMailRegistry"
                flag = False
            Case Else
                ' Unlisted commands, including "Refresh" and the generated "AddMark…" ids, take
                ' their enabled state wholly from the base controller.
                EnabledCommand = MyBase.EnabledCommand(command)
                Exit Function
        End Select
        EnabledCommand = flag
    End Function

    Public Overrides Sub DoCommand(command As String)
        ' The wait cursor is reset in Finally, so it is restored even when a handler exits early
        ' or throws; exceptions are shown in an error box rather than rethrown.
        If EnabledCommand(command) Then
            GAppContext.Instance.MainForm.Cursor = Cursors.WaitCursor
            Try
                ' AddMark
                If command.StartsWith("AddMark") Then
                    ' Every command starting with "AddMark" lands here, including the menu id
                    ' "AddMarkMenu", whose suffix "Menu" fails the numeric parse in DoAddMark and
                    ' changes no marks.
                    DoAddMark(command.Replace("AddMark", String.Empty))
                    Exit Sub
                End If
                Select Case command
                    Case "CopyMail" ' Добавить / Копия записи
                        DoCopyMail()
                    Case "ExportExcel"
                        DoExportExcel()
                    Case "ClearMark"
                        DoClearMark()
                    Case "EditMark"
                        DoEditMark()
                    Case Else
                        MyBase.DoCommand(command)
                End Select
            Catch ex As Exception
                Alert.ShowErrorBox(ex)
            Finally
                GAppContext.Instance.MainForm.Cursor = Cursors.Default
            End Try
        End If
    End Sub

#End Region

#Region "Методы"
    ''' <summary>
    ''' Показывает запись
    ''' </summary>
    ''' <param name="isNew">True - добавление, False - просмотр/изменение</param>
    Protected Overrides Sub DoMailProps(isNew As Boolean)
        Dim mailId As Guid
        If isNew Then
            Try
                If Common.g_IsEnterprise AndAlso Not PermissionChecker.IsOperationAvailable(WorkspaceState.CurrentUser, AMAState.ProjectGroup, AppCommands.CommonEmployer.Create) Then
                    Alert.Warning(AMAState.MainForm,
                                  PermissionChecker.NotEnoughEmplAccessLevel())
                    Exit Sub
                End If
            Catch ex As Exception
                log.ErrorFormat("Ошибка при проверке уровня доступа: {0}", ex)
                Exit Sub
            End Try
            ' An empty id tells MailInPropsForm to create a new record; otherwise the current grid
            ' row's id is edited.
            mailId = Guid.Empty
        Else
            mailId = CType(AMAState.CurrentRow, OBVEVO.Data.MailDS.MailInRow).mail_id
        End If
        Dim ef As New MailInPropsForm(AMAState.ManProcId, mailId, WorkspaceState.CurrentUser.Id, Guid.Empty, False)
        ' Only a confirmed dialog triggers the package upload, but the grid is refreshed whatever
        ' the dialog result.
        If ef.ShowDialog(AMAState.MainForm) = DialogResult.OK Then
            SendDocumentsArchive(AMAState.ManProcId)
        End If
        ' Перезасчет
        DoCommand("Refresh")
    End Sub
    ''' <summary>
    ''' Runs only while the procedure has at most one incoming record. For each request-package
    ''' folder, it pairs "&lt;folder&gt;.orig.doc" with "&lt;folder&gt;.doc" and keeps the pairs
    ''' whose sizes differ, then asks the user to confirm the list of .doc paths. On confirmation it
    ''' gathers the files in a Temp folder, zips them to Docs.zip and sends the archive, then
    ''' removes both the zip and Temp.
    ''' </summary>
    Public Shared Sub SendDocumentsArchive(ByVal ManProcId As Guid)
        'Проверка на наличии только 1 записи
        If (MailInBO.GetCountMailIn(ManProcId) <= 1) Then
            ' Packages are searched in the outgoing-mail folder even though the caller registers
            ' incoming mail.
            Dim DirectoryName As String = CorrespondenceFolders.GetMailTypeFolder(ManProcId, MailTypeEnum.MailOut)
            Dim filesZip() As String = Directory.GetDirectories(DirectoryName, "Пакет_запросов*", SearchOption.TopDirectoryOnly)
            'Если есть пакеты запросов
            If filesZip.Count <> 0 Then
                ' Only the first ManagerProcedure and Deptor rows are read, so both lookups must
                ' return at least one row.
                Dim objManProc As OBVEVO.Data.ManagerProcedureDS = GetByManProcId(ManProcId)
                Dim code As String = ProcedureBO.GetById(objManProc.ManagerProcedure(0).procedure_id, Nothing).Procedure(0).shortname

                'Тип процедуры не РД и не РИ
                If code <> "РД" AndAlso code <> "РИ" Then
                    Dim Deptor As OBVEVO.Data.DeptorDS = DeptorBO.GetById(objManProc.ManagerProcedure(0).deptor_id)
                    Dim inn As String = Deptor.Deptor(0).inn
                    Dim ogrn As String = Deptor.Deptor(0).ogrn
                    Dim snils As String = Deptor.Deptor(0).snils
                    'Проверка, что у должника есть хотя бы один из ИНН/ОГРН/СНИЛС
                    If Not (inn = String.Empty And ogrn = String.Empty And snils = String.Empty) Then
                        Dim ListFiles As New List(Of FilePair)
                        For Each PkgDir In filesZip
                            Dim objDir As New DirectoryInfo(PkgDir)
                            ' Both names come from the folder name; for a folder
                            ' "Пакет_запросов_1" the files must be exactly
                            ' "Пакет_запросов_1.orig.doc" and "Пакет_запросов_1.doc".
                            Dim openDoc As FileInfo = (From FileI As FileInfo In objDir.GetFiles("*.doc") Where FileI.Name = objDir.Name + ".orig.doc").FirstOrDefault
                            Dim zipDoc As FileInfo = (From FileI As FileInfo In objDir.GetFiles("*.doc") Where FileI.Name = objDir.Name + ".doc").FirstOrDefault
                            'Проверка на наличии двух файлов
                            If Not openDoc Is Nothing AndAlso Not zipDoc Is Nothing Then
                                'Если размеры файлов различаются, добавляем пару в список
                                If zipDoc.Length <> openDoc.Length Then
                                    Dim objPair As New FilePair
                                    objPair.SourcePath = openDoc.FullName
                                    objPair.TargetPath = zipDoc.FullName
                                    ListFiles.Add(objPair)
                                End If
                            End If
                        Next
                        If ListFiles.Count > 0 Then
                            Dim strFiles As New System.Text.StringBuilder
                            For Each paramF As FilePair In ListFiles
                                ' AppendLine plus vbNewLine leaves a blank line between the paths
                                ' shown in the consent form.
                                strFiles.AppendLine(paramF.TargetPath + vbNewLine)
                            Next
                            Dim FormShowFiles As New SendConsentForm(strFiles.ToString)
                            'Подтверждение отправки
                            If FormShowFiles.ShowDialog = System.Windows.Forms.DialogResult.OK Then
                                Dim pathTempFolder As String = Path.Combine(DirectoryName, "Temp")
                                If Not Directory.Exists(pathTempFolder) Then
                                    Directory.CreateDirectory(pathTempFolder)
                                End If
                                'Перенос файлов
                                For Each FileDrz As FilePair In ListFiles
                                    ' The .orig.doc is moved, not copied, so after a successful
                                    ' send that package no longer has a pair and is not offered
                                    ' again.
                                    File.Move(FileDrz.SourcePath, Path.Combine(pathTempFolder, Path.GetFileName(FileDrz.SourcePath)))
                                    File.Copy(FileDrz.TargetPath, Path.Combine(pathTempFolder, Path.GetFileName(FileDrz.TargetPath)))
                                Next
                                Dim zip As New FastZip
                                Dim pathZip As String = Path.Combine(DirectoryName, "Docs.zip")
                                ' The archive is built from the whole Temp folder recursively, so
                                ' anything already left in Temp is included too.
                                zip.CreateZip(pathZip, pathTempFolder, True, "")
                                GARTARO.ServerLicense.SLFunctions.FileRetrievalService(inn, ogrn, snils, pathZip)
                                File.Delete(pathZip)
                                DeleteDir(pathTempFolder)
                            End If
                        End If
                    End If
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Resets attributes on the folder and its direct entries before the recursive delete, so
    ''' read-only flags on the moved files do not block it.
    ''' </summary>
    Private Shared Sub DeleteDir(dirPath As String)
        Dim dirInfo As New DirectoryInfo(dirPath)
        dirInfo.Attributes = FileAttributes.Normal
        For Each fsi As FileSystemInfo In dirInfo.GetFileSystemInfos("*")
            fsi.Attributes = FileAttributes.Normal
        Next
        dirInfo.Delete(True)
    End Sub
    ''' <summary>
    ''' Удаляет запись
    ''' </summary>
    Protected Overrides Sub DoDeleteMail()
        Try
            If Common.g_IsEnterprise AndAlso Not PermissionChecker.IsOperationAvailable(WorkspaceState.CurrentUser, AMAState.ProjectGroup, AppCommands.CommonEmployer.Delete) Then
                Alert.Warning(AMAState.MainForm, PermissionChecker.NotEnoughEmplAccessLevel())
                Exit Sub
            End If
        Catch ex As Exception
            log.ErrorFormat("Ошибка при проверке уровня доступа: {0}", ex)
            Exit Sub
        End Try
        ' The plural suffix depends on the selection size: more than one row gives "записи",
        ' otherwise "запись".
        If Alert.YesNo(AMAState.MainForm,
                       $"Вы уверены, что хотите удалить запис{IIf(AMAState.SelectedRows.Count > 1, "и", "ь")} из реестра?") Then
            For Each m As OBVEVO.Data.MailDS.MailInRow In AMAState.SelectedRows

                ' Each selected row loses its database record and its attachments folder. The
                ' deletion is logged only when log saving is on and MaxDebtors is 0, and the grid
                ' is refreshed once after the loop.
                MailInBO.Delete(m.mail_id)
                AttachedFileHelper.TryDeleteFolder(AttachedFileHelper.GetCurrentFilesPath(m.manproc_id, m.mail_id, MailTypeEnum.MailIn), AMAState.MainForm)
                If OBVEVO.Common.Settings.Instance.ASaveLog AndAlso Launcher.Host.MaxDebtors = 0 Then
                    ' Лог
                    DeleteMarkLog(m)
                End If
            Next
            ' Перезасчет
            DoCommand("Refresh")
        End If

    End Sub


    Protected Overrides Sub DoPrint()
        Try
            If Common.g_IsEnterprise AndAlso Not PermissionChecker.IsOperationAvailable(WorkspaceState.CurrentUser, AMAState.ProjectGroup, AppCommands.CommonEmployer.Create) Then
                Alert.Warning(AMAState.MainForm, PermissionChecker.NotEnoughEmplAccessLevel())
                Exit Sub
            End If
        Catch ex As Exception
            log.ErrorFormat("Ошибка при проверке уровня доступа: {0}", ex)
            Exit Sub
        End Try

        ' Prints the selected rows, guarded by the same Create permission as adding a record.
        OBVEVO.Reports.BO.ReportBO.PrintMailInList(AMAState.SelectedRows)
    End Sub

    Private Sub DoCopyMail()
        Try
            If Common.g_IsEnterprise AndAlso Not PermissionChecker.IsOperationAvailable(WorkspaceState.CurrentUser, AMAState.ProjectGroup, AppCommands.CommonEmployer.Create) Then
                Alert.Warning(AMAState.MainForm, PermissionChecker.NotEnoughEmplAccessLevel())
                Exit Sub
            End If
        Catch ex As Exception
            log.ErrorFormat("Ошибка при проверке уровня доступа: {0}", ex)
            Exit Sub
        End Try
        Dim IdCopy = CType(AMAState.CurrentRow, OBVEVO.Data.MailDS.MailInRow).mail_id
        ' The final True opens the properties form in copy mode, seeded from the current row's
        ' record.
        Dim f As New MailInPropsForm(AMAState.ManProcId, IdCopy, WorkspaceState.CurrentUser.Id, Guid.Empty, True)
        If f.ShowDialog(AMAState.MainForm) = DialogResult.OK Then
            ' Перезасчет
            DoCommand("Refresh")
            ' Выделение новой записи
            AMAState.GridContentView.ContentViewGrid.Grid.SelectedRows.Clear()
            Dim row = GridRowHelper.FindRowById(AMAState.GridContentView.ContentViewGrid.Grid, f.GetMailId(), AMAState.GridContentView.ContentViewState.IndexColumnName)
            If row IsNot Nothing Then
                AMAState.GridContentView.ContentViewGrid.Grid.SelectedRows.Add(row)
                AMAState.GridContentView.ContentViewGrid.Grid.CurrentRow = row
            End If
        End If
    End Sub

    Private Sub DeleteMarkLog(ByVal UpdRow As OBVEVO.Data.MailDS.MailInRow)
        ' Builds the log text from the mail number and whichever optional fields are non-null; for
        ' number 15 with only a sender set, it gives "Вх. № 15, отправитель: <sender>".
        Dim Mesfg As String = String.Concat("Вх. № ", UpdRow.mail_number)
        If Not UpdRow.Isdocument_nameNull Then Mesfg = String.Concat(Mesfg, " наименование: ", UpdRow.document_name)
        If Not UpdRow.IssenderNull Then Mesfg = String.Concat(Mesfg, ", отправитель: ", UpdRow.sender)
        If Not UpdRow.Issend_dateNull Then Mesfg = String.Concat(Mesfg, ", дата отправления: ", CStr(UpdRow.send_date))
        Dim s As New OBVEVO.Data.LogsController
        s.AddLogsToRow(UpdRow, "Удалена запись ", Mesfg, WorkspaceState.CurrentUser.Id, AMAState.ManProcId)
        ' The log entry is saved at once, once per deleted row.
        s.SaveLogsToDB(Nothing)
    End Sub

    Private Sub DoExportExcel()
        Try
            If Common.g_IsEnterprise AndAlso Not PermissionChecker.IsOperationAvailable(WorkspaceState.CurrentUser, AMAState.ProjectGroup, AppCommands.CommonEmployer.Create) Then
                Alert.Warning(AMAState.MainForm, PermissionChecker.NotEnoughEmplAccessLevel())
                Exit Sub
            End If
        Catch ex As Exception
            log.ErrorFormat("Ошибка при проверке уровня доступа: {0}", ex)
            Exit Sub
        End Try

        Dim colMarkCode As Xceed.Grid.Column = Nothing
        ' The mark-code column is hidden for the export and made visible again at the end,
        ' whichever branch ran or if the dialog was cancelled.
        colMarkCode = AMAState.ContentView.ContentViewState.GridControl.Grid.Columns("code_mark")
        If colMarkCode IsNot Nothing Then
            colMarkCode.Visible = False
        End If
        If Common.g_IsLite Then
            MyBase.DoCommand("GridReport")
        Else
            Dim xlsFormExportExcel As New FormExportExcel
            If xlsFormExportExcel.ShowDialog(AMAState.MainForm) = DialogResult.OK Then
                ' Export type "0" falls back to the base grid report; any other type runs the
                ' spreadsheet generator with a progress dialog.
                If xlsFormExportExcel.exportExcelModel.ExportType = "0" Then
                    MyBase.DoCommand("GridReport")
                Else
                    DirectCast(AMABaseController.Instance, MainController).DoSendStatisticToDatamart(173, Nothing)
                    Dim AMO As New MailExcelTable(WorkspaceState.CurrentManagerId, xlsFormExportExcel.exportExcelModel)
                    Dim xlsController As New GARTARO.Data.CS.Documents.ExportExcel.ExportExcelController(AMAState.MainForm, AMO)
                    Dim fp As New FormProgress("Генерация документа", xlsController)
                    ' Generation is started before the modal progress form opens, and that form
                    ' stays up until the controller finishes or is cancelled.
                    xlsController.StartGeneratingProcess()
                    fp.ShowDialog(AMAState.MainForm)
                End If
            End If
        End If
        If colMarkCode IsNot Nothing Then
            colMarkCode.Visible = True
        End If
    End Sub

    Private Sub DoAddMark(markId As String)
        ' The statistic is sent before the id is parsed, so it is recorded even when the suffix is
        ' not a valid Short and no mark is applied.
        DMStatisticSender.Instance.SendStatistic(String.Empty, String.Empty, String.Empty, 400)
        Dim cod As Short
        If Short.TryParse(markId, cod) Then
            ' The same mark code is applied to every selected row's id in a single call, followed
            ' by one refresh.
            MarkController.AddMarkToMails(AMAState.SelectedRows.Cast(Of OBVEVO.Data.MailDS.MailInRow).Select(Function(z) z.mail_id), cod)
            DoCommand("Refresh")
        End If
    End Sub

    Private Sub DoClearMark()
        DMStatisticSender.Instance.SendStatistic(String.Empty, String.Empty, String.Empty, 401)
        ' Clears the marks of all selected rows, not only the rows that ClearMark's enabled check
        ' found to be marked.
        MarkController.ClearMarks(AMAState.SelectedRows.Cast(Of OBVEVO.Data.MailDS.MailInRow).Select(Function(z) z.mail_id))
        DoCommand("Refresh")
    End Sub

    Private Sub DoEditMark()
        ' The grid is refreshed only when the mark list form reports a change. MailMarkList is not
        ' reset here, so a cached non-empty list stays in use.
        If MarkController.OpenMarkListForm(OBVEVO.WebForms.Helpers.PathHelper.FormsPath, AMAState.MainForm) Then
            DoCommand("Refresh")
        End If
    End Sub

#End Region

    ''' <summary>
    ''' One changed package: SourcePath is the .orig.doc that gets moved, and TargetPath is the .doc
    ''' that gets copied and listed for confirmation.
    ''' </summary>
    Private Class FilePair
        Public SourcePath As String
        Public TargetPath As String
    End Class

End Class
End Namespace
