' Runs the interactive registration of one court procedure for a manager through a chain of modal
' forms, and returns a TempRecordsContainer whose IsRegisterFinished flag tells the caller whether
' a procedure was saved. RunRegistration loops through three stages: a procedure is chosen from a
' list or entered by hand, an optional data exchange fills a temporary procedure record, and the
' create form then decides whether to save, cancel or go back. Temporary records made by
' CreateTempProcedure are removed through DeleteTempProcedure on the cancel, back and error paths.
' After a save, the procedure's file-storage folder is moved or merged if its path changed, and
' statistics, the license server and a notifier are updated.
Imports System.IO
Imports OBVEVO.Common
Imports OBVEVO.Common.CS
Imports OBVEVO.Data
Imports OBVEVO.Data.BO
Imports OBVEVO.Domain.Procedures
Imports OBVEVO.UIBase
Imports GARTARO.Data.CS.ProcedureRegister
Imports GARTARO.Data.CS.ProcedureRegister.Model
Imports GARTARO.Domain
Imports GARTARO.AutomationEFRSB.Controllers

Namespace CreditorClaims
Public Class ProcedureRegistrar

    ''' <summary>
    ''' Shared, so both the instance methods and the shared LogDebtorRegInfo helpers write to the
    ''' same log.
    ''' </summary>
    Private Shared logger As log4net.ILog = log4net.LogManager.GetLogger(GetType(ProcedureRegistrar))
    ''' <summary>
    ''' Manager whose procedures are registered. It goes to the warning form and the INN check, is
    ''' copied into each fresh CourtProcedureInfo, and is the repository user for deletes and
    ''' exchange-settings updates.
    ''' </summary>
    Private ReadOnly mUserProfileId As Guid
    Private ReadOnly _destinationId As Guid

    ''' <summary>
    ''' Only stores the ids. No form or database work happens until RunRegistration is called.
    ''' </summary>
    Public Sub New(managerId As Guid, destinationId As Guid)
        mUserProfileId = managerId
        _destinationId = destinationId
    End Sub

    ''' <summary>
    ''' Resolved through the application controller singleton on each read. Its MainForm is the
    ''' owner window for the modal forms and alerts here.
    ''' </summary>
    Private ReadOnly Property AMAState() As WorkspaceState
        Get
            Return CType(AMABaseController.Instance, MainController).AMAState
        End Get
    End Property

    ''' <summary>
    ''' The report keeps IsRegisterFinished False whenever the user closes a form without going on
    ''' or an error is caught. Only the RegisterProcedure branch fills the ids and sets the flag to
    ''' True.
    ''' </summary>
    Public Function RunRegistration() As TempRecordsContainer
        ' Starts as None so the loop runs at least once. The loop ends as soon as the create form
        ' returns a value other than None or BackToSelectProcedure.
        Dim rar As ProcedureNavigation = ProcedureNavigation.None
        Dim cpi As CourtProcedureInfo = Nothing
        Dim report As New TempRecordsContainer
        report.IsRegisterFinished = False
        Dim hasTempRecords As Boolean = False
        ' Set when the user chose to go on from the manager warning form. Each later pass then
        ' skips the selection list and goes straight to the standard create form.
        Dim withManagerDetails As Boolean = False
        Dim debtorSName As String = Nothing

        If NeedsManagerDetails() Then
            LogDebtorRegInfo(debtorSName, "Открылась форма ввода недостающих данных управляющего")

            Dim frm As New ManagerInnWarningForm(mUserProfileId)
            ' Closing the warning form without OK aborts the whole registration. OK without
            ' ProceedRequested falls through to the normal selection list.
            If frm.ShowDialog(AMAState.MainForm) = DialogResult.OK Then
                If frm.ProceedRequested Then
                    withManagerDetails = True
                    LogDebtorRegInfo(debtorSName, "Ввод недостающих данных управляющего пропущен, будет открыта форма регистрации процедуры из PDF")
                End If
            Else
                LogDebtorRegInfo(debtorSName, "Форма ввода недостающих данных управляющего закрыта на крестик - регистрация процедур отменяется.")
                Return report
            End If
        End If
        Try

            While rar = ProcedureNavigation.None OrElse rar = ProcedureNavigation.BackToSelectProcedure
                If Not String.IsNullOrEmpty(debtorSName) Then
                    debtorSName = Nothing
                End If
                ' A fresh object each pass, so ids and data from an earlier attempt are not
                ' reused. Only ManagerId is carried over.
                cpi = New CourtProcedureInfo
                cpi.ManagerId = mUserProfileId
                ' Tracks whether cpi currently points at temporary records that must be deleted on
                ' cancel, back or error.
                hasTempRecords = False
                ' This pair is passed to ShowProcedureForm as canRegWith and canReadFromPdf, and
                ' each branch below sets its own pair. For example, a skipped exchange gives
                ' True/True, and an exchange that loaded court documents gives False/False.
                Dim nextStageRegisterWith As Boolean = True
                Dim nextStageDirection As Boolean = False
                Dim regFromEmpty As RegistrationChoice = RegistrationChoice.None

                If Not withManagerDetails Then
                    LogDebtorRegInfo(debtorSName, "Открывается форма выбора процедуры из списка")
                    regFromEmpty = ShowSelectProcedureForm(cpi)
                Else
                    regFromEmpty = RegistrationChoice.RegisterWithStandartForm
                End If

                ' ProcedureSelected has no case here. It falls through to the exchange block
                ' below.
                Select Case regFromEmpty
                    Case RegistrationChoice.RegisterWithStandartForm 'Кнопка "Зарегистрировать процедуру, которой нет в списке"
                        LogDebtorRegInfo(debtorSName, "Нажали на кнопку ""Зарегистрировать процедуру, которой нет в списке"" - будет открыта форма регистрации процедуры из PDF")
                        nextStageRegisterWith = True
                        nextStageDirection = False
                    Case RegistrationChoice.None, RegistrationChoice.Cancel
                        LogDebtorRegInfo(debtorSName, "Форма выбора процедуры из списка закрыта на крестик - регистрация процедур отменяется.")
                        Return report
                End Select

                Dim resultExchange As ProcedureStepResult = ProcedureStepResult.None

                Dim getJudgeNameFunc As Func(Of String, String) = Nothing
                Dim getJudgeNameasyncResult As IAsyncResult = Nothing
                If regFromEmpty = RegistrationChoice.ProcedureSelected Then
                    ' The judge-name lookup starts in the background through the delegate's
                    ' BeginInvoke, so it overlaps with the exchange form. Its result is collected
                    ' just before the create form opens.
                    If Settings.Instance.ARegisterFromGaltenor Then
                        getJudgeNameFunc = New Func(Of String, String)(AddressOf GetJudgeName)
                        getJudgeNameasyncResult = getJudgeNameFunc.BeginInvoke(cpi.OrderNumber, Nothing, Nothing)
                    End If

                    debtorSName = cpi.Debtor.ShortName
                    LogDebtorRegInfo(debtorSName, "Выбрана процедура ""{0}""", cpi.Debtor.ShortName)

                    Dim tCfg As New GARTARO.Domain.DataExchangeSettingsExtended

                    ' Trial hosts get SkipExchange directly, with no exchange form.
                    If Not Launcher.Host.IsTrial Then
                        LogDebtorRegInfo(debtorSName, "Открывается форма настроек обмена данных по регистрируемой процедуре")
                        resultExchange = ShowExchangeForm(cpi, tCfg)
                    Else
                        LogDebtorRegInfo(debtorSName, "Форма настроек обмена данных не будет открыта, т.к. обмен данных недоступен в триальной версии программы")
                        resultExchange = ProcedureStepResult.SkipExchange
                    End If

                    ' None means the exchange form was closed without OK. No temporary records
                    ' exist yet at this point, so there is nothing to clean up.
                    If resultExchange = ProcedureStepResult.None And regFromEmpty = RegistrationChoice.ProcedureSelected Then
                        LogDebtorRegInfo(debtorSName, "Форма настроек обмена данных закрыта на крестик - регистрация процедур отменяется.")
                        Exit While
                    End If

                    Select Case resultExchange

                        Case ProcedureStepResult.StartProcedureRegister
                            nextStageRegisterWith = False
                            nextStageDirection = False
                            ' The order matters. CreateTempProcedure writes cpi.ManProcId and
                            ' Debtor.Id, which UpdateExhangeSettings and ExchangeDataAndGetResult
                            ' then read.
                            CreateTempProcedure(cpi)
                            ' Set only after creation returns. CreateTempProcedure removes its own
                            ' records before rethrowing, so the outer catch does not delete them a
                            ' second time.
                            hasTempRecords = True
                            UpdateExhangeSettings(tCfg, cpi)
                            LogDebtorRegInfo(debtorSName, "Начало обмена данных.")
                            Dim fe As Boolean = ExchangeDataAndGetResult(cpi, tCfg)
                            LogDebtorRegInfo(debtorSName, "Завершение обмена данных.")

                            Dim cec As Integer = 0
                            If fe Then  'Успешное завершение обмена
                                ' The court document count is queried only after a successful
                                ' exchange. It decides whether the temporary procedure is worth
                                ' keeping.
                                cec = CourtDocumentsBO.GetCountByManprocId(cpi.ManProcId)
                                If cec = 0 Then
                                    LogDebtorRegInfo(debtorSName, "Обмен данных завершился без ошибок, но судебные акты не были загружены. Временная процедура будет удалена.")
                                End If
                            Else
                                LogDebtorRegInfo(debtorSName, "Обмен данных завершился ошибкой или был отменён.")
                            End If

                            If Not Settings.Instance.SkipDeleteTempProcedureDataOnRegistration Then
                                ' The condition reduces to "delete unless the exchange succeeded
                                ' and stored at least one court document". Examples: fe True with
                                ' cec 3 keeps the records; fe True with cec 0 deletes them; fe
                                ' False deletes them. With
                                ' SkipDeleteTempProcedureDataOnRegistration on, the records are
                                ' kept in every case.
                                If (fe AndAlso cec = 0) OrElse Not fe Then '0 загружены судебные акты или не успешное завершение обмена - удаляем временные данные
                                    nextStageRegisterWith = False
                                    nextStageDirection = True
                                    DeleteTempProcedure(cpi)
                                    hasTempRecords = False
                                    ' Clearing the ids makes SaveProcedure register a new
                                    ' procedure instead of updating the deleted one. It also makes
                                    ' the later cleanup guards skip this procedure.
                                    cpi.ManProcId = Guid.Empty
                                    cpi.Debtor.Id = Guid.Empty
                                End If
                            End If

                        Case ProcedureStepResult.SkipExchange
                            LogDebtorRegInfo(debtorSName, "Обмен данных пропущен, будет открыта форма регистрации процедуры из PDF.")
                            nextStageRegisterWith = True
                            nextStageDirection = True
                        Case ProcedureStepResult.BackToSelectProcedure
                            LogDebtorRegInfo(debtorSName, "Возврат к списку процедур на регистрацию.")
                            ' Continue While re-tests the condition with rar unchanged, which here
                            ' is None or BackToSelectProcedure. The loop therefore restarts with a
                            ' new cpi.
                            Continue While
                    End Select

                End If

                LogDebtorRegInfo(debtorSName, "Начало открытия формы сохранения данных по процедуре")

                ' The judge name is taken only if the background lookup has already finished.
                ' Otherwise the create form opens without waiting, and JudgeName keeps whatever
                ' the selected procedure held.
                If regFromEmpty = RegistrationChoice.ProcedureSelected AndAlso getJudgeNameFunc IsNot Nothing AndAlso getJudgeNameasyncResult IsNot Nothing AndAlso getJudgeNameasyncResult.IsCompleted Then
                    Dim fio As String = getJudgeNameFunc.EndInvoke(getJudgeNameasyncResult)

                    If Not String.IsNullOrEmpty(fio) Then
                        cpi.JudgeName = fio
                    End If
                End If

                ' ShowProcedureForm may replace cpi with the form's edited instance on OK.
                rar = ShowProcedureForm(cpi, nextStageRegisterWith, nextStageDirection)

                ' Any other value, such as None, leaves the loop condition true and starts another
                ' pass.
                Select Case rar
                    Case ProcedureNavigation.Cancel
                        LogDebtorRegInfo(debtorSName, "Форма сохранения данных по процедуре закрыта - регистрация процедуры отменена.")
                        ' Both checks skip records that were already removed and cleared after a
                        ' failed exchange.
                        If hasTempRecords AndAlso cpi.ManProcId <> Guid.Empty Then
                            DeleteTempProcedure(cpi)
                        End If
                        Exit While
                    Case ProcedureNavigation.BackToSelectProcedure
                        LogDebtorRegInfo(debtorSName, "Форма сохранения данных по процедуре закрыта - возврат к выбору процедуры из списка.")
                        If hasTempRecords AndAlso cpi.ManProcId <> Guid.Empty Then
                            DeleteTempProcedure(cpi)
                        End If
                    Case ProcedureNavigation.RegisterProcedure
                        ' debtorSName is still empty on the standard-form path, so the name is
                        ' taken from what the user entered.
                        If String.IsNullOrEmpty(debtorSName) Then
                            debtorSName = cpi.Debtor.ShortName
                        End If

                        LogDebtorRegInfo(debtorSName, "Форма сохранения данных по процедуре закрыта - данные по процедуре будут сохранены.")
                        Dim avl As String = String.Empty
                        ' avl holds the folder path before saving. It is read only when cpi
                        ' already points at a procedure record.
                        If cpi.ManProcId <> Guid.Empty Then
                            avl = FileStorageBO.GetProcedureFolderPath(cpi.ManProcId)
                        End If
                        SaveProcedure(cpi)
                        ' Comparing the path before and after SaveProcedure detects that saving
                        ' placed the procedure under a different folder. The old folder's content
                        ' is then moved or merged into the new one.
                        If Not String.IsNullOrEmpty(avl) Then
                            Dim s1 = FileStorageBO.GetProcedureFolderPath(cpi.ManProcId)
                            If s1 <> avl Then
                                HandleProcedureFolderMove(avl, s1)
                            End If
                        End If

                        report.ManProcId = cpi.ManProcId
                        report.ManagerId = cpi.ManagerId
                        report.DebtorId = cpi.Debtor.Id
                        report.IsRegisterFinished = True
                        ' User-defined procedure types send one extra statistic in addition to
                        ' those sent inside SaveProcedure.
                        If DBCommon.IsUserProcedureType(cpi.ProcedureType) Then
                            SendStatisticToManDM(cpi, Interop.Datamart.DMStatisticSections.RegisteringCustomProcedure)
                        End If
                End Select
            End While

        Catch ex As Exception
            ' The handler cleans up, shows an alert, and swallows the exception. The report is
            ' returned as it stands.
            If hasTempRecords AndAlso cpi.ManProcId <> Guid.Empty Then
                DeleteTempProcedure(cpi)
            End If
            Alert.Error("Произошла ошибка в ходе регистрации процедуры, причина: " & ex.Message, ex)
        End Try
        Return report

    End Function

    ''' <summary>
    ''' ByRef lets a selected procedure replace the caller's cpi. For any other choice the caller's
    ''' object stays in place.
    ''' </summary>
    Private Function ShowSelectProcedureForm(ByRef cpi As CourtProcedureInfo) As RegistrationChoice
        Dim frm As New ProcedureSelectionForm(cpi.ManagerId)
        Using frm
            Dim dlr As DialogResult = frm.ShowDialog(AMAState.MainForm)

            If dlr = DialogResult.OK Then
                If frm.Result = RegistrationChoice.ProcedureSelected Then
                    cpi = frm.SelectedProcedureInfo
                End If
                ' Returned for every OK result, including RegisterWithStandartForm, not only
                ' ProcedureSelected.
                Return frm.Result
            Else
                ' Any non-OK dialog result, including closing the window, maps to Cancel.
                ' RunRegistration treats Cancel as an abort.
                Return RegistrationChoice.Cancel
            End If
        End Using
    End Function

    ''' <summary>
    ''' tCfg is replaced only when the user starts registration with exchange. Otherwise the caller
    ''' keeps its default settings instance.
    ''' </summary>
    Private Function ShowExchangeForm(ByVal cpi As CourtProcedureInfo, ByRef tCfg As DataExchangeSettingsExtended) As ProcedureStepResult
        Dim exchangeForm As New ProcedureExchangeForm(cpi.ManagerId, cpi.OrderNumber)
        Using exchangeForm
            Dim dlr As DialogResult = exchangeForm.ShowDialog(AMAState.MainForm)

            If dlr = DialogResult.OK Then
                Dim dc1 As ProcedureStepResult = exchangeForm.ExchangeAction
                If dc1 = ProcedureStepResult.StartProcedureRegister Then
                    tCfg = exchangeForm.ExchangeSettings
                End If

                Return dc1
            Else
                ' None signals that the form was closed without OK, and RunRegistration aborts on
                ' it.
                Return ProcedureStepResult.None
            End If
        End Using
    End Function

    ''' <summary>
    ''' On OK the caller's cpi is replaced by the form's instance and the form's exit action is
    ''' returned. Any other dialog result becomes Cancel.
    ''' </summary>
    Private Function ShowProcedureForm(ByRef cpi As CourtProcedureInfo, canRegWith As Boolean, canReadFromPdf As Boolean) As ProcedureNavigation
        Dim frm As New ProcedureCreateForm(cpi, cpi.ManagerId, canRegWith, canReadFromPdf)
        Using frm
            Dim dlr As DialogResult = frm.ShowDialog(AMAState.MainForm)

            If dlr = DialogResult.OK Then
                cpi = frm.CourtProcInfo
                Dim dc2 = frm._exitAction
                Return dc2
            Else
                Return ProcedureNavigation.Cancel
            End If
        End Using

    End Function

    ''' <summary>
    ''' Works in three steps: create placeholder records, rebind them to this procedure's manager
    ''' and debtor, then write the debtor data. ByRef carries the new ids back to the caller.
    ''' </summary>
    Private Sub CreateTempProcedure(ByRef procedure As CourtProcedureInfo)
        Dim repo As New ProcedureRegisterBO(DB.g_Connection, procedure.ManagerId)
        Dim debtorName As String = procedure.Debtor.ShortName
        LogDebtorRegInfo(debtorName, "Начало создания временной процедуры")

        Dim info As TempRecordsContainer = repo.CreateTempRecords(procedure.ManagerId)

        LogDebtorRegInfo(debtorName, "Успешно создана временная процедура. Запись о процедуре сохранена в базе данных. ManprocID={0}", info.ManProcId)

        Try
            LogDebtorRegInfo(debtorName, "Начало редактирования идентификаторов АУ и должника, во временной процедуре.")
            info = repo.UpdateTempRecordsId(procedure, info)
            LogDebtorRegInfo(debtorName, "Успешно отредактированы идентификаторы АУ и должника, во временной процедуре.")

            ' Later cleanup, the exchange settings and SaveProcedure all rely on these two ids.
            procedure.Debtor.Id = info.DebtorId
            procedure.ManProcId = info.ManProcId

            LogDebtorRegInfo(debtorName, "Начало редактирования данных должника временной процедуры. ManprocID={0}", info.ManProcId)
            repo.UpdateDebtorProcedure(procedure)
            LogDebtorRegInfo(debtorName, "Успешно отредактированы данные должника временной процедуры. Должник переименован в ""{0}"". ManprocID={1}", debtorName, info.ManProcId)
        Catch ex As Exception
            LogDebtorRegInfo(debtorName, "Начало удаления записи о временной процедуре из базы данных, из-за ошибки. ManprocID={0}", info.ManProcId)
            repo.DeleteTempRecords(info)
            LogDebtorRegInfo(debtorName, "Успешно удалена запись о временной процедуре из базы данных. ManprocID={0}", info.ManProcId)
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Best effort, and never throws. A folder-delete failure is logged and the record deletion is
    ''' still attempted; any other failure is only logged, so callers carry on either way.
    ''' </summary>
    Private Sub DeleteTempProcedure(ByVal procedure As CourtProcedureInfo)

        Try
            Dim repo As New ProcedureRegisterBO(DB.g_Connection, mUserProfileId)
            ' The container is rebuilt from cpi's ids, so they must still be set. RunRegistration
            ' clears them only after this call returns.
            Dim ifo As New TempRecordsContainer
            ifo.DebtorId = procedure.Debtor.Id
            ifo.ManagerId = procedure.ManagerId
            ifo.ManProcId = procedure.ManProcId
            Dim debtorName As String = procedure.Debtor.ShortName
            Try
                LogDebtorRegInfo(debtorName, "Начало удаления папки временной процедуры из файлового хранилища. ManprocID={0}", ifo.ManProcId)
                repo.DeleteProcedureFolder(ifo.ManProcId)
                LogDebtorRegInfo(debtorName, "Успешно завершено удаление папки временной процедуры из файлового хранилища. ManprocID={0}", ifo.ManProcId)
            Catch ex As Exception
                logger.ErrorFormat("Произошла ошибка при удалении папки процедуры в файловом хранилище, должник: {0}, тип процедуры: {1}, ошибка: {2}", procedure.Debtor.FullName, procedure.ProcedureType, ex.Message)
            End Try
            LogDebtorRegInfo(debtorName, "Начало удаления записи о временной процедуре из базы данных. ManprocID={0}", ifo.ManProcId)
            repo.DeleteTempRecords(ifo)
            LogDebtorRegInfo(debtorName, "Успешно удалена запись о временной процедуре из базы данных. ManprocID={0}", ifo.ManProcId)
        Catch ex As Exception
            logger.Error("Произошла ошибка при удалении данных о временной процедуре")
        End Try
    End Sub

    ''' <summary>
    ''' Must run after CreateTempProcedure, because the model's ids come from cpi. The current
    ''' workspace user id is passed separately from the manager id.
    ''' </summary>
    Private Sub UpdateExhangeSettings(config As DataExchangeSettingsExtended, cpi As CourtProcedureInfo)
        Dim repository As New ProcedureRegisterBO(DB.g_Connection, mUserProfileId)
        Dim model As New TempRecordsContainer
        model.DebtorId = cpi.Debtor.Id
        model.ManagerId = cpi.ManagerId
        model.ManProcId = cpi.ManProcId
        repository.UpdateDataExchangeSettings(config, WorkspaceState.CurrentUser.Id, model)
    End Sub

    ''' <summary>
    ''' Copies the five user-chosen flags from config and forces the other options off for a manual
    ''' run on one procedure. It then shows DataTransferForm modally and blocks until it closes.
    ''' Returns True only for an OK result; any other result gives False.
    ''' </summary>
    Private Function ExchangeDataAndGetResult(ByRef cpi As CourtProcedureInfo, config As DataExchangeSettingsExtended) As Boolean
        Dim transferSettings As New OBVEVO.DataExchange.DataTransferSettings()

        transferSettings.GetCourtDates = config.GetCourtDates
        transferSettings.DownloadEfrsbMessage = config.DownloadEfrsbMessage
        transferSettings.ShouldSaveClaims = config.ShouldSaveClaims
        transferSettings.SkipClaimsWithoutContactData = config.SkipClaimsWithoutContactData
        transferSettings.SaveCourtDocs = config.SaveCourtDocs

        transferSettings.ManagerId = cpi.ManagerId
        transferSettings.UserId = WorkspaceState.CurrentUser.Id
        transferSettings.ProductEdition = WorkspaceState.ProductEdition
        transferSettings.IsAutomatic = False
        transferSettings.IsSendDebtorsDebt = False
        transferSettings.SendKmForBidding = False
        transferSettings.AddElrolorOutcomes = False
        transferSettings.AMAVersion = Settings.Instance.PRODUCT_VERSION_FULL
        transferSettings.ContentSyncPath = String.Empty
        transferSettings.DeleteContentAfterSync = False
        transferSettings.ShouldSyncWithGoogleCalendar = False
        transferSettings.AutomationEfrsbMessageInManagerProcedureProps = False
        transferSettings.AutomationEfrsbMessageInMeetingProps = False
        transferSettings.AutomationEfrsbMessageInManagerProcedureProps = False
        transferSettings.AutomationEfrsbMessageInMeetingProps = False
        transferSettings.ContractNumber = Launcher.Host.ContractNumber
        ' An empty token is sent when no license is loaded.
        transferSettings.Token = If(LicenseManager2.CurrentLicense IsNot Nothing, LicenseManager2.CurrentLicense.license_id, "")

        Dim model = New OBVEVO.DataExchange.DataTransferProcedureInfoShort()
        ' Example: GalteNorAccept True, with GetCourtDates and ShouldSaveClaims False but
        ' SaveCourtDocs True, gives True. If GalteNorAccept is False, or all three flags are
        ' False, the result is False.
        model.AllowCTB = config.GalteNorAccept AndAlso (config.GetCourtDates OrElse config.ShouldSaveClaims OrElse config.SaveCourtDocs)

        model.AllowSendRegistryToDatamart = config.DatamartAccept
        model.ManProcID = cpi.ManProcId

        Dim itemsToTransfer As New List(Of OBVEVO.DataExchange.DataTransferProcedureInfoShort)
        ' The list holds exactly one entry, the temporary procedure created just before.
        itemsToTransfer.Add(model)
        transferSettings.Procedures = itemsToTransfer

        Dim transferForm As New OBVEVO.DataExchange.DataTransferForm.DataTransferForm(transferSettings)

        transferForm.ShowDialog(AMAState.MainForm)

        Return transferForm.Result = OBVEVO.DataExchange.DataTransferResult.OK

    End Function

    ''' <summary>
    ''' Writes the procedure first, then runs the follow-up actions in order: demand row,
    ''' statistics, license server, debtor rewrite and module notification. ManProcId must be final
    ''' before those steps.
    ''' </summary>
    Private Sub SaveProcedure(ByRef cpi As CourtProcedureInfo)
        Dim repository As New ProcedureRegisterBO(DB.g_Connection, cpi.ManagerId)
        Dim ubft() As Guid = {
        DBCommon.GetGuid(DBCommon.ManagerProcedureType.PropertyRealization),
        DBCommon.GetGuid(DBCommon.ManagerProcedureType.DeceasedDebtor),
        DBCommon.GetGuid(DBCommon.ManagerProcedureType.DebtRestructuring)}

        ' True only for the three listed procedure types. Any other type sets False, overwriting
        ' the value that came from the form.
        cpi.Debtor.IsPhysical = ubft.Contains(cpi.ProcedureType)

        ' An empty ManProcId means there is no record yet, either from the standard-form path or
        ' after a failed exchange cleared it. Otherwise the existing temporary record is updated
        ' and kept.
        If cpi.ManProcId = Guid.Empty Then
            repository.RegisterNewProcedure(cpi, WorkspaceState.CurrentUser.Id, OBVEVO.Common.Common.g_IsEnterprise)
        Else
            repository.UpdateDebtorAndSaveProcedure(cpi, OBVEVO.Common.Common.g_IsEnterprise, WorkspaceState.CurrentUser.Id)
        End If

        EfrsbDemandController.TryAddNewRowInDB(cpi, DB.g_Connection, Nothing)

        ' Debt restructuring sends one statistic, plus a second one when the debtor is
        ' deregistered.
        If cpi.ProcedureType = DBCommon.GetGuid(DBCommon.ManagerProcedureType.DebtRestructuring) Then
            SendStatisticToManDM(cpi, Interop.Datamart.DMStatisticSections.sentKMFindBankrToManDMAlternative)
            If cpi.Debtor.Deregistred Then
                SendStatisticToManDM(cpi, Interop.Datamart.DMStatisticSections.sentKMFindDeRegBankrToManDM)
            End If
        End If

        If cpi.BeginFoundationType = OBVEVO.Domain.ManagerProcedure.DocumentOnInproductionProcedure.Definition Then
            SendStatisticToManDM(cpi, Interop.Datamart.DMStatisticSections.sentKMRegisterProcedureAbstructPerson)
        End If

        LogDebtorRegInfo(cpi.Debtor.ShortName, "Процедура зарегистрирована и сохранена в базе данных.")
        LicenseManager.SaveProcedureToServer(cpi.ManagerId, cpi.ManProcId)

        ' Outside enterprise mode, each debtor row of the procedure is marked modified and saved
        ' back. This makes Update write every row even though none was edited here.
        If Not OBVEVO.Common.Common.g_IsEnterprise Then
            Dim dat As DeptorDS = DeptorBO.GetByManprocId(cpi.ManProcId, Nothing)
            For Each row As DeptorDS.DeptorRow In dat.Deptor
                row.SetModified()
            Next
            DeptorBO.Update(dat, DeptorBO.NeedUseNewMethod(Launcher.Host.ContractNumber))
        End If

        Dim notifier As New ModuleNotifier()
        notifier.NotifyRegistered(cpi, AMAState.MainForm)

    End Sub

    ''' <summary>
    ''' The identifiers are filled only when the debtor exists and has an INN; OGRN and SNILS are
    ''' then added if present. Example: an empty INN with a filled OGRN sends three empty strings.
    ''' The statistic itself is sent in every case.
    ''' </summary>
    Private Sub SendStatisticToManDM(ByRef cats As CourtProcedureInfo, statisticSection As Interop.Datamart.DMStatisticSections)

        Dim inn As String = ""
        Dim ogrn As String = ""
        Dim snils As String = ""
        If cats.Debtor IsNot Nothing AndAlso (Not String.IsNullOrEmpty(cats.Debtor.Inn)) Then
            If Not String.IsNullOrEmpty(cats.Debtor.Inn) Then
                inn = cats.Debtor.Inn
            End If
            If Not String.IsNullOrEmpty(cats.Debtor.Ogrn) Then
                ogrn = cats.Debtor.Ogrn
            End If
            If Not String.IsNullOrEmpty(cats.Debtor.Snils) Then
                snils = cats.Debtor.Snils
            End If

        End If
        Interop.Datamart.DMStatisticSender.Instance.SendStatistic(inn, ogrn, snils, statisticSection)
    End Sub

    Private Function HasManagerInn() As Boolean
        Dim dot = BO.ManagerBO.GetById(mUserProfileId)
        ' Only the first manager row is considered. No rows gives False.
        If dot.Manager.Count > 0 Then
            Dim man = dot.Manager(0)
            Return Not man.IsinnNull AndAlso (Not String.IsNullOrEmpty(man.inn))
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Public so a caller can check ahead of RunRegistration; True means the warning form will
    ''' open. Returns False for trial managers, an empty manager id or enterprise mode. A lookup
    ''' error returns True, so the user is asked rather than silently skipped.
    ''' </summary>
    Public Function NeedsManagerDetails() As Boolean
        If LicenseManager.IsTrialManager() Then Return False

        If mUserProfileId = Guid.Empty OrElse OBVEVO.Common.Common.g_IsEnterprise Then Return False

        Try
            Return Not HasManagerInn()
        Catch ex As Exception
            logger.Error("Произошла ошибка при загрузке ИНН управляющего", ex)
            Return True
        End Try
    End Function

    ''' <summary>
    ''' Handles three cases. The same path or a missing source does nothing; a missing destination
    ''' gets a single Directory.Move; an existing destination gets merged through FolderCopy.
    ''' </summary>
    Private Sub HandleProcedureFolderMove(pathProceduteFolders As String, newPathProceduteFolders As String)
        If newPathProceduteFolders = pathProceduteFolders Then
            Return
        End If
        If Not Directory.Exists(pathProceduteFolders) Then
            Return
        End If
        If Not Directory.Exists(newPathProceduteFolders) Then
            Try
                ' A plain move is used only when the destination is absent, since Directory.Move
                ' fails if the target directory already exists.
                Directory.Move(pathProceduteFolders, newPathProceduteFolders)
                Return
            Catch ex As Exception
                logger.Error("При переносе директории процедуры в директорию нового управляющего произошла ошибка.", ex)

                ' On failure the user is told to copy the folder by hand, with both paths shown in
                ' quotes.
                Alert.Warning(AMAState.MainForm, "При переносе директории процедуры в директорию нового управляющего произошла ошибка." & Environment.NewLine _
                                & "Для восстановления нормальной работы файлового хранилища скопируйте директорию " & Environment.NewLine _
                                & """" & pathProceduteFolders & """" & Environment.NewLine _
                                & "в директорию " & Environment.NewLine _
                                & """" & newPathProceduteFolders & """" & Environment.NewLine _
                                & "с помощью средств операционной системы вашего компьютера.")
            End Try

        Else
            ' The copy runs on a thread-pool thread through BeginInvoke. Meanwhile the UI thread
            ' spins on DoEvents so the progress window keeps repainting until the copy completes.
            Dim copyFunc As Func(Of String, String, String) = AddressOf FolderCopy
            Progress.Start(AMAState.MainForm, "Копирование файлов по процедуре в папку другого АУ", $"Копирование файлов по процедуре в папку ""{newPathProceduteFolders}""..", False, False)
            Dim ai1 As IAsyncResult = copyFunc.BeginInvoke(pathProceduteFolders, newPathProceduteFolders, Nothing, Nothing)
            While Not ai1.IsCompleted
                Application.DoEvents()
            End While
            Progress.CloseP()

            ' EndInvoke returns FolderCopy's message. An empty string means success; any text is
            ' shown as a warning.
            Dim de = copyFunc.EndInvoke(ai1)
            If Not String.IsNullOrEmpty(de) Then
                Alert.Warning(AMAState.MainForm, de)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Merges the source tree into the destination without overwriting existing files, then deletes
    ''' the source. Returns an empty string on success, or a message with both paths when copying
    ''' fails.
    ''' </summary>
    Private Function FolderCopy(ByVal sourcePath As String, ByVal destinationPath As String) As String
        Try
            Dim sourceDir As DirectoryInfo = New DirectoryInfo(sourcePath)
            Progress.ShowMessage("  Создание папок внутри папки по процедуре..")

            'Копируем папки
            Dim directoryInfos() As DirectoryInfo = sourceDir.GetDirectories("*", SearchOption.AllDirectories)
            For Each dinf As DirectoryInfo In directoryInfos
                ' The relative part is made by removing sourcePath and a leading backslash.
                ' Example: source C:\p and folder C:\p\docs\x give docs\x, which becomes
                ' destination\docs\x.
                Dim ns As String = Path.Combine(destinationPath, dinf.FullName.Replace(sourcePath, "").TrimStart("\"c))
                If Not Directory.Exists(ns) Then
                    Progress.ShowMessage($"    Создание папки '{dinf.Name}'")
                    Directory.CreateDirectory(ns)
                End If
            Next
            Progress.ShowMessage("  ..Создание папок внутри папки по процедуре завершено.")
            'Копируем файлы
            Progress.ShowMessage("  Копирование файлов по процедуре..")
            Dim fileInfos() As FileInfo = sourceDir.GetFiles("*", SearchOption.AllDirectories)
            For Each finf As FileInfo In fileInfos
                Dim nsp As String = finf.DirectoryName.Replace(sourcePath, "").TrimStart("\"c)
                Dim nsf As String = Path.Combine(destinationPath, nsp, finf.Name)
                ' A file that already exists in the destination is left as is and the source copy
                ' is skipped. For same-named files, the destination's version wins.
                If Not File.Exists(nsf) Then
                    Progress.ShowMessage($"    Копирование файла '{finf.Name}'")
                    File.Copy(finf.FullName, nsf)
                End If
            Next
            Progress.ShowMessage("  ..Копирование файлов по процедуре завершено.")

            Try
                Progress.ShowMessage($"  Удаление папки '{sourcePath}'..")
                ' A failure to delete the source is only logged. The function still returns an
                ' empty string.
                Directory.Delete(sourcePath, True)
                Progress.ShowMessage("  ..Удаление папки завершено.")
            Catch ex As Exception
                logger.ErrorFormat("Произошла ошибка при копировании папки '{0}'. {1}", sourcePath, ex)
            End Try
            Progress.ShowMessage("..Копирование файлов по процедуре завершено.")
            Threading.Thread.Sleep(500)
            Return String.Empty
        Catch ex As Exception
            logger.Error("При копировании файлов директории процедуры в директорию нового управляющего произошла ошибка.", ex)
            Threading.Thread.Sleep(500)
            Return "При переносе директории процедуры в папку директорию управляющего произошла ошибка." & Environment.NewLine _
                 & "Для восстановления нормальной работы файлового хранилища скопируйте директорию " & Environment.NewLine _
                & """" & sourcePath & """" & Environment.NewLine _
                                & "в директорию " & Environment.NewLine _
                                & """" & destinationPath & """" & Environment.NewLine _
                                & "с помощью средств операционной системы вашего компьютера."

        End Try

    End Function

    ''' <summary>
    ''' Called on a thread-pool thread from RunRegistration. Exceptions become Nothing so that
    ''' EndInvoke does not rethrow, and the caller ignores a Nothing or empty result.
    ''' </summary>
    Private Function GetJudgeName(arbitrCaseNumber As String) As String
        Try
            Return New OBVEVO.CaseBook.Procedures.GaltenorProcedureLoader().GetJudgeName(arbitrCaseNumber)
        Catch
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Nothing gives an empty address. Parts that are not found become empty strings, and
    ''' RegionCode is never Nothing. The readable string is built only when all four parts were
    ''' found; otherwise the raw text is kept.
    ''' </summary>
    Private Function ExtractAddress(addressText As String) As OBVEVO.Domain.Address.Address
        If addressText Is Nothing Then
            Return New OBVEVO.Domain.Address.Address
        End If
        ' Each part is parsed independently from the same text, so some parts can be found while
        ' others are missing.
        Dim postIndex As String = Parser.GetPostIndex(addressText)
        Dim region As String = Parser.GetRegion(addressText)
        Dim city As String = Parser.GetCity(addressText)
        Dim street As String = Parser.GetAddress(addressText)
        Dim currentAddress As New OBVEVO.Domain.Address.Address
        currentAddress.PostIndex = If(Not String.IsNullOrEmpty(postIndex), postIndex.Trim(), String.Empty)
        currentAddress.Subject = If(Not String.IsNullOrEmpty(region), region.Trim(), String.Empty)
        currentAddress.City = If(Not String.IsNullOrEmpty(city), city.Trim(), String.Empty)
        currentAddress.Street = If(Not String.IsNullOrEmpty(street), street.Trim(), String.Empty)
        ' The region code is looked up from the trimmed Subject.
        currentAddress.RegionCode = RegionAddressHelper.CodeByRegion(currentAddress.Subject, False)
        If currentAddress.RegionCode Is Nothing Then
            currentAddress.RegionCode = String.Empty
        End If

        If Not String.IsNullOrEmpty(currentAddress.PostIndex) AndAlso Not String.IsNullOrEmpty(currentAddress.Subject) AndAlso
           Not String.IsNullOrEmpty(currentAddress.City) AndAlso Not String.IsNullOrEmpty(currentAddress.Street) Then
            currentAddress.AddressString = currentAddress.ToReadblestring()
        Else
            currentAddress.AddressString = addressText
        End If

        Return currentAddress
    End Function

    ''' <summary>
    ''' Prefixes the message with the debtor's name in quotes when it is known, and uses a shorter
    ''' generic prefix otherwise.
    ''' </summary>
    Private Shared Sub LogDebtorRegInfo(debtorName As String, reason As String)
        If Not String.IsNullOrEmpty(debtorName) Then
            logger.InfoFormat("Регистрация процедуры ""{0}""  -  {1}", debtorName, reason)
        Else
            logger.InfoFormat("Регистрация процедуры  -  {0}", reason)
        End If
    End Sub

    ''' <summary>
    ''' reason is a composite format string filled from values, so literal braces in it would need
    ''' doubling. Example: "ManprocID={0}" with a Guid logs "ManprocID=" followed by the Guid text.
    ''' </summary>
    Private Shared Sub LogDebtorRegInfo(debtorName As String, reason As String, ParamArray values() As Object)
        Dim composedReason = String.Format(reason, values)
        LogDebtorRegInfo(debtorName, composedReason)
    End Sub

End Class
End Namespace
