' Backs the creditor-meeting page. Thin query methods parse a JSON-encoded meeting date and return
' JSON built by JsonDBFactory for the current debtor or procedure. GenerateAssemblyDocuments picks
' a notification template from the meeting type, the procedure (or its parent) and the absentee
' flag, then opens the document form with the page's chosen members preselected. Folder helpers
' resolve, create, pick, check and open the notices folder. Both EFRSB methods work on the cached
' current meeting: they read the stored demand row, let the user edit it in the EFRSB form, then
' create or update the row in the adapter's cache and save it. Shared state comes from AMAState,
' WorkspaceState, Settings.Instance and CurrentState.AssemblySourceCache, so a procedure and
' meeting must be loaded before these methods are called.
Imports System.IO
Imports GARTARO.AutomationEFRSB.Controllers
Imports GARTARO.AutomationEFRSB.Forms
Imports GARTARO.AutomationEFRSB.Models
Imports GARTARO.Data.CS
Imports GARTARO.Data.CS.CreditorMeeting
Imports AssemblyAdapter = GARTARO.Data.CS.CreditorMeeting.AssemblyAdapter
Imports GARTARO.EFRSB.DB.Datasets
Imports Interop.Datamart
Imports Newtonsoft.Json
Imports OBVEVO.Common
Imports OBVEVO.Data
Imports OBVEVO.Domain.CreditorMeetings.Document
Imports OBVEVO.UIBase

Namespace ManagerProcedureForms
    Partial Public Class AssemblyController

        Inherits GridViewBase

        ''' <summary>
        ''' Определить количество работников или лиц, входящих в состав кредиторов для приглашения на собрание
        ''' </summary>
        ''' <returns>Количество работников или лиц, входящих в состав кредиторов для приглашения на собрание</returns>
        Public Function GetWorkersForMembers(assemblyDate_json As String) As String

            Logger.WarnFormat("AssemblyController начали выполнение GetWorkersForMembers")
            ' The date arrives as a JSON value rather than plain text, so it is parsed with
            ' Json.NET; malformed input throws here before any query runs.
            Dim assemblyDate As DateTime = JsonConvert.DeserializeObject(Of DateTime)(assemblyDate_json)
            ' Unlike the other lookups in this file, this one is keyed by the debtor rather than
            ' by the manager procedure.
            Return OBVEVO.Model.Assembly.JsonDBFactory.GetWorkersForMembers(AMAState.DebtorID, assemblyDate)
        End Function

        ''' <summary>
        ''' Получить список соответствующих типу сборки кредиторов
        ''' </summary>
        ''' <param name="buildingId">Идентификатор собрания</param>
        ''' <returns>Список соответствующих типу сборки кредиторов</returns>
        Public Function GetBuilderCreditorsForMembers(buildingId As Guid, assemblyDate_json As String) As String

            Logger.WarnFormat("AssemblyController начали выполнение GetBuilderCreditorsForMembers")
            Dim assemblyDate As DateTime = JsonConvert.DeserializeObject(Of DateTime)(assemblyDate_json)
            ' Keyed by the manager procedure plus the chosen meeting; the result goes back to the
            ' page still as JSON text.
            Return OBVEVO.Model.Assembly.JsonDBFactory.GetBuilderCreditorsForMembers(AMAState.ManProcId, buildingId, assemblyDate)
        End Function

        ''' <summary>
        ''' Получить список соответствующих типу сборки кредиторов с лицами на уведомление
        ''' </summary>
        ''' <param name="buildingId">Идентификатор собрания</param>
        ''' <returns>Список соответствующих типу сборки кредиторов с лицами на уведомление</returns>
        Public Function GetBuilderCreditorsForNotification(buildingId As Guid, assemblyDate_json As String) As String

            Logger.WarnFormat("AssemblyController начали выполнение GetBuilderCreditorsForNotification")
            Dim assemblyDate As DateTime = JsonConvert.DeserializeObject(Of DateTime)(assemblyDate_json)
            ' Takes the same keys as the members query, so both lists describe the same procedure,
            ' meeting and date.
            Return OBVEVO.Model.Assembly.JsonDBFactory.GetBuilderCreditorsForNotification(AMAState.ManProcId, buildingId, assemblyDate)
        End Function

        ''' <summary>
        ''' Получить список представителей
        ''' </summary>
        ''' <returns>Список представителей</returns>
        Public Function GetRepresentatives() As String

            Logger.WarnFormat("AssemblyController начали выполнение GetRepresentatives")
            ' Takes no date: representatives are fetched for the whole manager procedure.
            Return OBVEVO.Model.Assembly.JsonDBFactory.GetRepresentatives(AMAState.ManProcId)
        End Function

        ''' <summary>
        ''' Задать вид генерации документов
        ''' </summary>
        ''' <param name="banAny">True - генерировать все документы в одном пакете. 
        ''' False  - разбить по лицам, которые еще не получили уведомление ранее, в пределах интервала.</param>

        ''' <summary>
        ''' Получить вид генерации документов
        ''' </summary>
        ''' <returns></returns>

        Public Sub GenerateAssemblyDocuments(printMembersJson As String, Optional someContactInPackage As Boolean = False)
            ' Guid.Empty means no template was chosen. It stays so for any combination of meeting
            ' type and procedure that the branches below don't match, and then no form is shown.
            Dim documentType = Guid.Empty
            Dim actionId = Guid.Empty
            ' When the manager procedure row has a parent procedure id, that id replaces
            ' AMAState.ProcedureID for choosing the template. An empty result or a null parent
            ' keeps the current procedure. Only the template choice uses procId; the action lookup
            ' further down still uses AMAState.ProcedureID.
            Dim mpDs = BO.ManagerProcedureBO.GetByManProcId(AMAState.ManProcId)
            Dim procId As Guid = AMAState.ProcedureID
            If mpDs.ManagerProcedure.Count > 0 Then
                If Not mpDs.ManagerProcedure(0).Isp_parent_idNull Then
                    procId = mpDs.ManagerProcedure(0).p_parent_id
                End If
            End If

            ' The cached adapter of the meeting being edited. Its IsAbsentee flag selects the
            ' absentee templates, and its date and id are written back before the form opens.
            Dim currAssemblySource As AssemblyAdapter = CurrentState.AssemblySourceCache

            ' Committee meetings choose only between the physical-person template and the template
            ' for other debtors; the procedure stage and the absentee flag play no part here.
            If AssemblyType = BO.AssemblyType.Committee Then
                If DBCommon.ProcedureForPhysical(procId) Then
                    documentType = DBCommon.GetGuid(DBCommon.NotifyCommetteeAssemblyTemplate.PhysicalPerson)
                Else
                    documentType = DBCommon.GetGuid(DBCommon.NotifyCommetteeAssemblyTemplate.UnPhysicalPerson)
                End If
            ElseIf AssemblyType = BO.AssemblyType.Workers Then
                '1)	После нажатия пользователем кнопки "Печать", если собрание имеет вид "Собрание работников должника" или "Собрание представителей участников должника" в соответствии с номером этапа дела о банкротстве пользователю выводится уведомление. 
                Select Case procId
                    ' Each stage matches both its old and its New procedure type id, and within a
                    ' stage the absentee flag picks the absentee template. A procedure id that
                    ' matches no case, DebtRestructuring for example, leaves documentType empty
                    ' for worker meetings.
                    Case DBCommon.GetGuid(DBCommon.ManagerProcedureType.Observation), DBCommon.GetGuid(DBCommon.ManagerProcedureType.ObservationNew)
                        If currAssemblySource.IsAbsentee Then
                            documentType = DBCommon.GetGuid(DBCommon.NotifyWorkerAssemblyAbsenteeTemplate.NotifyWorkerAssemblyAbsenteeSupervision)
                        Else
                            documentType = DBCommon.GetGuid(DBCommon.NotifyWorkerAssemblyTemplate.NotifyWorkerAssemblySupervision)
                        End If
                    Case DBCommon.GetGuid(DBCommon.ManagerProcedureType.ExternalManagement), DBCommon.GetGuid(DBCommon.ManagerProcedureType.ExternalManagementNew)
                        If currAssemblySource.IsAbsentee Then
                            documentType = DBCommon.GetGuid(DBCommon.NotifyWorkerAssemblyAbsenteeTemplate.NotifyWorkerAssemblyAbsenteeExternal)
                        Else
                            documentType = DBCommon.GetGuid(DBCommon.NotifyWorkerAssemblyTemplate.NotifyWorkerAssemblyExternal)
                        End If
                    Case DBCommon.GetGuid(DBCommon.ManagerProcedureType.AbsentDebtor), DBCommon.GetGuid(DBCommon.ManagerProcedureType.AbsentDebtorNew)
                        If currAssemblySource.IsAbsentee Then
                            documentType = DBCommon.GetGuid(DBCommon.NotifyWorkerAssemblyAbsenteeTemplate.NotifyWorkerAssemblyAbsenteeRealization)
                        Else
                            documentType = DBCommon.GetGuid(DBCommon.NotifyWorkerAssemblyTemplate.NotifyWorkerAssemblyRealization)
                        End If
                    Case DBCommon.GetGuid(DBCommon.ManagerProcedureType.CompetitiveProceedings), DBCommon.GetGuid(DBCommon.ManagerProcedureType.CompetitiveProceedingsNew)
                        If currAssemblySource.IsAbsentee Then
                            documentType = DBCommon.GetGuid(DBCommon.NotifyWorkerAssemblyAbsenteeTemplate.NotifyWorkerAssemblyAbsenteeBankruptcy)
                        Else
                            documentType = DBCommon.GetGuid(DBCommon.NotifyWorkerAssemblyTemplate.NotifyWorkerAssemblyBanktucy)
                        End If
                    ' PropertyRealization and DeceasedDebtor each have a single id to match, with
                    ' no New counterpart.
                    Case (DBCommon.GetGuid(DBCommon.ManagerProcedureType.PropertyRealization))
                        If currAssemblySource.IsAbsentee Then
                            documentType = DBCommon.GetGuid(DBCommon.NotifyWorkerAssemblyAbsenteeTemplate.NotifyWorkerAssemblyAbsenteeWorldRules)
                        Else
                            documentType = DBCommon.GetGuid(DBCommon.NotifyWorkerAssemblyTemplate.NotifyWorkerAssemblyWorldRules)
                        End If
                    Case (DBCommon.GetGuid(DBCommon.ManagerProcedureType.DeceasedDebtor))
                        If currAssemblySource.IsAbsentee Then
                            documentType = DBCommon.GetGuid(DBCommon.NotifyWorkerAssemblyAbsenteeTemplate.NotifyWorkerAssemblyAbsenteeReorganization)
                        Else
                            documentType = DBCommon.GetGuid(DBCommon.NotifyWorkerAssemblyTemplate.NotifyWorkerAssemblyReorganization)
                        End If
                End Select
            ElseIf AssemblyType = BO.AssemblyType.Builders Then
                '3)	Для собрания учредителей должника (участников должника) при нажатии на кнопку "Печать" должно формироваться уведомление "Задание ВПакет Собрание уведомление собрание учредителей.docx"
                documentType = DBCommon.GetGuid(DBCommon.NotifyAssemblyTemplate.NotifyParticipants)
            Else
                '4)	Для остальных собраний при нажатии на кнопку "Печать" в зависимости от номера этапа дела о банкротстве пользователю выводится уведомление.
                If currAssemblySource.IsAbsentee Then
                    ' For absentee general meetings only the physical-person test matters.
                    ' Physical-person procedures get the Observation absentee template and all
                    ' others get the External one, whatever the stage.
                    If DBCommon.ProcedureForPhysical(procId) Then
                        documentType = DBCommon.GetGuid(DBCommon.NotifyAssemblyTemplate.NotifyAssemblyAbsenteeObservation)
                    Else
                        documentType = DBCommon.GetGuid(DBCommon.NotifyAssemblyTemplate.NotifyAssemblyAbsenteeExternal)
                    End If
                Else
                    ' In-person meetings go by stage, as for workers. DeceasedDebtor and
                    ' DebtRestructuring both land on the Reorganization template, and an unmatched
                    ' id leaves documentType empty.
                    If (procId = DBCommon.GetGuid(DBCommon.ManagerProcedureType.Observation)) OrElse
                        (procId = DBCommon.GetGuid(DBCommon.ManagerProcedureType.ObservationNew)) Then
                        documentType = DBCommon.GetGuid(DBCommon.NotifyAssemblyTemplate.NotifyAssemblySupervision)
                    ElseIf (procId = DBCommon.GetGuid(DBCommon.ManagerProcedureType.ExternalManagement)) OrElse
                        (procId = DBCommon.GetGuid(DBCommon.ManagerProcedureType.ExternalManagementNew)) Then
                        documentType = DBCommon.GetGuid(DBCommon.NotifyAssemblyTemplate.NotifyAssemblyExternal)
                    ElseIf (procId = DBCommon.GetGuid(DBCommon.ManagerProcedureType.AbsentDebtor)) OrElse
                        (procId = DBCommon.GetGuid(DBCommon.ManagerProcedureType.AbsentDebtorNew)) Then
                        documentType = DBCommon.GetGuid(DBCommon.NotifyAssemblyTemplate.NotifyAssemblyRealization)
                    ElseIf (procId = DBCommon.GetGuid(DBCommon.ManagerProcedureType.CompetitiveProceedings)) OrElse
                        (procId = DBCommon.GetGuid(DBCommon.ManagerProcedureType.CompetitiveProceedingsNew)) Then
                        documentType = DBCommon.GetGuid(DBCommon.NotifyAssemblyTemplate.NotifyAssemblyBankrupct)
                    ElseIf (procId = DBCommon.GetGuid(DBCommon.ManagerProcedureType.PropertyRealization)) Then
                        documentType = DBCommon.GetGuid(DBCommon.NotifyAssemblyTemplate.NotifyAssemblyGlobalRule)
                    ElseIf procId = DBCommon.GetGuid(DBCommon.ManagerProcedureType.DeceasedDebtor) Then
                        documentType = DBCommon.GetGuid(DBCommon.NotifyAssemblyTemplate.NotifyAssemblyReorganization)
                    ElseIf procId = DBCommon.GetGuid(DBCommon.ManagerProcedureType.DebtRestructuring) Then
                        documentType = DBCommon.GetGuid(DBCommon.NotifyAssemblyTemplate.NotifyAssemblyReorganization)
                    End If
                    ' The print statistic is sent only on this in-person general-meeting path, and
                    ' it is sent even when documentType stayed empty.
                    CType(AMABaseController.Instance, MainController).DoSendStatisticToDatamart(DMStatisticSections.PrintNoticeofMeeting, Nothing)
                End If
            End If

            Try
                ' Without a template nothing happens. Any failure in the lookups, including
                ' indexing (0) of an empty result, ends in the catch below with the "template not
                ' found" alert and no form.
                If documentType <> Guid.Empty Then
                    ' The action is looked up by the current procedure and the chosen template,
                    ' and only the first matching action is used.
                    actionId = BO.ActionDocumentBO.GetByDocumentAndProcedure(AMAState.ProcedureID, documentType).ActionDocument(0).action_id
                    Dim dg As DocumentGroupValuesDS.DocumentGroupValuesRow
                    ' The form is built from this row's action_id and document_id rather than from
                    ' the variables above.
                    dg = BO.DocumentGroupValuesBO.GetByDocumentIdAndActionID(documentType, actionId).DocumentGroupValues(0)

                    'Устанавливаем дату 
                    If GetCurrentAssemblyDate(AssemblyType) <> currAssemblySource.AssemblyDate Then
                        ' The check goes through GetCurrentAssemblyDate for this meeting type. On
                        ' a mismatch, the stored current date and then the current meeting id of
                        ' this type are replaced with those of the cached meeting, keyed by
                        ' manager, procedure and debtor, before the form opens.
                        BO.ManagerProcedureBO.SetCurrentAssemblyDate(WorkspaceState.CurrentManagerId, AMAState.ProcedureID, AMAState.DebtorID, currAssemblySource.AssemblyDate, False)
                        BO.ManagerProcedureBO.SetCurrentAssemblyIdByType(WorkspaceState.CurrentManagerId, AMAState.ProcedureID,
                            AMAState.DebtorID, currAssemblySource.AssemblyID, AssemblyType)
                    End If

                    ' The form receives a callback that applies the page's member selection
                    ' through SortParticipantGroups. Using disposes the form once its dialog
                    ' closes.
                    Using LargerForm As New ActionDocumentForm(AMAState.ManProcId,
                        dg.action_id, dg.document_id, View, True, Nothing,
                        Sub(form) SortParticipantGroups(form, printMembersJson), "")
                    ' Only a True value is written to the shared setting; with False the setting
                    ' keeps whatever value it already had.
                    If someContactInPackage Then
                        Settings.Instance.ASomeContactInPackage = someContactInPackage
                    End If
                    ' Shown modally over the view, so this method returns only after the user
                    ' closes the form.
                    LargerForm.ShowDialog(View)
                    End Using
                End If
            Catch ex As Exception
                ' The exception is passed along so the alert carries the underlying error next to
                ' the message.
                Alert.Error("Не найден шаблон документа", ex)
            End Try

        End Sub

        ''' <summary>
        ''' Hands the members chosen on the page to the document form as its meeting participants
        ''' ("uchsobr"), group by group in the order the page sent them, as BuildMeetingParticipants
        ''' collects them.
        ''' </summary>
        Private Sub SortParticipantGroups(form As ActionDocumentForm, printMembersJson As String)
            ' Each entry carries an Id and a TypeName. A JSON null leaves members as Nothing, and
            ' the LINQ call below then throws.
            Dim members = JsonConvert.DeserializeObject(Of PrintMemberInfo())(printMembersJson)
            ' GroupBy keeps the groups in the order each type first appears and keeps members in
            ' their original order within a group. Sent as A(X), B(Y), C(X), the ids come out A,
            ' C, B.
            Dim ids As List(Of Guid) = members.GroupBy(Function(x) x.TypeName).SelectMany(Function(g) g.Select(Function(x) x.Id)).ToList()
            ' The whole ordered list goes into the form's "uchsobr" selection in a single call.
            form.ApplyGuidSelection("uchsobr", ids, 0)
        End Sub

        Public Function EnsureAttachedFilesPath() As String
            ' The path depends on the manager procedure and on the meeting type, so each meeting
            ' type resolves its own folder.
            Dim path As String = AttachedFile.AttachedFileHelper.GetCurrentFilesPath(AMAState.ManProcId, AssemblyType)
            ' A missing folder is created on demand; an empty or null path is left alone.
            If Not String.IsNullOrEmpty(path) AndAlso Not Directory.Exists(path) Then Directory.CreateDirectory(path)
            ' Null is turned into String.Empty, so callers only need to test for the empty string.
            Return IIf(String.IsNullOrEmpty(path), String.Empty, path)
        End Function

        ''' <summary>
        ''' Выбор пути к папке с уведомлениями
        ''' </summary>
        ''' <param name="itemParams"></param>
        ''' <returns>Путь к папке с уведомлениями</returns>
        Public Function SelectFolder(itemParams As String) As String
            ' Stays empty when the user cancels or the dialog gives no path, so an empty result
            ' means no choice was made.
            Dim result As String = String.Empty
            Dim fld = New FolderBrowserDialog
            ' The dialog starts at the AFMRoot setting only when that folder exists; otherwise it
            ' uses its default start location.
            If Directory.Exists(Settings.Instance.AFMRoot) Then
                fld.SelectedPath = Settings.Instance.AFMRoot
            End If
            Dim dr = fld.ShowDialog
            If dr = DialogResult.OK AndAlso Not String.IsNullOrEmpty(fld.SelectedPath) Then
                result = fld.SelectedPath
            End If
            Return result
        End Function
        ''' <summary>
        ''' Проверяем наличие папки
        ''' </summary>
        ''' <param name="itemParams"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function PathExistsOrEmpty(itemParams As String) As Boolean
            ' VB string equality treats Nothing as equal to String.Empty, so both a null and an
            ' empty path count as acceptable without touching the disk.
            If itemParams = String.Empty Then
                Return True
            End If
            Return Directory.Exists(itemParams)
        End Function
        ''' <summary>
        ''' Открывает папку с уведомлениями для собрания
        ''' </summary>
        ''' <param name="itemParams"></param>
        ''' <remarks></remarks>
        Public Sub OpenPath(itemParams As String)
            ' The path is handed to the shell, which opens a folder in the file browser; a path
            ' that doesn't exist makes Process.Start throw.
            System.Diagnostics.Process.Start(itemParams)
        End Sub
        ''' <summary>
        ''' Проверяет существование папки
        ''' </summary>
        ''' <param name="itemParams">Путь к папке</param>
        ''' <returns>Существование папки</returns>
        Public Function CreateMissingFolder(itemParams As String) As Boolean
            ' Only the last path segment appears in the question. Declining returns False without
            ' touching the disk.
            Dim dialogResult = Alert.OkCancel(Nothing, String.Format("Папки с названием {0} не существует. Создать и продолжить?", Path.GetFileName(itemParams)))
            If dialogResult Then
                Try
                    Directory.CreateDirectory(itemParams)
                Catch ex As Exception
                    Dim mess = String.Format("Не удалось создать путь {0}", itemParams)
                    ' The user sees the exception itself, while the message that names the full
                    ' path goes only to the log.
                    Alert.ErrorMessage(Nothing, ex)
                    TypeLogger.Error(mess, ex)
                End Try
                ' The result is checked again on disk rather than assumed, so a failed create
                ' returns False after the error has been reported.
                Return Directory.Exists(itemParams)
            Else
                Return False
            End If
        End Function
        ''' <summary>
        ''' Подсчёт файлов, путь которых содержит заданную строку
        ''' </summary>
        ''' <param name="path"></param>
        ''' <param name="FilePath"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Private Function CountFilesContaining(ByRef path As String, ByRef FilePath As String) As String
            Dim Files As New List(Of String)()

            ' Only the top level of the folder is scanned. GetFiles returns full paths, so the
            ' folder's own path is part of each tested name. Example: searching for "notice" in a
            ' folder holding notice1.docx and Notice2.docx gives "1", because Contains is
            ' case-sensitive. If the folder path itself contained "notice", every file would
            ' count.
            For Each name In Directory.GetFiles(path)
                If name.Contains(FilePath) Then
                    Files.Add(name)
                End If
            Next

            ' The count is returned as text, and neither ByRef argument is changed.
            Return Files.Count.ToString
        End Function

        Public Function EditEfrsbMessage() As DataAboutMessageEfrsbModel

            ' The current meeting cached in state; both an existing demand row and a newly created
            ' one belong to it.
            Dim CurrentAssemblyAdapter As AssemblyAdapter = CurrentState.AssemblySourceCache
            ' Nothing when this meeting has no stored EFRSB message yet.
            Dim demandRow = GetEfrsbDemandRow()

            ' The False flag here, against True in EditResultEfrsbMessage, is the only difference
            ' in how the two methods build their models.
            Dim demandModel = DataAboutMessageEfrsbController.GetDataFromRowOrNew(demandRow, CurrentAssemblyAdapter.GetAssemblyRow, False)

            Dim postMessage = New Global.Approvals.EfrsbMessagePoster()

            Dim formEfrsbSetting = New FormDataAboutMessageEfrsb.FormDataAboutMessageEfrsbSetting()
            ' Once WorkspaceState.MaxSupportDate is in the past, the form opens without the
            ' find-by-message-number button.
            If WorkspaceState.MaxSupportDate < DateTime.Now Then
                'при загрузке сообщения из сообщения убираем кнопку поиска по номеру сообщения
                formEfrsbSetting.HideFindByMessageNumberBtn = True
            End If

            ' Nothing back from the form means the user cancelled, so no row is created or changed
            ' and nothing is saved.
            Dim resultDemandModel = DataAboutMessageEfrsbController.OpenFormDataAboutMessageEfrsb(demandModel, postMessage, formEfrsbSetting, AMAState.MainForm)

            If resultDemandModel IsNot Nothing Then
                If demandRow Is Nothing Then
                    ' A new row goes into the adapter's CacheEfrsbDemandDS rather than straight to
                    ' storage; SaveEfrsbDemands below is what persists it.
                    demandRow = CurrentAssemblyAdapter.CacheEfrsbDemandDS.EfrsbDemand.NewEfrsbDemandRow()
                    DataAboutMessageEfrsbController.SetDataInRowFromDataEfrsbModel(demandRow, resultDemandModel)
                    ' The id and item_id are set after the model is copied in, so the new key and
                    ' the link to this meeting are the values that remain.
                    demandRow.id = Guid.NewGuid()
                    demandRow.item_id = CurrentAssemblyAdapter.AssemblyID
                    CurrentAssemblyAdapter.CacheEfrsbDemandDS.EfrsbDemand.AddEfrsbDemandRow(demandRow)
                Else
                    DataAboutMessageEfrsbController.SetDataInRowFromDataEfrsbModel(demandRow, resultDemandModel)
                End If

                ' Called on both the new-row path and the update path.
                SaveEfrsbDemands()

                Return resultDemandModel
            End If

            Return Nothing
        End Function


        ''' <summary>
        ''' Получение ссылки на сообщение 
        ''' </summary>


        Private Shared Sub ShowEfrsbRequirementNotice(tAssemblyType As BO.AssemblyType, Optional owner As IWin32Window = Nothing)
            Dim message As String
            ' Committee meetings get wording about a committee session, while worker meetings and
            ' all other types share the same general-meeting text.
            Select Case tAssemblyType
                Case BO.AssemblyType.Committee
                    message =
                        $"Для подачи данного сообщения на ЕФРСБ необходимо, чтобы текущее заседание комитета кредиторов имело статуc {ControlChars.Quote}Проведено{ControlChars.Quote} или {ControlChars.Quote}Не состоялось{ControlChars.Quote}"

                Case BO.AssemblyType.Workers
                    message =
                        $"Для подачи данного сообщения на ЕФРСБ необходимо, чтобы текущее собрание имело статуc {ControlChars.Quote}Проведено{ControlChars.Quote} или {ControlChars.Quote}Не состоялось{ControlChars.Quote}"


                Case Else
                    message =
                        $"Для подачи данного сообщения на ЕФРСБ необходимо, чтобы текущее собрание имело статуc {ControlChars.Quote}Проведено{ControlChars.Quote} или {ControlChars.Quote}Не состоялось{ControlChars.Quote}"
            End Select
            ' The notice only informs the user; stopping is left to the caller, which returns
            ' Nothing.
            Alert.Info(owner, message)
        End Sub

        Public Function EditResultEfrsbMessage() As DataAboutMessageEfrsbModel

            'Данные о сообщении ввод 
            Dim CurrentAssemblyAdapter As AssemblyAdapter = CurrentState.AssemblySourceCache

            ' An absentee committee meeting skips the status check through this empty branch.
            ' Every other meeting must be Done or Incomplete to go on.
            If CurrentAssemblyAdapter.Type = BO.AssemblyType.Committee AndAlso CurrentAssemblyAdapter.IsAbsentee Then
            ElseIf CurrentAssemblyAdapter.Done = False And CurrentAssemblyAdapter.Incomplete = False Then
                'Если собрание не имеет статуса «Проведено» или «Не состоялось» выводится сообщение
                ShowEfrsbRequirementNotice(CurrentAssemblyAdapter.Type, AMAState.MainForm)
                ' Returning Nothing before the form opens leaves the stored result row untouched.
                Return Nothing
            End If

            Dim resultDemandRow = GetResultEfrsbDemandRow()
            ' Uses the separate result demand row and the True flag, so the result message is kept
            ' apart from the one edited in EditEfrsbMessage.
            Dim resultDemandModel = DataAboutMessageEfrsbController.GetDataFromRowOrNew(resultDemandRow, CurrentAssemblyAdapter.GetAssemblyRow, True)

            Dim resultPostMessage = New Global.Approvals.EfrsbMessagePoster()

            Dim formEfrsbSetting = New FormDataAboutMessageEfrsb.FormDataAboutMessageEfrsbSetting()
            If WorkspaceState.MaxSupportDate < DateTime.Now Then
                'при загрузке сообщения из сообщения убираем кнопку поиска по номеру сообщения
                formEfrsbSetting.HideFindByMessageNumberBtn = True
            End If
            ' Same hidden-button rule and the same form as EditEfrsbMessage; Nothing back means
            ' cancel, and nothing is saved.
            Dim responseModel = DataAboutMessageEfrsbController.OpenFormDataAboutMessageEfrsb(resultDemandModel, resultPostMessage, formEfrsbSetting, AMAState.MainForm)

            If responseModel IsNot Nothing Then
                If resultDemandRow Is Nothing Then
                    ' New result rows go into CacheResultEfrsbDemandDS, and get a fresh id and an
                    ' item_id pointing to this meeting after the model is copied in.
                    resultDemandRow = CurrentAssemblyAdapter.CacheResultEfrsbDemandDS.EfrsbDemand.NewEfrsbDemandRow()
                    DataAboutMessageEfrsbController.SetDataInRowFromDataEfrsbModel(resultDemandRow, responseModel)
                    resultDemandRow.id = Guid.NewGuid()
                    resultDemandRow.item_id = CurrentAssemblyAdapter.AssemblyID
                    CurrentAssemblyAdapter.CacheResultEfrsbDemandDS.EfrsbDemand.AddEfrsbDemandRow(resultDemandRow)
                Else
                    DataAboutMessageEfrsbController.SetDataInRowFromDataEfrsbModel(resultDemandRow, responseModel)
                End If

                ' The result cache has its own save call, separate from SaveEfrsbDemands.
                SaveResultEfrsbDemands()

                Return responseModel
            End If

            Return Nothing

        End Function



    End Class
End Namespace
