' Picks, fills and shows creditor-meeting notice documents, prints envelopes for meeting members,
' and edits the two sets of EFRSB message data for the current assembly, all keyed by the ids in
' AMAState and the assembly cached in CurrentState.AssemblySourceCache. The page passes member
' lists as JSON: SendAssemblyDocument stores its list in _sentPrintMembersJson, and the document
' form's close callback reads it back to fill the participant list, so those two must run in that
' order. The EFRSB methods load an existing demand row or build a model from the assembly row,
' open the edit form, and write the cached dataset back through EfrsbDemandController.
Option Explicit On

Imports System.IO
Imports GARTARO.AutomationEFRSB.Controllers
Imports GARTARO.AutomationEFRSB.Controllers.DataAboutMessageEfrsbController
Imports GARTARO.AutomationEFRSB.Forms.FormDataAboutMessageEfrsb
Imports GARTARO.AutomationEFRSB.Models
Imports GARTARO.EFRSB.DB.Datasets
Imports OBVEVO.Common
Imports OBVEVO.Data
Imports OBVEVO.Domain.CreditorMeetings.Document
Imports OBVEVO.Model.Assembly
Imports OBVEVO.UIBase

Namespace ManagerProcedureForms
Partial Public Class AssemblyController
    Inherits GridViewBase

    ''' <summary>
    ''' dateJson must be a JSON-encoded date (a quoted string), not bare text, or DeserializeObject
    ''' throws; unlike the builder lookups below, workers are looked up by debtor id rather than by
    ''' manager-procedure id.
    ''' </summary>
    Public Function WorkersForMembersJson(dateJson As String) As String
        _log.WarnFormat("AssemblyController начали выполнение GetWorkersForMembers")
        Dim dateit = Newtonsoft.Json.JsonConvert.DeserializeObject(Of DateTime)(dateJson)
        Return JsonDBFactory.GetWorkersForMembers(AMAState.DebtorID, dateit)
    End Function

    ''' <summary>
    ''' Returns the JSON text produced by JsonDBFactory unchanged; documentId and the deserialized
    ''' date are passed through to narrow the builder-creditor list for that document.
    ''' </summary>
    Public Function BuilderCreditorsForMembersJson(documentId As Guid, dateJson As String) As String
        _log.WarnFormat("AssemblyController начали выполнение GetBuilderCreditorsForMembers")
        Dim dateit = Newtonsoft.Json.JsonConvert.DeserializeObject(Of DateTime)(dateJson)
        Return JsonDBFactory.GetBuilderCreditorsForMembers(AMAState.ManProcId, documentId, dateit)
    End Function

    ''' <summary>
    ''' Same pattern as BuilderCreditorsForMembersJson but asks JsonDBFactory for the notification
    ''' list instead of the members list.
    ''' </summary>
    Public Function BuilderCreditorsForNotificationJson(documentId As Guid, dateJson As String) As String
        _log.WarnFormat("AssemblyController начали выполнение GetBuilderCreditorsForNotification")
        Dim dateit = Newtonsoft.Json.JsonConvert.DeserializeObject(Of DateTime)(dateJson)
        Return JsonDBFactory.GetBuilderCreditorsForNotification(AMAState.ManProcId, documentId, dateit)
    End Function

    ''' <summary>
    ''' Takes no date; representatives are selected by the current manager procedure alone.
    ''' </summary>
    Public Function RepresentativesJson() As String
        _log.WarnFormat("AssemblyController начали выполнение GetRepresentatives")
        Return JsonDBFactory.GetRepresentatives(AMAState.ManProcId)
    End Function


    Public Sub SetDocumentsGenerationType(value As Boolean)
        _log.WarnFormat("AssemblyController начали выполнение SetDocumentsGenerationType")
        ' This is a process-wide setting, also forced to True by SendAssemblyDocument when
        ' isPackage is set.
        OBVEVO.Common.Settings.Instance.ASomeContactInPackage = value
        _log.WarnFormat("AssemblyController закончили выполнение SetDocumentsGenerationType")
    End Sub

    ''' <summary>
    ''' Reads the same shared setting that SetDocumentsGenerationType and SendAssemblyDocument
    ''' write, so it reflects whichever of them ran last.
    ''' </summary>
    Public Function GetDocumentsGenerationType() As Boolean
        _log.WarnFormat("AssemblyController начали выполнение GetDocumentsGenerationType")
        _log.WarnFormat("AssemblyController закончили выполнение GetDocumentsGenerationType")
        Return OBVEVO.Common.Settings.Instance.ASomeContactInPackage
    End Function

    ' The members the page sent with the last SendAssemblyDocument, for AfterFoprmClosedHandler.
    Private _sentPrintMembersJson As String

    ''' <summary>
    ''' Chooses a template GUID from the assembly type, the procedure type, the absentee flag and
    ''' whether the debtor is a physical person, then opens that template's action form modally. If
    ''' no branch matches, docGuid keeps Guid.Empty (Nothing for a Guid) and no form is shown.
    ''' </summary>
    Public Sub SendAssemblyDocument(printMembersJson As String, Optional isPackage As Boolean = False)
        ' Stored first, so AfterFoprmClosedHandler sees this call's members even when the dialog
        ' closes later.
        _sentPrintMembersJson = printMembersJson

        Dim docGuid As Guid = Nothing
        Dim actionGuid As Guid = Nothing

        Dim ds = BO.ManagerProcedureBO.GetByManProcId(AMAState.ManProcId)

        ' Template choice goes by the original procedure: when the manager-procedure row has a
        ' parent id, that id replaces AMAState.ProcedureID. With no row or a null parent, the
        ' current procedure id is used.
        Dim procedureOrigId = AMAState.ProcedureID
        If ds.ManagerProcedure.Count > 0 AndAlso Not ds.ManagerProcedure(0).Isp_parent_idNull Then
            procedureOrigId = ds.ManagerProcedure(0).p_parent_id
        End If
        Dim assemblyAdapter = CurrentState.AssemblySourceCache
        If AssemblyType = OBVEVO.Data.BO.AssemblyType.Committee Then
            'собыраем док - Уведомление или заседание кропами
            If (DBCommon.ProcedureForPhysical(procedureOrigId)) Then
                docGuid = DBCommon.GetGuid(DBCommon.NotifyCommetteeAssemblyTemplate.PhysicalPerson)
            Else
                docGuid = DBCommon.GetGuid(DBCommon.NotifyCommetteeAssemblyTemplate.UnPhysicalPerson)
            End If
        ElseIf AssemblyType = OBVEVO.Data.BO.AssemblyType.Workers Then
                ' The Select Case compares the procedure id against each procedure-type GUID; the
                ' old and "New" variants of a type share a branch. There is no DeceasedDebtor case
                ' here, so a workers' meeting in that procedure leaves docGuid empty.
                Select Case procedureOrigId

                    Case DBCommon.GetGuid(DBCommon.ManagerProcedureType.Observation),
                         DBCommon.GetGuid(DBCommon.ManagerProcedureType.ObservationNew)

                        If assemblyAdapter.IsAbsentee Then
                            docGuid = DBCommon.GetGuid(DBCommon.NotifyWorkerAssemblyAbsenteeTemplate.NotifyWorkerAssemblyAbsenteeSupervision)
                        Else
                            docGuid = DBCommon.GetGuid(DBCommon.NotifyWorkerAssemblyTemplate.NotifyWorkerAssemblySupervision)
                        End If


                    Case DBCommon.GetGuid(DBCommon.ManagerProcedureType.CompetitiveProceedings),
                     DBCommon.GetGuid(DBCommon.ManagerProcedureType.CompetitiveProceedingsNew)

                        If assemblyAdapter.IsAbsentee Then
                            docGuid = DBCommon.GetGuid(DBCommon.NotifyWorkerAssemblyAbsenteeTemplate.NotifyWorkerAssemblyAbsenteeBankruptcy)
                        Else
                            docGuid = DBCommon.GetGuid(DBCommon.NotifyWorkerAssemblyTemplate.NotifyWorkerAssemblyBanktucy)
                        End If


                    Case DBCommon.GetGuid(DBCommon.ManagerProcedureType.AbsentDebtor),
                     DBCommon.GetGuid(DBCommon.ManagerProcedureType.AbsentDebtorNew)

                        If assemblyAdapter.IsAbsentee Then
                            docGuid = DBCommon.GetGuid(DBCommon.NotifyWorkerAssemblyAbsenteeTemplate.NotifyWorkerAssemblyAbsenteeRealization)
                        Else
                            docGuid = DBCommon.GetGuid(DBCommon.NotifyWorkerAssemblyTemplate.NotifyWorkerAssemblyRealization)
                        End If


                    Case DBCommon.GetGuid(DBCommon.ManagerProcedureType.ExternalManagement),
                     DBCommon.GetGuid(DBCommon.ManagerProcedureType.ExternalManagementNew)
                        If assemblyAdapter.IsAbsentee Then
                            docGuid = DBCommon.GetGuid(DBCommon.NotifyWorkerAssemblyAbsenteeTemplate.NotifyWorkerAssemblyAbsenteeExternal)
                        Else
                            docGuid = DBCommon.GetGuid(DBCommon.NotifyWorkerAssemblyTemplate.NotifyWorkerAssemblyExternal)
                        End If

                    Case DBCommon.GetGuid(DBCommon.ManagerProcedureType.PropertyRealization)
                        If assemblyAdapter.IsAbsentee Then
                            docGuid = DBCommon.GetGuid(DBCommon.NotifyWorkerAssemblyAbsenteeTemplate.NotifyWorkerAssemblyAbsenteeWorldRules)
                        Else
                            docGuid = DBCommon.GetGuid(DBCommon.NotifyWorkerAssemblyTemplate.NotifyWorkerAssemblyWorldRules)
                        End If

                    Case DBCommon.GetGuid(DBCommon.ManagerProcedureType.DebtRestructuring)
                        If assemblyAdapter.IsAbsentee Then
                            docGuid = DBCommon.GetGuid(DBCommon.NotifyWorkerAssemblyAbsenteeTemplate.NotifyWorkerAssemblyAbsenteeReorganization)
                        Else
                            docGuid = DBCommon.GetGuid(DBCommon.NotifyWorkerAssemblyTemplate.NotifyWorkerAssemblyReorganization)
                        End If

                End Select
        ElseIf AssemblyType = OBVEVO.Data.BO.AssemblyType.Builders Then
            ' Builders' meetings always use the Form546 template, whatever the absentee flag or
            ' debtor kind.
            docGuid = DBCommon.GetGuid(DBCommon.NotifyAssemblyTemplate.NotifyAssemblyForm546)
        Else
            'собираем док - Уведомление или заседание выборы АУ
            If (assemblyAdapter.IsAbsentee) Then
                ' For absentee meetings the template depends only on person versus company, not on
                ' the procedure type.
                If (DBCommon.ProcedureForPhysical(procedureOrigId)) Then
                    docGuid = DBCommon.GetGuid(DBCommon.NotifyAssemblyTemplate.NotifyAssemblyMeetingForPerson)
                Else
                    docGuid = DBCommon.GetGuid(DBCommon.NotifyAssemblyTemplate.NotifyAssemblyMeetingForCompany)
                End If

            Else
                Select Case procedureOrigId
                    Case DBCommon.GetGuid(DBCommon.ManagerProcedureType.Observation),
                         DBCommon.GetGuid(DBCommon.ManagerProcedureType.ObservationNew)
                        docGuid = DBCommon.GetGuid(DBCommon.NotifyAssemblyTemplate.NotifyAssemblySupervision)


                    Case DBCommon.GetGuid(DBCommon.ManagerProcedureType.CompetitiveProceedings),
                         DBCommon.GetGuid(DBCommon.ManagerProcedureType.CompetitiveProceedingsNew)
                        docGuid = DBCommon.GetGuid(DBCommon.NotifyAssemblyTemplate.NotifyAssemblyBankrupct)

                    Case DBCommon.GetGuid(DBCommon.ManagerProcedureType.AbsentDebtor),
                         DBCommon.GetGuid(DBCommon.ManagerProcedureType.AbsentDebtorNew)
                        docGuid = DBCommon.GetGuid(DBCommon.NotifyAssemblyTemplate.NotifyAssemblyRealization)

                    Case DBCommon.GetGuid(DBCommon.ManagerProcedureType.ExternalManagement),
                         DBCommon.GetGuid(DBCommon.ManagerProcedureType.ExternalManagementNew)
                        docGuid = DBCommon.GetGuid(DBCommon.NotifyAssemblyTemplate.NotifyAssemblyExternal)

                    Case DBCommon.GetGuid(DBCommon.ManagerProcedureType.PropertyRealization)
                        docGuid = DBCommon.GetGuid(DBCommon.NotifyAssemblyTemplate.NotifyAssemblyGlobalRule)

                    Case DBCommon.GetGuid(DBCommon.ManagerProcedureType.DebtRestructuring)
                        docGuid = DBCommon.GetGuid(DBCommon.NotifyAssemblyTemplate.NotifyAssemblyReorganization)
                    ' DeceasedDebtor falls to the same reorganization template as
                    ' DebtRestructuring.
                    Case DBCommon.GetGuid(DBCommon.ManagerProcedureType.DeceasedDebtor)
                        docGuid = DBCommon.GetGuid(DBCommon.NotifyAssemblyTemplate.NotifyAssemblyReorganization)
                End Select

                ' Statistics are sent only on this non-absentee path and after the Select, so they
                ' are sent even when no procedure case matched and no document will open.
                DirectCast(AMABaseController.Instance, MainController).DoSendStatisticToDatamart(Interop.Datamart.DMStatisticSections.GenerateCreditorMeetingsNotificationInMsWord, Nothing)
            End If
        End If

        ' Every exception in this block, including an empty ActionDocument or DocumentGroupValues
        ' table that makes the (0) index throw, ends in the same "template not found" alert.
        Try
            If docGuid <> Guid.Empty Then
                actionGuid = BO.ActionDocumentBO.GetByDocumentAndProcedure(AMAState.ProcedureID, docGuid).ActionDocument(0).action_id
                Dim row = BO.DocumentGroupValuesBO.GetByDocumentIdAndActionID(docGuid, actionGuid).DocumentGroupValues(0)

                ' When the stored current assembly date differs from the cached assembly's date,
                ' both the date and the assembly id for this type are saved before the form opens,
                ' so the stored current assembly matches the one being edited.
                If GetCurrentAssemblyDate(Me.AssemblyType) <> assemblyAdapter.AssemblyDate Then
                    BO.ManagerProcedureBO.SetCurrentAssemblyDate(CreditorClaims.WorkspaceState.CurrentManagerId, AMAState.ProcedureID, AMAState.DebtorID, assemblyAdapter.AssemblyDate, False)
                    BO.ManagerProcedureBO.SetCurrentAssemblyIdByType(CreditorClaims.WorkspaceState.CurrentManagerId, AMAState.ProcedureID, AMAState.DebtorID, assemblyAdapter.AssemblyID, Me.AssemblyType)
                End If

                Dim document = New ActionEditForm(AMAState.ManProcId, row.action_id, row.document_id, CType(View, Form), True, Nothing, AddressOf AfterFoprmClosedHandler, "")
                ' Set just before ShowDialog so the package mode is in effect while the form runs;
                ' nothing here sets it back afterwards.
                If isPackage Then
                    Settings.Instance.ASomeContactInPackage = True
                End If
                document.ShowDialog(CType(View, Form))
            End If
        Catch ex As System.Exception
            Alert.Error("Не найден шаблон документа", ex, Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' The document form's completion callback: the members sent with the document become its
    ''' meeting participants ("uchsobr"), group by group.
    ''' </summary>
    Private Sub AfterFoprmClosedHandler(form As ActionEditForm)
        ' Members are regrouped by TypeName before flattening: e.g. [A(type X), B(type Y), C(type
        ' X)] becomes ids [A, C, B], groups ordered by the first appearance of each type and
        ' members keeping their order within a group.
        Dim members = Newtonsoft.Json.JsonConvert.DeserializeObject(Of PrintMemberInfo())(_sentPrintMembersJson)
        Dim ids As List(Of Guid) = members.GroupBy(Function(x) x.TypeName).SelectMany(Function(g) g.Select(Function(x) x.Id)).ToList()
        form.ShowIdListDialog("uchsobr", ids, 0)
    End Sub

    ''' <summary>
    ''' Creates the folder when it is missing, so callers get a path that exists on disk.
    ''' </summary>
    Public Function CurrentFilesPath() As String
        Dim path As String = GARTARO.Data.CS.AttachedFile.AttachedFileHelper.GetCurrentFilesPath(AMAState.ManProcId, Me.AssemblyType)
        If (Not Directory.Exists(path)) Then
            Directory.CreateDirectory(path)
        End If
        Return IIf(String.IsNullOrEmpty(path), String.Empty, path)
    End Function

    ''' <summary>
    ''' Starts the dialog at Settings.Instance.AFMRoot when that folder exists; returns String.Empty
    ''' on cancel or an empty selection, otherwise the chosen path.
    ''' </summary>
    Public Function BrowseForFolder(folderPath As String) As String
        Dim selectedPath = String.Empty
        Dim fbd = New FolderBrowserDialog()

        If Directory.Exists(Settings.Instance.AFMRoot) Then
            fbd.SelectedPath = Settings.Instance.AFMRoot
        End If
        Dim result = fbd.ShowDialog()

        If result = Windows.Forms.DialogResult.OK AndAlso Not String.IsNullOrEmpty(fbd.SelectedPath) Then
            selectedPath = fbd.SelectedPath
        End If
        Return selectedPath
    End Function

    ''' <summary>
    ''' An empty path counts as acceptable; in VB string comparison Nothing also equals
    ''' String.Empty, so Nothing returns True as well.
    ''' </summary>
    Public Function IsEmptyOrExistingFolder(folderPath As String) As Boolean
        If folderPath = String.Empty Then
            Return True
        End If
        Return Directory.Exists(folderPath)
    End Function

    Public Sub OpenFolder(folderPath As String)
        ' Hands the path to the shell, which opens the folder in a file-browser window.
        Process.Start(folderPath)
    End Sub

    ''' <summary>
    ''' Returns True only when the user confirms and the folder exists after the attempt. A failed
    ''' create is shown to the user and logged with the path, then the existence check makes the
    ''' result False.
    ''' </summary>
    Public Function CreateFolderIfConfirmed(folderPath As String) As Boolean
        If Alert.OkCancel(Nothing, $"Папки с названием {Path.GetFileName(folderPath)} не существует. Создать и продолжить?") Then
            Try
                Directory.CreateDirectory(folderPath)
            Catch ex As Exception
                Dim errorMessage = $"Не удалось создать путь {folderPath}"
                Alert.ErrorMessage(Nothing, ex)
                _logger.Error(errorMessage, ex)
            End Try
            Return Directory.Exists(folderPath)
        End If
        Return False
    End Function

    ''' <summary>
    ''' Counts files directly in folderPath (no subfolders) whose full path contains fileNamePart,
    ''' case-sensitively. The match is on the whole path, so a part that also occurs in the folder
    ''' name, e.g. "docs" in C:\docs, counts every file. The count is returned as text.
    ''' </summary>
    Private Function CountMatchingFiles(ByRef folderPath As String, ByRef fileNamePart As String) As String
        Dim files = New List(Of String) From {}
        Dim filePath() = Directory.GetFiles(folderPath)
        For i = 0 To filePath.Length - 1
            If filePath(i).Contains(fileNamePart) Then
                files.Add(filePath(i))
            End If
        Next
        Return files.Count.ToString()
    End Function

    ''' <summary>
    ''' Builds one envelope per member and opens a print preview, even when the list comes out
    ''' empty. Representatives and contacts are re-read from the database by id and skipped when not
    ''' found. Committee members are addressed with the name and address carried in the JSON itself.
    ''' </summary>
    Public Sub PrintEnvelopes(printMembersJson As String)
        Dim myListToPrintEnv As List(Of GALRIRIX.PrintEnvelope.Data) = Nothing

        Dim listPrint = Newtonsoft.Json.JsonConvert.DeserializeObject(Of PrintMemberInfo())(printMembersJson)
        ' Groups are keyed by the exact TypeName text. Any value other than the two literals
        ' below is read as a contact ID.
        Dim groupedList = listPrint.GroupBy(Function(x) x.TypeName)

        If (groupedList IsNot Nothing) Then
            ' The sender is the debtor's short name when EnvelopeFrom is either short-name option,
            ' and the full name for every other value.
            Dim fromWho = IIf(Settings.Instance.EnvelopeFrom = Settings.EnvelopeFromEnum.DebtorShortName OrElse Settings.Instance.EnvelopeFrom = Settings.EnvelopeFromEnum.DebtorShortNameWoINNAndOGRN, AMAState.DebtorShortName, AMAState.DebtorName).ToString()
            myListToPrintEnv = New List(Of GALRIRIX.PrintEnvelope.Data)()

            For Each g In groupedList
                Select Case g.Key
                    Case "представитель"
                        For Each representativeId In g.[Select](Function(y) y.Id)
                            Dim representativeRow = BO.AssemblyRepresentativeBO.GetByID(representativeId).AssemblyRepresentative.FirstOrDefault()
                            If (representativeRow IsNot Nothing) Then
                                myListToPrintEnv.Add(EnvelopeBuilder.CreateRepresentativeEnvelope(CreditorClaims.WorkspaceState.CurrentManagerId, AMAState.ProcedureID, fromWho, representativeRow, AddressKind.DefaultAddress, AMAState.DebtorID))
                            End If
                        Next

                    Case "Комитет кредиторов"
                        For Each member In g
                            myListToPrintEnv.Add(EnvelopeBuilder.CreateAddresseeEnvelope(CreditorClaims.WorkspaceState.CurrentManagerId, AMAState.ProcedureID, fromWho, member.FullName, member.Address, AddressKind.DefaultAddress, AMAState.DebtorID))
                        Next
                    Case Else
                        For Each id In g.[Select](Function(y) y.Id)
                            Dim workerRow = BO.ContactBO.GetById(id, Nothing, Nothing).Contact.FirstOrDefault()
                            If (workerRow IsNot Nothing) Then
                                myListToPrintEnv.Add(EnvelopeBuilder.CreateContactEnvelope(CreditorClaims.WorkspaceState.CurrentManagerId, AMAState.ProcedureID, fromWho, workerRow, AddressKind.DefaultAddress, AMAState.DebtorID))
                            End If
                        Next
                End Select
            Next
            GALRIRIX.PrintEnvelopeAPI.PrintEnvelope.ShowPrintPreview(AMAState.MainForm, myListToPrintEnv.ToArray())
        End If
    End Sub

    ''' <summary>
    ''' Returns Nothing and saves nothing when the user closes the form without a result. Otherwise
    ''' the model is copied into the existing demand row, or into a new one, and the whole cached
    ''' demand dataset is written.
    ''' </summary>
    Public Function ShowEfrsbMessageForm() As GARTARO.AutomationEFRSB.Models.DataAboutMessageEfrsbModel
        Dim tAssemblyAdapter = CurrentState.AssemblySourceCache
        Dim row As EfrsbDemandDS.EfrsbDemandRow = GetEfrsbDemandRow()

        ' False selects the non-result flavour of the model; ShowResultEfrsbMessageForm passes
        ' True for the same call.
        Dim tempDataAboutMessageEfrsbModel As DataAboutMessageEfrsbModel = GetDataFromRowOrNew(row, tAssemblyAdapter.GetAssemblyRow, False)

        Dim pageMessage As New Approvals.EfrsbMessagePoster

        Dim tSetting As New FormDataAboutMessageEfrsbSetting()

        ' After the workspace's support end date has passed, the button that searches by message
        ' number is hidden.
        If CreditorClaims.WorkspaceState.MaxSupportDate < DateTime.Now Then
            tSetting.HideFindByMessageNumberBtn = True
        End If
        Dim ResultDataAboutMessageEfrsbModel As DataAboutMessageEfrsbModel = OpenFormDataAboutMessageEfrsb(tempDataAboutMessageEfrsbModel, pageMessage, tSetting, AMAState.MainForm)

        If ResultDataAboutMessageEfrsbModel Is Nothing Then Return Nothing

        If row Is Nothing Then
            row = tAssemblyAdapter.CacheEfrsbDemandDS.EfrsbDemand.NewEfrsbDemandRow
            SetDataInRowFromDataEfrsbModel(row, ResultDataAboutMessageEfrsbModel)
            ' id and item_id are set after the model is copied, so these are the values left in
            ' the new row; item_id ties it to the current assembly.
            row.id = Guid.NewGuid()
            row.item_id = tAssemblyAdapter.AssemblyID
            tAssemblyAdapter.CacheEfrsbDemandDS.EfrsbDemand.AddEfrsbDemandRow(row)
        Else

            SetDataInRowFromDataEfrsbModel(row, ResultDataAboutMessageEfrsbModel)
        End If

        SaveEfrsbDemands()


        Return ResultDataAboutMessageEfrsbModel
    End Function
    ''' <summary>
    ''' Writes every pending change in the cached demand dataset using the shared global connection,
    ''' not just the row edited last.
    ''' </summary>
    Public Sub SaveEfrsbDemands()


        EfrsbDemandController.UpdateAll(CurrentState.AssemblySourceCache.CacheEfrsbDemandDS, DB.g_Connection, Nothing)


    End Sub

    ''' <summary>
    ''' Reads the cached assembly's demand row; Nothing means no message data has been saved yet,
    ''' which ShowEfrsbMessageForm and GetEfrsbDataLinkText treat as "create new".
    ''' </summary>
    Public Function GetEfrsbDemandRow() As EfrsbDemandDS.EfrsbDemandRow

        Return CurrentState.AssemblySourceCache.GetEfrsbDemandRow
    End Function
    ''' <summary>
    ''' With no saved demand row, the link text comes from the assembly row itself, using the same
    ''' False flag as ShowEfrsbMessageForm.
    ''' </summary>
    Public Function GetEfrsbDataLinkText() As String
        Dim row As EfrsbDemandDS.EfrsbDemandRow = GetEfrsbDemandRow()
        Dim text As String
        If row Is Nothing Then

            text = DataAboutMessageEfrsbController.GetAssemblyEfrsbDataLinkText(CurrentState.AssemblySourceCache.GetAssemblyRow, False)
        Else
            text = DataAboutMessageEfrsbController.GetEfrsbDataLinkText(row)
        End If

        Return text
    End Function
    ''' <summary>
    ''' Only the committee case has its own wording (committee sitting); Workers and every other
    ''' type share the general meeting text.
    ''' </summary>
    Private Shared Sub ShowEfrsbStatusWarning(tAssemblyType As OBVEVO.Data.BO.AssemblyType, Optional owner As System.Windows.Forms.IWin32Window = Nothing)
        Dim message As String
        Select Case tAssemblyType
            Case OBVEVO.Data.BO.AssemblyType.Committee

                message = $"Для подачи данного сообщения на ЕФРСБ необходимо, чтобы текущее заседание комитета кредиторов имело статуc {Chr(34)}Проведено{Chr(34)} или {Chr(34)}Не состоялось{Chr(34)}"

            Case OBVEVO.Data.BO.AssemblyType.Workers

                message = $"Для подачи данного сообщения на ЕФРСБ необходимо, чтобы текущее собрание имело статуc {Chr(34)}Проведено{Chr(34)} или {Chr(34)}Не состоялось{Chr(34)}"

            Case Else

        message = $"Для подачи данного сообщения на ЕФРСБ необходимо, чтобы текущее собрание имело статуc {Chr(34)}Проведено{Chr(34)} или {Chr(34)}Не состоялось{Chr(34)}"

        End Select
        Alert.Info(owner, message)
    End Sub
    ''' <summary>
    ''' Same load-edit-save flow as ShowEfrsbMessageForm, but on the result dataset and only once
    ''' the meeting status allows it.
    ''' </summary>
    Public Function ShowResultEfrsbMessageForm() As GARTARO.AutomationEFRSB.Models.DataAboutMessageEfrsbModel
        Dim tAssemblyAdapter = CurrentState.AssemblySourceCache

        ' Absentee committee sittings skip the status check. Every other assembly must be Done or
        ' Incomplete, e.g. a workers' meeting with both False gets the warning and Nothing is
        ' returned.
        If tAssemblyAdapter.Type <> OBVEVO.Data.BO.AssemblyType.Committee OrElse Not tAssemblyAdapter.IsAbsentee Then
            If Not tAssemblyAdapter.Done And Not tAssemblyAdapter.Incomplete Then
                ShowEfrsbStatusWarning(tAssemblyAdapter.Type, AMAState.MainForm)
                Return Nothing
            End If


        End If

        Dim row As EfrsbDemandDS.EfrsbDemandRow = GetResultEfrsbDemandRow()

        ' True requests the result flavour of the model built from the assembly row when no result
        ' row exists yet.
        Dim tempDataAboutMessageEfrsbModel As DataAboutMessageEfrsbModel = GetDataFromRowOrNew(row, tAssemblyAdapter.GetAssemblyRow, True)

        Dim pageMessage As New Approvals.EfrsbMessagePoster

        Dim tSetting As New FormDataAboutMessageEfrsbSetting()

        If CreditorClaims.WorkspaceState.MaxSupportDate < DateTime.Now Then
            tSetting.HideFindByMessageNumberBtn = True
        End If

        Dim ResultDataAboutMessageEfrsbModel As DataAboutMessageEfrsbModel = OpenFormDataAboutMessageEfrsb(tempDataAboutMessageEfrsbModel, pageMessage, tSetting, AMAState.MainForm)

        If ResultDataAboutMessageEfrsbModel Is Nothing Then Return Nothing

        If row Is Nothing Then
            row = tAssemblyAdapter.CacheResultEfrsbDemandDS.EfrsbDemand.NewEfrsbDemandRow
            SetDataInRowFromDataEfrsbModel(row, ResultDataAboutMessageEfrsbModel)
            row.id = Guid.NewGuid()
            row.item_id = tAssemblyAdapter.AssemblyID
            tAssemblyAdapter.CacheResultEfrsbDemandDS.EfrsbDemand.AddEfrsbDemandRow(row)
        Else

            SetDataInRowFromDataEfrsbModel(row, ResultDataAboutMessageEfrsbModel)
        End If

        SaveResultEfrsbDemands()

        Return ResultDataAboutMessageEfrsbModel
    End Function
    ''' <summary>
    ''' Same as SaveEfrsbDemands, but for the separate result dataset, so saving one set never
    ''' writes the other.
    ''' </summary>
    Public Sub SaveResultEfrsbDemands()


        EfrsbDemandController.UpdateAll(CurrentState.AssemblySourceCache.CacheResultEfrsbDemandDS, DB.g_Connection, Nothing)


    End Sub
    ''' <summary>
    ''' Result counterpart of GetEfrsbDemandRow; Nothing makes ShowResultEfrsbMessageForm add a new
    ''' row to CacheResultEfrsbDemandDS.
    ''' </summary>
    Public Function GetResultEfrsbDemandRow() As EfrsbDemandDS.EfrsbDemandRow

        Return CurrentState.AssemblySourceCache.GetResultEfrsbDemandRow
    End Function
End Class
End Namespace
