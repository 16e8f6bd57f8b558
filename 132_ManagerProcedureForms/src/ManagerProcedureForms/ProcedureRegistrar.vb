' Runs the interactive registration of one procedure for a manager. It may first ask for missing
' manager data, then loops through a procedure-selection dialog, an optional data-exchange
' settings dialog and a save dialog, until the user saves, cancels or asks for the standard
' creation form. When an exchange is requested, a temporary procedure record is written to the
' database first, so exchange settings and downloaded data have a record to attach to. That record
' is deleted again if the exchange fails, brings no court documents, or the user backs out. Saving
' registers or updates the procedure, sends statistics and relocates its file-storage folder if
' the folder path changed, and the outcome is returned as a TempRecordsContainer.
Imports System.IO
Imports GARTARO.AutomationEFRSB.Controllers
Imports GARTARO.Data.CS.ProcedureRegister
Imports GARTARO.Data.CS.ProcedureRegister.Model
Imports GARTARO.Domain
Imports Interop.Datamart
Imports DMStatisticSections = Interop.Datamart.DMStatisticSections
Imports OBVEVO.Common
Imports OBVEVO.Common.CS
Imports OBVEVO.Data
Imports OBVEVO.Data.BO
Imports OBVEVO.DataExchange
Imports OBVEVO.Domain.Address
Imports OBVEVO.Domain.ManagerProcedure
Imports OBVEVO.Domain.Procedures
Imports OBVEVO.UIBase

Namespace ManagerProcedureForms
''' <summary>
''' Keeps only the ids given to the constructor. Every RunRegistration call builds its own loop
''' state, so nothing from one registration run carries over to the next.
''' </summary>
Public Class ProcedureRegistrar

    ''' <summary>
    ''' Manager whose procedures are registered. It drives the INN check, the business objects built
    ''' in DeleteTempProcedure and SaveDataExchangeSettings, and the ManagerId of the
    ''' CourtProcedureInfo created on every pass.
    ''' </summary>
    Private ReadOnly m_managerId As Guid
    Private ReadOnly m_ImportPdfId As Guid
    ''' <summary>
    ''' One logger shared by all instances. LogMessage writes info lines through it; cleanup and
    ''' file errors are logged on it directly.
    ''' </summary>
    Private Shared s_logger As log4net.ILog = log4net.LogManager.GetLogger(GetType(ProcedureRegistrar))

    Public Sub New(ByVal ManagerId As Guid, ByVal ImportPdfId As Guid)
        m_managerId = ManagerId
        m_ImportPdfId = ImportPdfId
    End Sub

    ''' <summary>
    ''' Owner window source for every dialog shown here. The CType cast assumes the controller
    ''' singleton is a MainController and throws InvalidCastException otherwise.
    ''' </summary>
    Private ReadOnly Property AppState As WorkspaceState
        Get
            Return CType(AMABaseController.Instance, MainController).AMAState
        End Get
    End Property

    ''' <summary>
    ''' The loop repeats while the result is None or BackToSelectProcedure. It ends on Cancel, on a
    ''' closed selection or exchange form, on the save form's "create with the standard form"
    ''' (IsUseOldForm, which the callers answer with the procedure form), or after a save. Any
    ''' exception is reported and the container is returned as it stands.
    ''' </summary>
    Public Function RunRegistration() As TempRecordsContainer
        ' Starting at None is what lets the While loop run its first pass. Only None and
        ' BackToSelectProcedure keep the loop going.
        Dim registrationResult As RegistrationChoice = RegistrationChoice.None
        Dim procedureInfo As CourtProcedureInfo = Nothing
        Dim container As New TempRecordsContainer
        ' Stays False on every exit except a successful save, so callers can tell a finished
        ' registration from a cancel or a request for the standard form.
        container.IsRegisterFinished = False
        ' True only while a temporary database record exists that this run must remove on cancel,
        ' on going back, or on an exception. It is reset at the start of every pass.
        Dim tempProcedureCreated As Boolean = False
        ' Never reset once set. So when the manager form asked to go straight to registration,
        ' every pass skips the selection list and opens the save form as for
        ' RegisterWithStandartForm.
        Dim skipManagerDataForm As Boolean = False
        ' Used only to tag log lines. It stays empty until a procedure is chosen or saved.
        Dim debtorShortName As String = Nothing

        ' The manager-data check runs once, before the loop. Closing that form with anything but
        ' OK returns the unfinished container before any database work is done.
        If ShouldAskManagerData() Then
            LogMessage(debtorShortName, "Открылась форма ввода недостающих данных управляющего")

            Dim managerForm As New ManagerInnWarningForm(m_managerId)
            If managerForm.ShowDialog(AppState.MainForm) = DialogResult.OK Then
                If managerForm.RegistrationRequested Then
                    skipManagerDataForm = True
                    LogMessage(debtorShortName, "Ввод недостающих данных управляющего пропущен, будет открыта форма регистрации процедуры из PDF")
                End If
            Else
                LogMessage(debtorShortName,
                           "Форма ввода недостающих данных управляющего закрыта на крестик - регистрация процедур отменяется.")
                Return container
            End If
        End If

        Try
            'Тут начинается основной цикл при регистрации процедуры из PDF
            While registrationResult = RegistrationChoice.None OrElse
                registrationResult = RegistrationChoice.BackToSelectProcedure

                ' Clears the previous debtor's name, so log lines of a new pass are not tagged
                ' with a procedure that was abandoned.
                If Not String.IsNullOrEmpty(debtorShortName) Then
                    debtorShortName = Nothing
                End If

                ' A fresh object on every pass keeps data from an abandoned pass out of the next
                ' one. The selection and save forms may still replace it through their ByRef
                ' parameters.
                procedureInfo = New CourtProcedureInfo
                procedureInfo.ManagerId = m_managerId

                tempProcedureCreated = False

                Dim cloneValues As Boolean = True 'Загружать процедуру или показывать экран редактирования с заполненнымим данными
                Dim needResultInput As Boolean = False 'Спрашивать, хочет ли пользователь сохранить эту промежуточную процедуру

                Dim choice As ProcedureChoice = ProcedureChoice.None

                If Not skipManagerDataForm Then
                    'Показываем окно выбора процедуры из списка в программе
                    LogMessage(debtorShortName, "Открывается форма выбора процедуры из списка")
                    ' The procedureInfo argument is passed ByRef. It is swapped for the form's
                    ' prepared procedure only when a procedure was actually selected.
                    choice = ShowRegisterFormAndGetResult(procedureInfo)
                Else
                    choice = ProcedureChoice.RegisterWithStandartForm
                End If
                ' Only two choices are handled here. ProcedureSelected goes on to the exchange
                ' block below, and any other value goes straight to the save form with the default
                ' flags (cloneValues True, needResultInput False).
                Select Case choice
                    Case ProcedureChoice.RegisterWithStandartForm
                        'Если выбрана кнопка "Зарегистрировать процедуру, которой нет в списке"
                        'Показываем обычную форму регистрации процедуры
                        LogMessage(debtorShortName, "Нажали на кнопку ""Зарегистрировать процедуру, которой нет в списке"" - будет открыта форма регистрации процедуры из PDF")
                        cloneValues = True
                        needResultInput = False
                    ' ShowRegisterFormAndGetResult turns any close other than OK into Cancel, so
                    ' closing the selection dialog ends the whole registration.
                    Case ProcedureChoice.None, ProcedureChoice.Cancel
                        LogMessage(debtorShortName, "Форма выбора процедуры из списка закрыта на крестик - регистрация процедур отменяется.")
                        Exit While
                End Select

                ' ProcedureStep.None here means the exchange settings form was closed without OK.
                Dim exchangeSwitch As ProcedureStep = ProcedureStep.None
                'Выполняем проверку обмена только если процедура выбрана в списке
                If choice = ProcedureChoice.ProcedureSelected Then

                    debtorShortName = procedureInfo.Debtor.ShortName
                    LogMessage(debtorShortName,
                               "Выбрана процедура ""{0}""",
                               procedureInfo.Debtor.ShortName)

                    'В Триале отключена возможность загрузки процедур из ЕФРСБ и подгрузки деталей ЕФРСБ
                    'Поэтому показывать форму настроек обмена данных смысла не имеет,
                    'а обмен данных запускать не нужно.
                    'Чтобы избежать дальнейших проблем, проверку триальной лицензии лучше
                    'осуществить здесь, а не реализовывать это внутри реализации обмена данных
                    'или реализации окон настройки обмена данных непосредственно.
                    Dim exchangeSettings As New DataExchangeSettingsExtended
                    If Not Launcher.Host.IsTrial Then
                        LogMessage(debtorShortName,
                                   "Открывается форма настроек обмена данных по регистрируемой процедуре")
                        exchangeSwitch = ShowDataExchangeSettings(procedureInfo, exchangeSettings)
                    Else
                        LogMessage(debtorShortName,
                                   "Форма настроек обмена данных не будет открыта, т.к. обмен данных недоступен в триальной версии программы")
                        exchangeSwitch = ProcedureStep.SkipExchange
                    End If

                    ' Inside this block choice is always ProcedureSelected, so in practice only a
                    ' non-OK close of the exchange form ends the loop here.
                    If exchangeSwitch = ProcedureStep.None AndAlso choice = ProcedureChoice.ProcedureSelected Then
                        LogMessage(debtorShortName,
                                   "Форма настроек обмена данных закрыта на крестик - регистрация процедур отменяется.")
                        Exit While
                    End If

                    ' Order matters in the StartProcedureRegister branch. CreateTempProcedure
                    ' fills procedureInfo.ManProcId and Debtor.Id, and both
                    ' SaveDataExchangeSettings and PerformDataExchange read those ids.
                    Select Case exchangeSwitch
                        Case ProcedureStep.StartProcedureRegister
                            cloneValues = False
                            needResultInput = False

                            'Если пользователько решил зарегистрировать процедуру, то перед загрузкой данных окна
                            'нужно загрузить данные процедуры в БД, чтобы можно было в них сохранить данные по обмену
                            CreateTempProcedure(procedureInfo)
                            ' If CreateTempProcedure throws, it has already deleted its own
                            ' records and rethrown. This flag is then still False, so the outer
                            ' Catch does not try to delete the records a second time.
                            tempProcedureCreated = True

                            SaveDataExchangeSettings(exchangeSettings, procedureInfo)

                            LogMessage(debtorShortName,
                                       "Начало обмена данных.")
                            ' The result is True only when the transfer dialog reports
                            ' DataTransferResult.OK. Closing or cancelling that dialog counts as a
                            ' failure.
                            Dim exchangeSucceeded As Boolean = PerformDataExchange(procedureInfo, exchangeSettings)
                            LogMessage(debtorShortName,
                                       "Завершение обмена данных.")

                            Dim courtDocumentsCount As Integer = 0
                            ' The court-document count is queried only after a successful
                            ' exchange. It counts documents attached to the temporary procedure's
                            ' ManProcId.
                            If exchangeSucceeded Then
                                courtDocumentsCount = CourtDocumentsBO.GetCountByManprocId(procedureInfo.ManProcId)
                                If courtDocumentsCount = 0 Then
                                    LogMessage(debtorShortName,
                                               "Обмен данных завершился без ошибок, но судебные акты не были загружены. Временная процедура будет удалена.")
                                End If
                            Else
                                LogMessage(debtorShortName,
                                           "Обмен данных завершился ошибкой или был отменён.")
                            End If
                            ' Worked cases. A successful exchange with, say, 3 court documents
                            ' keeps the temporary record, and the save form loads it with
                            ' cloneValues False and needResultInput False. A successful exchange
                            ' with 0 documents, or a failed one, deletes the record unless the
                            ' SkipDeleteTempProcedureDataOnRegistration setting is on. After a
                            ' deletion the form opens with needResultInput True and cleared ids.
                            If Not Settings.Instance.SkipDeleteTempProcedureDataOnRegistration Then
                                If (exchangeSucceeded AndAlso courtDocumentsCount = 0) OrElse
                                exchangeSucceeded = False Then
                                    cloneValues = False
                                    needResultInput = True
                                    'Удаляем временную процедуру
                                    DeleteTempProcedure(procedureInfo)
                                    tempProcedureCreated = False

                                    'При удалении заодно сделаем код процедуры пустым, чтобы было нельзя повторно удалить
                                    procedureInfo.ManProcId = Guid.Empty
                                    ' With both ids cleared, RegisterProcedure later sees an empty
                                    ' ManProcId and takes the new-procedure path instead of
                                    ' updating a deleted record.
                                    procedureInfo.Debtor.Id = Guid.Empty
                                End If
                            End If
                        Case ProcedureStep.SkipExchange
                            LogMessage(debtorShortName,
                                       "Обмен данных пропущен, будет открыта форма регистрации процедуры из PDF.")
                            ' No temporary record exists in this branch. The save form shows the
                            ' selected procedure's data and asks for the result input.
                            cloneValues = True
                            needResultInput = True
                        Case ProcedureStep.BackToSelectProcedure
                            LogMessage(debtorShortName,
                                       "Возврат к списку процедур на регистрацию.")
                            ' Continue While re-tests the loop condition. registrationResult still
                            ' holds None or BackToSelectProcedure from earlier, so the loop
                            ' restarts at the selection form, and no temporary record exists to
                            ' clean up.
                            Continue While
                    End Select
                End If

                'Открываем форму сохранения процедуры
                LogMessage(debtorShortName,
                           "Начало открытия формы сохранения данных по процедуре")
                ' ShowRegistrar may replace procedureInfo with the form's CourtProcInfo when the
                ' form closes with OK.
                registrationResult = ShowRegistrar(procedureInfo, cloneValues, needResultInput)
                Select Case registrationResult
                    Case RegistrationChoice.Cancel
                        'Если на форме сохранения данных по процедуре нажали кнопку "Отменить",
                        'значит процедура не нужна, нужно удалить данные о ней из платформы и выйти из цикла
                        LogMessage(debtorShortName,
                                   "Форма сохранения данных по процедуре закрыта - регистрация процедуры отменена.")
                        ' The check tests both the flag and the id, so a record already removed
                        ' after a failed exchange (which set ManProcId to Guid.Empty) is not
                        ' deleted twice.
                        If tempProcedureCreated AndAlso procedureInfo.ManProcId <> Guid.Empty Then
                            DeleteTempProcedure(procedureInfo)
                        End If
                        Exit While
                    Case RegistrationChoice.StandartForm
                        'Нажали "Создать стандартной формой": временная процедура не нужна, вызывающий откроет обычную форму создания процедуры
                        LogMessage(debtorShortName,
                                   "Форма сохранения данных по процедуре закрыта - будет открыта стандартная форма создания процедуры.")
                        If tempProcedureCreated AndAlso procedureInfo.ManProcId <> Guid.Empty Then
                            DeleteTempProcedure(procedureInfo)
                        End If
                        container.IsUseOldForm = True
                        Exit While
                    ' There is no Exit While here. The loop condition sees BackToSelectProcedure
                    ' and runs another pass, after the temporary record is dropped.
                    Case RegistrationChoice.BackToSelectProcedure
                        LogMessage(debtorShortName,
                                   "Форма сохранения данных по процедуре закрыта - возврат к выбору процедуры из списка.")
                        If tempProcedureCreated AndAlso procedureInfo.ManProcId <> Guid.Empty Then
                            DeleteTempProcedure(procedureInfo)
                        End If
                    Case RegistrationChoice.RegisterProcedure

                        ' On the standard-form and skipped-exchange paths no name was captured
                        ' earlier, so the name entered on the save form is used for the logs.
                        If String.IsNullOrEmpty(debtorShortName) Then
                            debtorShortName = procedureInfo.Debtor.ShortName
                        End If

                        LogMessage(debtorShortName,
                                   "Форма сохранения данных по процедуре закрыта - данные по процедуре будут сохранены.")

                        ' The storage folder path is read before and after saving. If saving
                        ' changes it, as when the procedure moves to another manager's folder
                        ' (which DoFolderCopy's messages describe), the old content is relocated.
                        ' An empty ManProcId means a new procedure with no folder yet, so the path
                        ' stays empty and nothing is moved.
                        Dim oldFolderPath As String = String.Empty
                        If procedureInfo.ManProcId <> Guid.Empty Then
                            oldFolderPath = FileStorageBO.GetProcedureFolderPath(procedureInfo.ManProcId)
                        End If

                        RegisterProcedure(procedureInfo)

                        If Not String.IsNullOrEmpty(oldFolderPath) Then
                            Dim newFolderPath As String = FileStorageBO.GetProcedureFolderPath(procedureInfo.ManProcId)
                            If newFolderPath <> oldFolderPath Then
                                DoFolderCopy(oldFolderPath, newFolderPath)
                            End If
                        End If
                        ' The ids are copied after RegisterProcedure, so the container reflects
                        ' what saving left in procedureInfo. RegisterProcedure is not a looping
                        ' result, so the loop ends after this pass.
                        container.ManProcId = procedureInfo.ManProcId
                        container.ManagerId = procedureInfo.ManagerId
                        container.DebtorId = procedureInfo.Debtor.Id
                        container.IsRegisterFinished = True

                        ' This statistics section is sent only for user-defined procedure types.
                        If DBCommon.IsUserProcedureType(procedureInfo.ProcedureType) Then
                            SendStatistic(procedureInfo, DMStatisticSections.RegisteringCustomProcedure)
                        End If

                End Select
            End While
        Catch ex As Exception
            ' procedureInfo can be Nothing only before the first pass, when tempProcedureCreated
            ' is still False. The short-circuit AndAlso therefore never reads a null object here.
            If tempProcedureCreated AndAlso procedureInfo.ManProcId <> Guid.Empty Then
                DeleteTempProcedure(procedureInfo)
            End If
            ' Every exception raised in the loop ends up here. The user sees the message, and the
            ' container is returned with whatever flags were set before the failure.
            Alert.Error(String.Format("Произошла ошибка в ходе регистрации процедуры, причина: {0}", ex.Message), ex, Nothing)
        End Try
        Return container
    End Function


    ''' <summary>
    ''' Any close other than OK yields Cancel. On OK the form's Result is returned as it stands,
    ''' even when no procedure was selected.
    ''' </summary>
    Private Function ShowRegisterFormAndGetResult(ByRef procedureInfo As CourtProcedureInfo) As ProcedureChoice
        Using selectForm As New ProcedureSelectForm(procedureInfo.ManagerId)
            If selectForm.ShowDialog(AppState.MainForm) = DialogResult.OK Then
                If selectForm.Result = ProcedureChoice.ProcedureSelected Then
                    procedureInfo = selectForm.PreparedProcedure
                End If

                Return selectForm.Result
            Else
                Return ProcedureChoice.Cancel
            End If
        End Using
    End Function

    ''' <summary>
    ''' exchangeSettings is replaced with the form's settings only for StartProcedureRegister. For
    ''' any other step the caller keeps the default object it created, which is then not used.
    ''' </summary>
    Private Function ShowDataExchangeSettings(procedureInfo As CourtProcedureInfo, ByRef exchangeSettings As DataExchangeSettingsExtended) As ProcedureStep
        Using exchangeForm As New RegisterExchangeProcedureForm(procedureInfo.ManagerId, procedureInfo.OrderNumber)
            If exchangeForm.ShowDialog(AppState.MainForm) = DialogResult.OK Then
                Dim exchangeSwitch As ProcedureStep = exchangeForm.ExchangeResult
                If exchangeSwitch = ProcedureStep.StartProcedureRegister Then
                    exchangeSettings = exchangeForm._exchangeSettings
                End If
                Return exchangeSwitch
            Else
                Return ProcedureStep.None
            End If
        End Using
    End Function

    ''' <summary>
    ''' On OK procedureInfo becomes the form's CourtProcInfo. The form's "create with the standard
    ''' form" (Ignore) gives StandartForm; any other close gives Cancel. Both leave procedureInfo
    ''' unchanged.
    ''' </summary>
    Private Function ShowRegistrar(ByRef procedureInfo As CourtProcedureInfo, ByVal cloneValues As Boolean, ByVal needResultInput As Boolean) As RegistrationChoice

        ' On OK the form's _exitAction is returned unchanged, so the save form alone decides
        ' between RegisterProcedure and BackToSelectProcedure.
        Using createForm As New ProcedureCreateForm(procedureInfo, procedureInfo.ManagerId, cloneValues, needResultInput)
            If createForm.ShowDialog(AppState.MainForm) = DialogResult.OK Then
                procedureInfo = createForm.CourtProcInfo
                Return createForm._exitAction
            ElseIf createForm._exitAction = RegistrationChoice.StandartForm Then
                Return RegistrationChoice.StandartForm
            Else
                Return RegistrationChoice.Cancel
            End If
        End Using
    End Function


    ''' <summary>
    ''' Creates the temporary procedure in three steps: create records, rewrite their manager and
    ''' debtor ids from procedureInfo, then save the debtor data. If the second or third step fails,
    ''' the records from the first step are deleted and the exception is rethrown to
    ''' RunRegistration. A failure in the first step leaves nothing to delete.
    ''' </summary>
    Private Sub CreateTempProcedure(ByRef procedureInfo As CourtProcedureInfo)

        Dim registerBO As New ProcedureRegisterBO(DB.g_Connection, procedureInfo.ManagerId)
        Dim debtorShortName As String = procedureInfo.Debtor.ShortName

        LogMessage(debtorShortName,
            "Начало создания временной процедуры")
        Dim tempRecords As TempRecordsContainer = registerBO.CreateTempRecords(procedureInfo.ManagerId)
        LogMessage(debtorShortName,
            "Успешно создана временная процедура. Запись о процедуре сохранена в базе данных. ManprocID={0}", tempRecords.ManProcId)

        Try
            LogMessage(debtorShortName,
            "Начало редактирования идентификаторов АУ и должника, во временной процедуре.")
            tempRecords = registerBO.UpdateTempRecordsId(procedureInfo, tempRecords)
            LogMessage(debtorShortName,
            "Успешно отредактированы идентификаторы АУ и должника, во временной процедуре.")

            ' The ids are written back into the caller's object, because UpdateDebtorProcedure and
            ' every later step in RunRegistration look up the temporary procedure through
            ' procedureInfo.
            procedureInfo.Debtor.Id = tempRecords.DebtorId
            procedureInfo.ManProcId = tempRecords.ManProcId

            LogMessage(debtorShortName,
            "Начало редактирования данных должника временной процедуры. ManprocID={0}", tempRecords.ManProcId)
            registerBO.UpdateDebtorProcedure(procedureInfo)
            LogMessage(debtorShortName,
                "Успешно отредактированы данные должника временной процедуры. Должник переименован в ""{0}"". ManprocID={1}", debtorShortName, tempRecords.ManProcId)

        Catch ex As Exception
            LogMessage(debtorShortName,
            "Начало удаления записи о временной процедуре из базы данных, из-за ошибки. ManprocID={0}",
                tempRecords.ManProcId)
            registerBO.DeleteTempRecords(tempRecords)
            LogMessage(debtorShortName,
                "Успешно удалена запись о временной процедуре из базы данных. ManprocID={0}", tempRecords.ManProcId)
            ' The bare Throw keeps the original stack trace for the Catch in RunRegistration.
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Removes the storage folder, then the database records, for the ids held in procedureInfo. A
    ''' folder failure is logged and does not stop the record deletion, and any other failure is
    ''' only logged, so callers never receive an exception. procedureInfo is ByVal, so
    ''' RunRegistration clears the ids itself.
    ''' </summary>
    Private Sub DeleteTempProcedure(ByVal procedureInfo As CourtProcedureInfo)
        Try
            'Дальнейший процесс отменяем, необходимо удалять все временные данные
            Dim registerBO As New ProcedureRegisterBO(DB.g_Connection, m_managerId)
            Dim tempRecords As New TempRecordsContainer

            tempRecords.DebtorId = procedureInfo.Debtor.Id
            tempRecords.ManagerId = procedureInfo.ManagerId
            tempRecords.ManProcId = procedureInfo.ManProcId
            Dim debtorShortName As String = procedureInfo.Debtor.ShortName

            Try
                LogMessage(debtorShortName,
                           "Начало удаления папки временной процедуры из файлового хранилища. ManprocID={0}",
                           tempRecords.ManProcId)
                registerBO.DeleteProcedureFolder(tempRecords.ManProcId)
                LogMessage(debtorShortName,
                    "Успешно завершено удаление папки временной процедуры из файлового хранилища. ManprocID={0}", tempRecords.ManProcId)
            Catch ex As Exception

                s_logger.ErrorFormat("Произошла ошибка при удалении папки процедуры в файловом хранилище, должник: {0}, тип процедуры: {1}, ошибка: {2}",
                                     procedureInfo.Debtor.FullName, procedureInfo.ProcedureType, ex.Message)
            End Try


            LogMessage(debtorShortName,
                    "Начало удаления записи о временной процедуре из базы данных. ManprocID={0}", tempRecords.ManProcId)
            registerBO.DeleteTempRecords(tempRecords)
            LogMessage(debtorShortName,
                "Успешно удалена запись о временной процедуре из базы данных. ManprocID={0}", tempRecords.ManProcId)
        Catch ex As Exception
            s_logger.Error("Произошла ошибка при удалении данных о временной процедуре")
        End Try
    End Sub

    ''' <summary>
    ''' Stores the chosen exchange settings against the temporary procedure for the current user. It
    ''' must run after CreateTempProcedure, because the container is built from the ids that
    ''' CreateTempProcedure filled in.
    ''' </summary>
    Private Sub SaveDataExchangeSettings(ByVal exchangeSettings As DataExchangeSettingsExtended, ByVal procedureInfo As CourtProcedureInfo)

        Dim registerBO As New ProcedureRegisterBO(DB.g_Connection, m_managerId)
        Dim tempRecords As New TempRecordsContainer

        tempRecords.DebtorId = procedureInfo.Debtor.Id
        tempRecords.ManagerId = procedureInfo.ManagerId
        tempRecords.ManProcId = procedureInfo.ManProcId
        registerBO.UpdateDataExchangeSettings(exchangeSettings, WorkspaceState.CurrentUser.Id, tempRecords)
    End Sub

    ''' <summary>
    ''' Обмен данными
    ''' </summary>
    ''' <returns>True если обмен прошёл успешно, False в ином случае</returns>
    ''' <remarks></remarks>
    Private Function PerformDataExchange(ByRef procedureInfo As CourtProcedureInfo,
                                         ByVal exchangeSettings As DataExchangeSettingsExtended) As Boolean
        ' Only the user's download choices and the manager are taken from the dialog. The
        ' remaining transfer options below are fixed off for this manual run.
        Dim transferSettings As New DataTransferSettings
        transferSettings.GetCourtDates = exchangeSettings.GetCourtDates
        transferSettings.DownloadEfrsbMessage = exchangeSettings.DownloadEfrsbMessage
        transferSettings.ShouldSaveClaims = exchangeSettings.ShouldSaveClaims
        transferSettings.SkipClaimsWithoutContactData = exchangeSettings.SkipClaimsWithoutContactData
        transferSettings.SaveCourtDocs = exchangeSettings.SaveCourtDocs
        transferSettings.ManagerId = procedureInfo.ManagerId

        transferSettings.UserId = WorkspaceState.CurrentUser.Id
        transferSettings.ProductEdition = WorkspaceState.ProductEdition
        ' IsAutomatic False marks the transfer as a user-started run from this dialog flow.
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

        'Token
        transferSettings.Token = If(LicenseManager2.CurrentLicense IsNot Nothing, LicenseManager2.CurrentLicense.license_id, "")

        Dim procedureInfoShort As New DataTransferProcedureInfoShort

        ' Example: GalteNorAccept True with none of the three download options ticked gives
        ' AllowCTB False.
        procedureInfoShort.AllowCTB = exchangeSettings.GalteNorAccept AndAlso (exchangeSettings.GetCourtDates OrElse exchangeSettings.ShouldSaveClaims OrElse exchangeSettings.SaveCourtDocs)

        procedureInfoShort.AllowSendRegistryToDatamart = exchangeSettings.DatamartAccept

        procedureInfoShort.ManProcID = procedureInfo.ManProcId

        ' The transfer covers exactly one procedure: the temporary one, identified by its
        ' ManProcID.
        Dim procedures As New List(Of DataTransferProcedureInfoShort)
        procedures.Add(procedureInfoShort)

        transferSettings.Procedures = procedures

        Dim transferForm As New DataTransferForm.DataTransferForm(transferSettings)
        ' Blocks until the transfer form closes. Closing or cancelling it gives a Result other
        ' than OK, which counts as failure.
        transferForm.ShowDialog(AppState.MainForm)

        Return transferForm.Result = DataTransferResult.OK
    End Function

    ''' <summary>
    ''' Saves the procedure, then runs the side effects in this order: demand row, statistics,
    ''' server registration, debtor rewrite, notification. The server call uses
    ''' procedureInfo.ManProcId, so it must come after the save.
    ''' </summary>
    Private Sub RegisterProcedure(ByRef procedureInfo As CourtProcedureInfo)
        Dim registerBO As New ProcedureRegisterBO(DB.g_Connection, procedureInfo.ManagerId)

        'Заполняем поле Debtor.IsPhysical в соответствии с типом процедуры до сохранения в БД
        Dim physicalTypes() As Guid = {DBCommon.GetGuid(DBCommon.ManagerProcedureType.PropertyRealization),
                DBCommon.GetGuid(DBCommon.ManagerProcedureType.DeceasedDebtor),
                DBCommon.GetGuid(DBCommon.ManagerProcedureType.DebtRestructuring)}

        ' IsPhysical is derived from the procedure type before saving. For example,
        ' DebtRestructuring gives True, while any type outside the three listed, including
        ' user-defined types, gives False.
        procedureInfo.Debtor.IsPhysical = physicalTypes.Contains(procedureInfo.ProcedureType)

        ' For a Guid, comparing with Nothing means comparing with Guid.Empty. An empty id
        ' registers a new procedure; otherwise the existing or temporary record is updated.
        If procedureInfo.ManProcId = Nothing Then
            registerBO.RegisterNewProcedure(procedureInfo, WorkspaceState.CurrentUser.Id, OBVEVO.Common.Common.g_IsProPlus)
        Else
            registerBO.UpdateDebtorAndSaveProcedure(procedureInfo, OBVEVO.Common.Common.g_IsProPlus, WorkspaceState.CurrentUser.Id)
        End If

        EfrsbDemandController.TryAddNewRowInDB(procedureInfo, DB.g_Connection, Nothing)

        ' Debt restructuring always sends one statistics section, plus a second one when the
        ' debtor is marked deregistered.
        If procedureInfo.ProcedureType =
            DBCommon.GetGuid(DBCommon.ManagerProcedureType.DebtRestructuring) Then
            SendStatistic(procedureInfo, DMStatisticSections.sentKMFindBankrToManDMAlternative)

            If procedureInfo.Debtor.Deregistred Then
                SendStatistic(procedureInfo, DMStatisticSections.sentKMFindDeRegBankrToManDM)
            End If
        End If

        If procedureInfo.BeginFoundationType = OBVEVO.Domain.ManagerProcedure.DocumentOnInproductionProcedure.Definition Then
            SendStatistic(procedureInfo, DMStatisticSections.sentKMRegisterProcedureAbstructPerson)
        End If

        LogMessage(procedureInfo.Debtor.ShortName,
            "Процедура зарегистрирована и сохранена в базе данных.")
        LicenseManager3.SaveProcedureToServer(procedureInfo.ManagerId, procedureInfo.ManProcId)

        ' Outside ProPlus, every debtor row of the procedure is marked modified. This makes
        ' DeptorBO.Update write each row back even though no field was edited here.
        If Not OBVEVO.Common.Common.g_IsProPlus Then
            Dim debtorData As DeptorDS = DeptorBO.GetByManprocId(procedureInfo.ManProcId, Nothing)
            For Each row As DeptorDS.DeptorRow In debtorData.Deptor
                row.SetModified()
            Next
            DeptorBO.Update(debtorData, DeptorBO.NeedUseNewMethod(Launcher.Host.ContractNumber))
        End If

        ' The notification is raised last, after all database and server work has finished.
        Dim notifier As New ProcedureNotifier()
        notifier.NotifyRegisteredByInfo(procedureInfo, AppState.MainForm)
    End Sub

    ''' <summary>
    ''' Identifiers are collected only when a debtor exists and has an INN. For example, a debtor
    ''' with an OGRN but no INN is reported with three empty strings.
    ''' </summary>
    Private Sub SendStatistic(ByRef procedureInfo As CourtProcedureInfo, ByVal section As Interop.Datamart.DMStatisticSections)
        Dim DebtorInn As String = ""
        Dim DebtorOgrn As String = ""
        Dim DebtorSnils As String = ""
        If procedureInfo.Debtor IsNot Nothing AndAlso
            Not String.IsNullOrEmpty(procedureInfo.Debtor.Inn) Then

            If Not String.IsNullOrEmpty(procedureInfo.Debtor.Inn) Then
                DebtorInn = procedureInfo.Debtor.Inn
            End If

            If Not String.IsNullOrEmpty(procedureInfo.Debtor.Ogrn) Then
                DebtorOgrn = procedureInfo.Debtor.Ogrn
            End If

            If Not String.IsNullOrEmpty(procedureInfo.Debtor.Snils) Then
                DebtorSnils = procedureInfo.Debtor.Snils
            End If
        End If

        DMStatisticSender.Instance.SendStatistic(DebtorInn, DebtorOgrn, DebtorSnils, section)
    End Sub

    ''' <summary>
    ''' Only the first manager row is checked. A missing row, a null inn or an empty inn all count
    ''' as no INN.
    ''' </summary>
    Private Function CheckManagerHasInn() As Boolean
        Dim managerData As ManagerDS = ManagerBO.GetById(m_managerId)
        If managerData.Manager.Count > 0 Then
            Dim managerRow As ManagerDS.ManagerRow = managerData.Manager(0)

            Return Not managerRow.IsinnNull() AndAlso Not String.IsNullOrEmpty(managerRow.inn)
        Else
            Return False
        End If
    End Function


    'Перед импортрованием процедуры проверяем, указан ли ИНН у данного управляющего
    Public Function ShouldAskManagerData() As Boolean

        ' Trial managers are never asked for the missing data.
        If LicenseManager3.IsTrialManager() Then Return False

        'Если ID на будет, не проверяем ИНН
        If m_managerId = Nothing OrElse OBVEVO.Common.Common.g_IsProPlus Then Return False

        Try
            Return Not CheckManagerHasInn()
        Catch ex As Exception
            s_logger.Error("Произошла ошибка при загрузке ИНН управляющего", ex)
            ' A load failure counts as a missing INN, so the manager-data form is shown rather
            ' than skipped.
            Return True
        End Try
    End Function

    ''' <summary>
    ''' Does nothing for identical paths or a missing source folder. If the target folder does not
    ''' exist, the source is moved with a single Directory.Move. Otherwise the content is copied
    ''' into the existing target on a background delegate, and any failure is reported to the user
    ''' with both paths.
    ''' </summary>
    Private Sub DoFolderCopy(ByVal sourcePath As String, ByVal targetPath As String)
        If targetPath = sourcePath Then Exit Sub

        If Not Directory.Exists(sourcePath) Then
            Exit Sub
        End If


        If Not Directory.Exists(targetPath) Then
            Try
                Directory.Move(sourcePath, targetPath)
            Catch ex As Exception
                s_logger.Error("При переносе директории процедуры в директорию нового управляющего произошла ошибка.", ex)
                Alert.Warning(AppState.MainForm,
                    "При переносе директории процедуры в директорию нового управляющего произошла ошибка." & _
                    Environment.NewLine & _
                    "Для восстановления нормальной работы файлового хранилища скопируйте директорию " & _
                    Environment.NewLine & _
                    """" & sourcePath & """" & _
                    Environment.NewLine & _
                    "в директорию " &
                    Environment.NewLine & _
                    """" & targetPath & """" & _
                    Environment.NewLine & _
                    "с помощью средств операционной системы вашего компьютера.")
            End Try
        Else
            ' The delegate's BeginInvoke runs DoFolderCopyInternal on a thread-pool thread while
            ' this thread keeps the progress window alive.
            Dim copyDelegate As New Func(Of String, String, String)(AddressOf DoFolderCopyInternal)
            Progress.Start(AppState.MainForm, "Копирование файлов по процедуре в папку другого АУ",
                           String.Format("Копирование файлов по процедуре в папку ""{0}""..", targetPath), False, False)

            ' Затребовать вызов асинхронного метода.
            Dim ar As IAsyncResult = copyDelegate.BeginInvoke(sourcePath, targetPath, Nothing, Nothing)
            ' The loop pumps UI messages with Application.DoEvents until the background copy
            ' completes, so the progress window can update. It is closed only after completion.
            While Not ar.IsCompleted
                Application.DoEvents()
            End While
            Progress.CloseP()

            ' Получить результаты, если они есть 
            Dim Results As String = copyDelegate.EndInvoke(ar)

            If Not String.IsNullOrEmpty(Results) Then
                Alert.Warning(AppState.MainForm, Results)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Rebuilds the source directory tree under the target, copies the files, then deletes the
    ''' source. A failure while deleting the source is only logged and the copy still counts as
    ''' successful; any earlier failure returns the warning text instead.
    ''' </summary>
    Private Function DoFolderCopyInternal(ByVal sourcePath As String, targetPath As String) As String
        Try
            Dim sourceDir As New DirectoryInfo(sourcePath)
            Progress.ShowMessage("  Создание папок внутри папки по процедуре..")

            For Each subDir As DirectoryInfo In sourceDir.GetDirectories("*", SearchOption.AllDirectories)
                ' The relative part is taken by removing the source prefix and leading
                ' backslashes. For example, source C:\S with subfolder C:\S\a\b gives "a\b", which
                ' is created as targetPath\a\b.
                Dim relativeDir As String = subDir.FullName.Replace(sourcePath, "").TrimStart("\"c)
                Dim targetDir As String = Path.Combine(targetPath, relativeDir)
                If Not Directory.Exists(targetDir) Then
                    Progress.ShowMessage(String.Format("    Создание папки '{0}'", subDir.Name))
                    Directory.CreateDirectory(targetDir)
                End If
            Next
            Progress.ShowMessage("  ..Создание папок внутри папки по процедуре завершено.")

            Progress.ShowMessage("  Копирование файлов по процедуре..")
            For Each sourceFile As FileInfo In sourceDir.GetFiles("*", SearchOption.AllDirectories)
                Dim relativePath As String = sourceFile.DirectoryName.Replace(sourcePath, "").TrimStart("\"c)

                Dim targetFile As String = Path.Combine(targetPath, relativePath, sourceFile.Name)
                ' Files that already exist in the target are skipped, not overwritten, so the
                ' target's copy wins on a name clash.
                If Not File.Exists(targetFile) Then
                    Progress.ShowMessage(String.Format("    Копирование файла '{0}'", sourceFile.Name))
                    File.Copy(sourceFile.FullName, targetFile)
                End If
            Next
            Progress.ShowMessage("  ..Копирование файлов по процедуре завершено.")

            Try
                Progress.ShowMessage(String.Format("  Удаление папки '{0}'..", sourcePath))
                Directory.Delete(sourcePath, True)
                Progress.ShowMessage("  ..Удаление папки завершено.")
            Catch ex As Exception
                s_logger.ErrorFormat("Произошла ошибка при копировании папки '{0}'. {1}", sourcePath, ex)
            End Try

            Progress.ShowMessage("..Копирование файлов по процедуре завершено.")

            Threading.Thread.Sleep(500)

            Return String.Empty
        Catch ex As Exception
            s_logger.Error("При копировании файлов директории процедуры в директорию нового управляющего произошла ошибка.", ex)
            Threading.Thread.Sleep(500)
            Return "При переносе директории процедуры в папку директорию управляющего произошла ошибка." & _
                   Environment.NewLine & _
                   "Для восстановления нормальной работы файлового хранилища скопируйте директорию " & _
                   Environment.NewLine & _
                   """" & sourcePath & """" & _
                   Environment.NewLine & _
                   "в директорию " &
                   Environment.NewLine & _
                   """" & targetPath & """" & _
                   Environment.NewLine & _
                   "с помощью средств операционной системы вашего компьютера."
        End Try
    End Function

    ''' <summary>
    ''' Splits a free-form address string with Parser and trims each part, using empty strings for
    ''' missing parts. A null input gives an empty Address.
    ''' </summary>
    Private Function Parse(ByVal addressInfo As String) As Address
        If addressInfo Is Nothing Then Return New Address()

        Dim postIndex As String = Parser.GetPostIndex(addressInfo)
        Dim region As String = Parser.GetRegion(addressInfo)
        Dim city As String = Parser.GetCity(addressInfo)
        Dim street As String = Parser.GetAddress(addressInfo)

        Dim result As Address = New Address
        result.PostIndex = If(Not String.IsNullOrEmpty(postIndex), postIndex.Trim(), String.Empty)
        result.Subject = If(Not String.IsNullOrEmpty(region), region.Trim(), String.Empty)
        result.City = If(Not String.IsNullOrEmpty(city), city.Trim(), String.Empty)
        result.Street = If(Not String.IsNullOrEmpty(street), street.Trim(), String.Empty)
        ' A subject with no known region code yields Nothing, which the next lines turn into an
        ' empty string.
        result.RegionCode = RegionAddressHelper.CodeByRegion(result.Subject, False)

        If result.RegionCode Is Nothing Then
            result.RegionCode = String.Empty
        End If

        ' The readable form is built only when all four parts were found. For example, an input
        ' without a postcode keeps the original text as AddressString.
        If Not String.IsNullOrEmpty(result.PostIndex) AndAlso
            Not String.IsNullOrEmpty(result.Subject) AndAlso
            Not String.IsNullOrEmpty(result.City) AndAlso
            Not String.IsNullOrEmpty(result.Street) Then

            result.AddressString = result.ToReadblestring()
        Else
            result.AddressString = addressInfo
        End If

        Return result
    End Function

#Region "Log"
    ''' <summary>
    ''' Lines are prefixed with the debtor name when one is known, so all entries for one
    ''' registration run can be grouped in the log.
    ''' </summary>
    Private Sub LogMessage(ByVal debtorName As String, ByVal message As String)
        If Not String.IsNullOrEmpty(debtorName) Then
            s_logger.InfoFormat("Регистрация процедуры ""{0}""  -  {1}", debtorName, message)
        Else
            s_logger.InfoFormat("Регистрация процедуры  -  {0}", message)
        End If
    End Sub

    Private Sub LogMessage(ByVal debtorName As String, ByVal format As String, ParamArray args() As Object)
        ' String.Format throws FormatException if the format has more placeholders than args
        ' supplies.
        Dim message As String = String.Format(format, args)
        LogMessage(debtorName, message)
    End Sub
#End Region

End Class
End Namespace
