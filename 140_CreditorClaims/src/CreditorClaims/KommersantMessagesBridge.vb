' Supplies procedure data, operator dialogs and document saving for the IKommersantMessagesBridge
' and ISubmitionMessageProvider interfaces, drawing on the host application's business objects.
' GetInfoForSubmitionMessage reads the procedure, manager, court contact and debtor rows and
' flattens them into one SubmitionMessageInfo, using CheckProi to compute
' IsProcedureStartEqualsManagerAssign. SaveDocuments writes each generated HTML document with the
' manager's signature image into its own temp folder. It then converts the batch to .doc files in
' the chosen folder through ComBO.HtmlToWordAsMany and deletes the temp folders. Every dictionary
' CollectImages returns is meant to go to DisposeImages, and the _stopGenerate flag is read
' between the steps of SaveDocuments so that a set flag ends the run with cleanup.
Imports System.IO
Imports System.Text.RegularExpressions
Imports GARTARO.Data.CS.Documents.HtmlToDocument
Imports GARTARO.Data.CS.Documents.HtmlToDocument.Base
Imports GARTARO.Documents.Core
Imports GARTARO.Documents.Domain
Imports GARTARO.MonitoringProcedures.KommersantMessages
Imports GARTARO.MonitoringProcedures.KommersantMessages.Models
Imports Interop.Datamart
Imports log4net
Imports OBVEVO.Common
Imports OBVEVO.Data
Imports OBVEVO.Data.ManagerProcedure.Controllers
Imports OBVEVO.Domain
Imports OBVEVO.Domain.Mails
Imports OBVEVO.Domain.ManagerProcedure
Imports OBVEVO.Reports.BO
Imports OBVEVO.UIBase

Namespace CreditorClaims

    Public Class KommersantMessagesBridge
        Implements IKommersantMessagesBridge, ISubmitionMessageProvider

        Private ReadOnly _log As ILog = LogManager.GetLogger(GetType(KommersantMessagesBridge)) ' log of this class
        ' <summary>
        ' Признак того, нужно ли останавливать генерацию документов.
        ' </summary>
        Private _stopGenerate As Boolean = False

        ''' <summary>
        ''' One converter instance is reused for every document that SaveHtmlDocument writes.
        ''' </summary>
        Private _htmlConverter As New PrintHtmlDocument
        Private Const MaxRowCount As Integer = 100
        ''' <summary>Максимальная высота/ширина</summary>
        ''' <remarks></remarks>
        Private Const MaxSize As Integer = 100

        ''' <summary>
        ''' Возвращает информацию необходимую для генерации сообщений
        ''' </summary>
        ''' <param name="mpId">id процедуры</param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function GetInfoForSubmitionMessage(ByVal mpId As Guid) As GARTARO.Documents.Domain.SubmitionMessageInfo Implements ISubmitionMessageProvider.GetInfoForSubmitionMessage
            ' Each lookup takes the first row or Nothing; a missing manager, court contact or
            ' debtor row leaves the matching fields at the defaults set below.
            Dim ProcedureInfo = BO.ManagerProcedureBO.GetByManProcId(mpId).ManagerProcedure.FirstOrDefault
            Dim ManInfo = BO.ManagerBO.GetById(ProcedureInfo.manager_id).Manager.FirstOrDefault
            Dim ctInfo = BO.ContactBO.GetById(ProcedureInfo.contact_id, Nothing).Contact.FirstOrDefault
            Dim DeptInfo = BO.DeptorBO.GetById(ProcedureInfo.deptor_id).Deptor.FirstOrDefault


            ' DateTime.MinValue marks an unknown date in every date field here; CheckProi compares
            ' dates against Nothing, which for Date is that same MinValue.
            Dim CloseDate As DateTime = DateTime.MinValue
            Dim ProcedureStart As DateTime = DateTime.MinValue
            Dim ProcedureStartResolute As DateTime = DateTime.MinValue
            Dim ManagerAssign As DateTime = DateTime.MinValue
            Dim ManagerAssignResolute As DateTime = DateTime.MinValue
            Dim CaseNumber As String = String.Empty
            Dim BeginFoundationType As DocumentOnInproductionProcedure
            Dim AssignFoundtaionType As DocumentOnInproductionProcedure
            Dim BeginFoundationCourt As String = String.Empty
            Dim AssignFoundationCourt As String = String.Empty
            Dim managerIsActing = False


            If Not ProcedureInfo Is Nothing Then
                ' The close date is the publication date plus two calendar months; AddMonths
                ' clamps the day, so a publication on day 31 of a month followed two months later
                ' by a 30-day month closes on day 30.
                CloseDate = If(ProcedureInfo.Ispublication_dateNull, DateTime.MinValue, ProcedureInfo.publication_date.AddMonths(2))
                ProcedureStart = If(ProcedureInfo.Isprocedure_startNull, DateTime.MinValue, ProcedureInfo.procedure_start)
                ProcedureStartResolute = If(ProcedureInfo.Isproc_start_resoluteNull, DateTime.MinValue, ProcedureInfo.proc_start_resolute)
                ManagerAssign = ProcedureInfo.assigned_manager_date
                ManagerAssignResolute = If(ProcedureInfo.Isassigned_manager_resoluteNull, DateTime.MinValue, ProcedureInfo.assigned_manager_resolute)
                ' Without a verdict id the case number is Nothing, not an empty string.
                CaseNumber = If(ProcedureInfo.Isverdict_idNull, Nothing, ProcedureInfo.verdict_id)
                BeginFoundationType = ProcedureInfo.beginFoundation
                BeginFoundationCourt = If(ProcedureInfo.Isbegin_foundation_courtNull, String.Empty, ProcedureInfo.begin_foundation_court)
                AssignFoundtaionType = ProcedureInfo.appointFoundation
                AssignFoundationCourt = If(ProcedureInfo.Isappoint_foundation_courtNull, String.Empty, ProcedureInfo.appoint_foundation_court)
                managerIsActing = ProcedureInfo.is_iomanager

            End If

            ' The last argument is True only when the procedure's type Guid equals the Guid of
            ' CompetitiveProceedingsNew, which switches CheckProi to its Solution rule.
            Dim IsProcedureStartEqualsManagerAssign As Boolean = CheckProi(ProcedureStart, ManagerAssign, BeginFoundationCourt, AssignFoundationCourt, BeginFoundationType, AssignFoundtaionType, ProcedureStartResolute, ManagerAssignResolute, DBCommon.GetGuid(DBCommon.GetProcedureType(ProcedureInfo.procedure_id, Nothing)).Equals(DBCommon.GetGuid(DBCommon.ManagerProcedureType.CompetitiveProceedingsNew)))

            Dim ManName As String = String.Empty
            Dim ManINN As String = String.Empty
            Dim ManSNILS As String = String.Empty
            Dim ManCorrespondenceAddress As String = String.Empty
            Dim ManMembType As String = String.Empty
            Dim SRO_INN As String = String.Empty
            Dim SRO_OGRN As String = String.Empty
            Dim SRO_Address As String = String.Empty
            ' StringUtils.FullName builds the manager name from first, middle and last name, with
            ' each null part passed as empty.
            If Not ManInfo Is Nothing Then
                ManName = StringUtils.FullName(If(ManInfo.IsfirstnameNull, String.Empty, ManInfo.firstname),
                                               If(ManInfo.IsmiddlenameNull, String.Empty, ManInfo.middlename),
                                               If(ManInfo.IslastnameNull, String.Empty, ManInfo.lastname))
                ManINN = If(ManInfo.IsinnNull(), String.Empty, ManInfo.inn)
                ManSNILS = If(ManInfo.IssnilsNull(), String.Empty, ManInfo.snils)
                ManCorrespondenceAddress = If(ManInfo.Isc_addressNull, String.Empty, ManInfo.c_address)
                ManMembType = If(ManInfo.IsmemberofNull, String.Empty, ManInfo.memberof)
                SRO_INN = If(ManInfo.Issro_innNull, String.Empty, ManInfo.sro_inn)
                SRO_OGRN = If(ManInfo.Issro_ogrnNull, String.Empty, ManInfo.sro_ogrn)
                SRO_Address = If(ManInfo.Issro_addressNull, String.Empty, ManInfo.sro_address)
            End If

            Dim NextCourtSessionDate As DateTime = DateTime.MinValue
            'Адрес суда
            Dim CourtAddres As String = String.Empty
            'Наименование суда
            Dim CourtName As String = String.Empty
            ' Court name and address come from the contact row; the next session date is read only
            ' when that contact exists, so otherwise it stays MinValue.
            If Not ctInfo Is Nothing Then
                CourtName = If(ctInfo.IslastnameNull, String.Empty, ctInfo.lastname)
                NextCourtSessionDate = If(ProcedureInfo.Isnext_session_dateNull, DateTime.MinValue, ProcedureInfo.next_session_date)
                CourtAddres = StringUtils.GetFullAddress(If(ctInfo.Ispost_indexNull, String.Empty, ctInfo.post_index),
                                                         If(ctInfo.Isregion1Null, String.Empty, ctInfo.region1),
                                                         If(ctInfo.IscityNull, String.Empty, ctInfo.city),
                                                         If(ctInfo.Isa_addressNull, String.Empty, ctInfo.a_address))
            End If


            'Имя должника - организации
            Dim DeptorName As String = String.Empty
            Dim DeptorOGRN As String = String.Empty
            Dim DeptorINN As String = String.Empty
            Dim DeptorSNILS As String = String.Empty
            Dim DeptorPlaceBrith As String = String.Empty
            Dim DeptorDateBrith As DateTime = DateTime.MinValue
            Dim DeptorRegisterAddres As String = String.Empty
            Dim DeptorFacticalAddres As String = String.Empty
            Dim DeptorDeregisteredDueDeath As Boolean = False
            Dim DeptorSex As Debtor.Sex
            Dim DeptorPrevious_fio_list As String = String.Empty
            Dim deptorDeclensionId As Guid = Guid.Empty

            If Not DeptInfo Is Nothing Then
                DeptorName = If(DeptInfo.IsnameNull, String.Empty, DeptInfo.name)
                DeptorOGRN = If(DeptInfo.IsogrnNull, String.Empty, DeptInfo.ogrn)
                DeptorINN = If(DeptInfo.IsinnNull, String.Empty, DeptInfo.inn)
                DeptorSNILS = If(DeptInfo.IssnilsNull, String.Empty, DeptInfo.snils)
                DeptorPlaceBrith = If(DeptInfo.Isplace_birthNull, String.Empty, DeptInfo.place_birth)
                DeptorDateBrith = If(DeptInfo.Isdate_birthNull, DateTime.MinValue, DeptInfo.date_birth)
                ' The registration address uses the first set of address columns, and the actual
                ' address uses the second set, whose names end in 2.
                DeptorRegisterAddres = StringUtils.GetFullAddress(If(DeptInfo.Ispost_indexNull, String.Empty, DeptInfo.post_index),
                                                  If(DeptInfo.Isregion1Null, String.Empty, DeptInfo.region1),
                                                  If(DeptInfo.IscityNull, String.Empty, DeptInfo.city),
                                                  If(DeptInfo.Isa_addressNull, String.Empty, DeptInfo.a_address))
                DeptorFacticalAddres = StringUtils.GetFullAddress(If(DeptInfo.Ispost_index2Null, String.Empty, DeptInfo.post_index2),
                                                  If(DeptInfo.Isregion2Null, String.Empty, DeptInfo.region2),
                                                  If(DeptInfo.Iscity2Null, String.Empty, DeptInfo.city2),
                                                  If(DeptInfo.Isa_address2Null, String.Empty, DeptInfo.a_address2))
                DeptorDeregisteredDueDeath = DeptInfo.deregistred
                ' The stored sex value is cast straight to Debtor.Sex; when there is no debtor row
                ' DeptorSex keeps the enum's default zero value.
                DeptorSex = CType(DeptInfo.sex, Debtor.Sex)
                If Not DeptInfo.Isprevious_fio_listNull Then
                    ' Previous names are formulated only when the list column is set; otherwise
                    ' the formulation stays empty.
                    DeptorPrevious_fio_list = BO.Deptor.PreviousFIOFormulation.GetFullFormulation(DeptInfo, False)
                End If
                ' Guid.Empty stands for no declension record.
                deptorDeclensionId = If(DeptInfo.Isdeclension_idNull, Guid.Empty, DeptInfo.declension_id)
            End If


            Return New GARTARO.Documents.Domain.SubmitionMessageInfo() With {
                .CloseDate = CloseDate,
                .CorrespondenceAddres = ManCorrespondenceAddress,
                .CourtDate = NextCourtSessionDate,
                .CourtAddres = CourtAddres,
                .CourtName = CourtName,
                .ProcedureStart = ProcedureStart,
                .ProcedureStartResolute = ProcedureStartResolute,
                .ManagerAssign = ManagerAssign,
                .ManagerAssignResolute = ManagerAssignResolute,
                .CaseNumber = CaseNumber,
                .DebtorName = DeptorName,
                .DebtorDeclensionId = deptorDeclensionId,
                .PreviousFiosFormulation = DeptorPrevious_fio_list,
                .DebtorSex = DeptorSex,
                .DebtorOGRN = DeptorOGRN,
                .DebtorINN = DeptorINN,
                .DebtorSNILS = DeptorSNILS,
                .PlaceBirth = DeptorPlaceBrith,
                .DateBirth = DeptorDateBrith,
                .RegisterAddres = DeptorRegisterAddres,
                .FacticalAddres = DeptorFacticalAddres,
                .IsDeregisteredDueDeath = DeptorDeregisteredDueDeath,
                .ManagerName = ManName,
                .IsActing = managerIsActing,
                .ManagerINN = ManINN,
                .ManagerSNILS = ManSNILS,
                .MembershipName = ManMembType,
                .MembershipINN = SRO_INN,
                .MembershipOGRN = SRO_OGRN,
                .MembershipAddress = SRO_Address,
                .BeginFoundationType = BeginFoundationType,
                .AssignFoundtaionType = AssignFoundtaionType,
                .BeginFoundationCourt = BeginFoundationCourt,
                .AssignFoundationCourt = AssignFoundationCourt,
                .IsProcedureStartEqualsManagerAssign = IsProcedureStartEqualsManagerAssign
            }
        End Function

        ''' <summary>
        ''' Decides whether bankruptcy start and manager assignment match. Two assignment types
        ''' short-circuit to True; otherwise resolution dates are compared when both are known,
        ''' plain dates when neither is, and a half-known pair gives False. Example: no resolution
        ''' dates, equal start and assign dates, equal courts and equal types give True; changing
        ''' only the assign court gives False.
        ''' </summary>
        Private Function CheckProi(bankruptcyStartDate As Date, managerAssignDate As Date, beginFoundationCourt As String, assignFoundationCourt As String, beginFoundationType As DocumentOnInproductionProcedure,
                                   assignFoundtaionType As DocumentOnInproductionProcedure, Optional bankruptcyStartResolutionDate As Date = Nothing, Optional managerAssignResolutionDate As Date = Nothing,
                                   Optional isPersonBankruptcy As Boolean = False) As Boolean
            ' Aforemention counts as a match only when isPersonBankruptcy is False, and Solution
            ' only when it is True.
            If assignFoundtaionType = OBVEVO.Domain.ManagerProcedure.DocumentOnInproductionProcedure.Aforemention AndAlso Not isPersonBankruptcy Then
                Return True
            ElseIf isPersonBankruptcy AndAlso assignFoundtaionType = OBVEVO.Domain.ManagerProcedure.DocumentOnInproductionProcedure.Solution Then
                Return True
            ElseIf bankruptcyStartResolutionDate <> Nothing AndAlso managerAssignResolutionDate <> Nothing Then
                ' With both resolution dates set, those dates, the two courts and the two
                ' foundation types must all be equal.
                Return bankruptcyStartResolutionDate = managerAssignResolutionDate AndAlso beginFoundationCourt = assignFoundationCourt AndAlso beginFoundationType = assignFoundtaionType
            ElseIf bankruptcyStartResolutionDate = Nothing AndAlso managerAssignResolutionDate = Nothing Then
                ' With neither resolution date set, the plain start and assignment dates take
                ' their place in the same three-way comparison.
                Return bankruptcyStartDate = managerAssignDate AndAlso beginFoundationCourt = assignFoundationCourt AndAlso beginFoundationType = assignFoundtaionType
            Else
                Return False
            End If
        End Function

        ''' <summary>
        ''' Отображение информации оператору
        ''' </summary>
        ''' <param name="message">Текст сообщения</param>
        ''' <param name="owner">Родительское окно</param>
        ''' <remarks></remarks>
        Public Sub ShowAlert(ByVal message As String, ByVal owner As IWin32Window) Implements IKommersantMessagesBridge.ShowAlert
            Alert.Info(owner, message)
        End Sub

        ''' <summary>
        ''' Отображение запроса на подтверждение операций
        ''' </summary>
        ''' <param name="message">Текст сообщения</param>
        ''' <param name="owner">Родительское окно</param>
        ''' <returns>Признак, что оператор нажал Да</returns>
        ''' <remarks></remarks>
        Public Function ShowDialog(ByVal message As String, ByVal owner As IWin32Window) As Boolean Implements IKommersantMessagesBridge.ShowDialog
            ' Returns True only when the operator answers Yes.
            Return Alert.YesNo(owner, message)
        End Function

        ''' <summary>
        ''' Загрузка информации об объявлении
        ''' </summary>
        ''' <param name="mpId">Id процедуры</param>
        ''' <returns>Модель данных процедуры</returns>
        ''' <remarks></remarks>
        Public Function GetApplicationInfo(ByVal mpId As Guid) As ApplicationKommersantModel Implements IKommersantMessagesBridge.GetApplicationInfo
            ' Stays Nothing when the procedure row is missing, so callers get a Nothing model in
            ' that case.
            Dim application As ApplicationKommersantModel = Nothing
            Dim ProcedureInfo = BO.ManagerProcedureBO.GetByManProcId(mpId).ManagerProcedure.FirstOrDefault
            If Not ProcedureInfo Is Nothing Then
                ' Manager and debtor details are loaded by the ids held on the procedure row, and
                ' procedure details by mpId.
                Dim managerInfo = BO.ManagerBO.GetManagerInfo(ProcedureInfo.manager_id)
                Dim deptorInfo = BO.DeptorBO.GetDebtorInfo(ProcedureInfo.deptor_id)
                Dim managerProcedureInfo = OBVEVO.Data.BO.ManagerProcedureBO.GetManagerProcedureInfo(mpId)
                application = New ApplicationKommersantModel With {.Debtor = deptorInfo, .Manager = managerInfo, .ManagerProcedure = managerProcedureInfo}
            End If
            Return application
        End Function

        ''' <summary>
        ''' Путь до папки с сообщениями указанной процедуры
        ''' </summary>
        ''' <param name="mpId">Id процедуры</param>
        ''' <returns>Путь до папки</returns>
        ''' <remarks></remarks>
        Public Function GetProcedurePath(ByVal mpId As Guid) As String Implements IKommersantMessagesBridge.GetProcedurePath
            Return BO.FileStorageBO.GetFolderByManProcId(mpId, Nothing)
        End Function

        Public Function GetRootPath() As String Implements IKommersantMessagesBridge.GetRootPath
            ' Also serves as the fallback start folder in OpenFolderDialog.
            Return Settings.Instance.AConnectedFMRoot
        End Function

        ''' <summary>
        ''' Выбор папки сохранения заявлений
        ''' </summary>
        ''' <param name="selectedPath">Содержит путь к папке</param>
        ''' <returns>Содержит путь к папке </returns>
        ''' <remarks></remarks>
        Public Function OpenFolderDialog(ByVal selectedPath As String, ByVal owner As IWin32Window) As String Implements IKommersantMessagesBridge.OpenFolderDialog
            Try
                Dim dialog As New OBVEVO.Common.CS.UI.Dialogs.FolderBrowserDialogEx() With {
                    .ShowEditbox = True,
                    .ShowNewFolderButton = True,
                    .Title = "Выбор папки",
                    .RootFolder = Environment.SpecialFolder.MyComputer
                }
                'Папка будет такая же, как в предыдущий раз
                If Directory.Exists(selectedPath) Then
                    dialog.SelectedPath = selectedPath
                Else
                    ' When the previous folder no longer exists, the dialog starts at the
                    ' configured root path.
                    dialog.SelectedPath = GetRootPath()
                End If
                dialog.StartPosition = FormStartPosition.CenterParent
                ' On Cancel the method falls through and returns selectedPath unchanged, even when
                ' that folder does not exist.
                If dialog.ShowDialog(owner) = DialogResult.OK Then
                    Return dialog.SelectedPath
                End If
            Catch ex As Exception
                Throw ex
            End Try
            Return selectedPath
        End Function

        ''' <summary>
        ''' Проверка, что у прикрепленного менеджера задана подпись
        ''' </summary>
        ''' <param name="mpId">Id процедуры</param>
        ''' <returns>True - подпись задана. False - не задана</returns>
        Public Function IsManagerHasSign(ByVal mpId As Guid) As Boolean Implements IKommersantMessagesBridge.IsManagerHasSign
            ' True exactly when CollectImages found a sign image for the procedure's manager; the
            ' images are disposed at once because only their presence matters, and disposing does
            ' not clear the reference checked below.
            Dim images = CollectImages(mpId)
            DisposeImages(images)
            Return images IsNot Nothing
        End Function

        ''' <summary>
        ''' Отправка статистики использования в Датамарт
        ''' </summary>
        ''' <param name="section">Секция справочника "Способ поступления/подачи заявки"</param>
        ''' <remarks></remarks>
        Public Sub SendStatisticToDatamart(ByVal section As Integer) Implements IKommersantMessagesBridge.SendStatisticToDatamart
            ' DirectCast throws InvalidCastException if the controller instance does not implement
            ' MainController.
            Dim controller = DirectCast(AMABaseController.Instance, MainController)
            ' CType from Integer to an enum does not check the range, so a number outside
            ' DMStatisticSections passes through as is.
            Dim statisticSection = CType(section, DMStatisticSections)
            controller.DoSendStatisticToDatamart(statisticSection, Nothing)
        End Sub

        ''' <summary>
        ''' Функция для получения системного идентификатора процедуры по идентификатору менеджерской процедуры 
        ''' </summary>
        ''' <param name="mpId"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function GetSystemProcedureId(ByVal mpId As Guid) As Guid Implements ISubmitionMessageProvider.GetSystemProcedureId
            ' Returns the Guid of the procedure type looked up for mpId.
            Return DBCommon.GetGuid(DBCommon.GetProcedureType(mpId, Nothing))
        End Function

        ''' <summary>
        ''' Converts each HTML document, keyed by its target file name, into a .doc in
        ''' generationSettings.PathToSave. models must hold at least as many entries as documents,
        ''' in the same order, because the n-th document takes its signature from the n-th model's
        ''' procedure. With fewer models data(index) throws and the catch turns that into False, and
        ''' a cancelled run also returns False after cleanup.
        ''' </summary>
        Public Function SaveDocuments(documents As Dictionary(Of String, String), generationSettings As ApplicationGenerationSettings, models As List(Of ApplicationGenerationModel)) As Boolean Implements IKommersantMessagesBridge.SaveDocuments
            Dim result = True

            ' Clears any earlier cancellation so this run starts uncancelled.
            _stopGenerate = False

            Dim data = models.ToArray
            Dim dictToConvert As IDictionary(Of String, String)

            Try
                'Был вызван Cancel
                If _stopGenerate Then
                    Return False
                End If

                dictToConvert = New Dictionary(Of String, String)
                Dim index = 0
                For Each toSave In documents
                    'получаем id процедуры, на текущей позиции. 
                    Dim nextProcecdure = data(index).Procedure.ManprocId
                    ' The signature is loaded per document because documents can belong to
                    ' different procedures; the images are disposed right after the HTML is
                    ' written.
                    Dim images = CollectImages(nextProcecdure)

                    Dim path = SaveHtmlDocument(toSave.Value, toSave.Key, images)
                    DisposeImages(images)

                    'Сохраняем в одно хранилище. Проверяем на уникальность имени.
                    Dim docName = toSave.Key & ".doc"
                    Dim filePath = IO.Path.Combine(generationSettings.PathToSave, docName)
                    ' Maps the temp HTML path to the final .doc path; SafeFilePath picks a free
                    ' name, so an existing Claim.doc leads to Claim_1.doc, then Claim_2.doc.
                    dictToConvert.Add(path, SafeFilePath(filePath))
                    index += 1
                    If Me._stopGenerate Then
                        ' Stopping here leaves dictToConvert holding only the documents already
                        ' written, which is exactly what the cleanup below removes.
                        Exit For
                    End If
                Next


                'Прервали генерацию
                If _stopGenerate Then
                    ' Before conversion only temp folders exist, so deleting them undoes the run.
                    DeleteFiles(dictToConvert.Keys.Where(Function(f) File.Exists(f)), True)
                    Return False
                End If

                'Создание директории для сохранения, есть ли такая директория
                Directory.CreateDirectory(generationSettings.PathToSave)

                'Получаем список файлов в формате doc
                ComBO.HtmlToWordAsMany(dictToConvert, True, Function() _stopGenerate, Nothing)

                'Прервали генерацию
                If _stopGenerate Then
                    ' After conversion a cancel also removes any .doc files already produced;
                    ' those are deleted one by one with deleteFolder False because their folder is
                    ' the user's target folder.
                    DeleteFiles(dictToConvert.Keys.Where(Function(f) File.Exists(f)), True)
                    DeleteFiles(dictToConvert.Values.Where(Function(f) f IsNot Nothing AndAlso File.Exists(f)), False)
                    Return False
                End If

                'Удаляем созданные нами файлы
                DeleteFiles(dictToConvert.Keys.Where(Function(f) File.Exists(f)), True)

                If generationSettings.OpenAfterSave Then
                    ' Opens Explorer with the last converted file selected; with no documents Last
                    ' throws and the catch returns False.
                    System.Diagnostics.Process.Start("explorer.exe", "/select, """ & dictToConvert.Values.Last & """")
                End If
            Catch ex As Exception
                ' Any exception, including PathTooLongException from SafeFilePath, is reported
                ' only as a False result.
                result = False
            End Try
            Return result
        End Function

        Public Sub CreateNewMailOut(ByVal mailOutInfo As MailOutInfo) Implements IKommersantMessagesBridge.CreateNewMailOut
            ' The mail entry is saved through a MailOutManager created for the procedure named in
            ' mailOutInfo.
            Dim manager = New MailOutManager(Nothing, mailOutInfo.ManProcId)
            manager.SaveMailOutInfo(mailOutInfo, Nothing, True)
        End Sub

        ''' <summary>
        ''' Удаление созданных нами файлов.
        ''' </summary>
        ''' <param name="paths">Пути, которые нужно удалить</param>
        ''' <param name="deleteFolder">Удалять папку, в которой лежит файл?</param>
        ''' <remarks></remarks>
        Private Sub DeleteFiles(paths As IEnumerable(Of String), Optional deleteFolder As Boolean = True)
            ' Each path is handled in its own Try, so a failed deletion is logged and the rest
            ' still run. With deleteFolder True the whole folder holding the file is removed
            ' recursively, which fits the per-document temp folders from SaveHtmlDocument.
            If paths.Any Then
                For Each filePath In paths
                    Try
                        'Удаляем папку, в которой лежит файл
                        If deleteFolder Then
                            Directory.Delete(Path.GetDirectoryName(filePath), True)
                        Else
                            File.Delete(filePath)
                        End If
                    Catch ex As Exception
                        _log.ErrorFormat("Ошибка при попытке удалить {0}: {1}" _
                                                      , If(deleteFolder, "папку", "файл"), ex.Message)
                    End Try
                Next

            End If
        End Sub


        ''' <summary>
        ''' Сохраняет Html объявления
        ''' </summary>
        ''' <param name="html">Содержимое Html страницы</param>
        ''' <param name="fileName">Наименование нового файла</param>
        ''' <param name="images">Изображения документа</param>
        ''' <returns>Путь к сохраненному объявлению</returns>
        ''' <remarks></remarks>
        Private Function SaveHtmlDocument(html As String, fileName As String _
                                           , images As Dictionary(Of String, ImageWithSizeInfo)) As String
            ' Each document gets its own temp folder named after its file name, so key Claim gives
            ' Claim.html inside folder Claim. ChangeExtension replaces an existing extension, so
            ' Claim.v1 gives Claim.html inside folder Claim.v1.
            Dim folderPath As String = Path.Combine(Path.GetTempPath(), fileName)
            fileName = Path.ChangeExtension(fileName, ".html")
            ' The returned path becomes the dictionary key in SaveDocuments and is later deleted
            ' together with its folder.
            Return _htmlConverter.WriteDocument(html, folderPath, fileName, images)
        End Function

        ''' <summary>
        ''' Проверяет наличие файла с указанным путем и если файл с таким же путем существует то 
        ''' попробует его переименовать: 
        ''' </summary>
        ''' <param name="filePath">путь файла с именем(Приоритетно)</param>
        ''' <returns>Новое путь к файлу, если совпадение имен было</returns>
        ''' <remarks></remarks>
        Private Function SafeFilePath(filePath As String) As String
            Dim counter As Integer = 0
            Dim result As String = filePath
            Dim folderPath As String = Path.GetDirectoryName(filePath)
            Dim fileName As String = Path.GetFileNameWithoutExtension(filePath)
            Dim extension As String = Path.GetExtension(filePath)
            ' An eight-digit suffix after an underscore is split off and put back before the
            ' counter, so name_12345678.doc becomes name_12345678_1.doc.
            Dim dateRegex As New Regex("_(\d{8})$")
            Dim dateMatch As Match = dateRegex.Match(fileName)
            Dim baseName As String = If(dateMatch.Success, fileName.Substring(0, dateMatch.Index), fileName)
            Dim dateSuffix As String = If(dateMatch.Success, dateMatch.Value, "")

            ' The counter grows until a free name is found; when nothing exists at the original
            ' path, it is returned unchanged.
            Do While File.Exists(result)
                counter += 1
                result = Path.Combine(folderPath, String.Format("{0}{1}_{2}{3}", baseName, dateSuffix, counter, extension))
            Loop

            'таких случаев нет и не должно быть, просто страховка 
            If String.IsNullOrEmpty(result) Then Throw New Exception("Путь не может быть пустым")

            ' Paths over 255 characters are refused with a message asking for a shorter folder.
            If result.Length > 255 Then Throw New PathTooLongException("Слишком длинный путь: " & result & ". Выберите более короткий путь до папки.")

            Return result
        End Function

        ''' <summary>
        ''' Собираем все картинки
        ''' </summary>
        ''' <param name="mpId">Id Процедуры</param>
        ''' <returns>Список изображений</returns>
        ''' <remarks></remarks>
        Private Function CollectImages(mpId As Guid) As Dictionary(Of String, ImageWithSizeInfo)
            ' Nothing means no signature, because the procedure, the manager or the sign image is
            ' missing.
            Dim images As Dictionary(Of String, ImageWithSizeInfo) = Nothing

            Dim procedure = BO.ManagerProcedureBO.GetByManProcId(mpId).ManagerProcedure.FirstOrDefault
            If Not procedure Is Nothing Then
                Dim manager = BO.ManagerBO.GetById(procedure.manager_id).Manager.FirstOrDefault
                If Not manager Is Nothing Then
                    If Not manager.Issign_imageNull Then
                        images = New Dictionary(Of String, ImageWithSizeInfo)
                        'Create a image object
                        Dim imageFile As Image = Image.FromStream(New MemoryStream(manager.sign_image))
                        Dim sourceImage = imageFile
                        Dim maxWidth = MaxSize
                        Dim maxHeight = MaxSize
                        Dim proportionalSize As New Size
                        Dim scale As Double
                        ' The size computed for a MaxSize by MaxSize bound is stored alongside the
                        ' unscaled Image, not a resized copy.
                        proportionalSize = OBVEVO.Reports.GeneratorUtil.ProportionalScaleImage(sourceImage, maxWidth, maxHeight, scale)
                        ' Only one entry, under manager_sign.png, is ever added.
                        images.Add("manager_sign.png", New ImageWithSizeInfo With {
                                                        .Image = imageFile,
                                                        .ProportionalSize = proportionalSize
                                                        })
                    End If
                End If

            End If

            Return images
        End Function

        ''' <summary>
        ''' Освобождает изображения, полученные из CollectImages
        ''' </summary>
        Private Sub DisposeImages(images As Dictionary(Of String, ImageWithSizeInfo))
            ' Accepts the Nothing that CollectImages returns when there is no signature.
            If images Is Nothing Then Return
            For Each info In images.Values
                If info.Image IsNot Nothing Then info.Image.Dispose()
            Next
        End Sub


    End Class
End Namespace
