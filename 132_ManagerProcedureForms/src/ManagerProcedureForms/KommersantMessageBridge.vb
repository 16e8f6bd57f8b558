' Connects the Kommersant message and submission-message features to the host's data and UI. For a
' procedure id it reads the procedure, manager, court contact and debtor rows and flattens them
' into SubmitionMessageInfo, and it builds ApplicationKommersantModel from the domain info
' objects. SaveDocuments turns generated HTML into Word files: each HTML is written to a temporary
' folder with the manager's signature from GetSignedItems, given a free target name by
' GetFileName, and converted in one batch, after which the temporary folders are removed. The
' _cancelRequested flag is reset at the start of each save and checked between steps; when it is
' set, temporary files and any converted documents are deleted and False is returned. The
' remaining members pass alerts, dialogs, paths and statistics through to the host application.
Imports System.IO
Imports System.Text.RegularExpressions
Imports GARTARO.Documents.Core
Imports GARTARO.Documents.Domain
Imports GARTARO.MonitoringProcedures
Imports GARTARO.MonitoringProcedures.KommersantMessages.Models
Imports OBVEVO.Common
Imports OBVEVO.Data
Imports OBVEVO.Data.BO
Imports OBVEVO.Domain
Imports OBVEVO.Domain.ManagerProcedure
Imports OBVEVO.Interop

Namespace ManagerProcedureForms
Public Class KommersantMessageBridge
    Implements KommersantMessages.IKommersantMessagesBridge, ISubmitionMessageProvider

    ''' <summary>
    ''' Used only by DeleteFiles, to record failures to remove output.
    ''' </summary>
    Private ReadOnly log As log4net.ILog = log4net.LogManager.GetLogger(GetType(KommersantMessageBridge))

    ''' <summary>
    ''' Reset to False at the start of SaveDocuments and read after each document, after conversion
    ''' and by the converter's cancel callback; a True value stops the save and triggers cleanup.
    ''' </summary>
    Private _cancelRequested As Boolean = False
    ''' <summary>
    ''' Shared writer that SaveTemporaryDocument uses to put each HTML document and its images on
    ''' disk.
    ''' </summary>
    Private htmlToWordConverter As New GARTARO.Data.CS.Documents.HtmlToDocument.PrintHtmlDocument
    ''' <summary>
    ''' Bounding box for the scaled signature image in GetSignedItems.
    ''' </summary>
    Private Const IMAGE_WIDTH As Integer = 100
    Private Const IMAGE_HEIGHT As Integer = 100


    ''' <summary>
    ''' Gathers everything a submission message needs for one procedure into a single object. Null
    ''' columns and missing rows mostly become String.Empty, DateTime.MinValue, Guid.Empty or False
    ''' rather than failing, so callers should test for those defaults.
    ''' </summary>
    Public Function GetInfoForSubmitionMessage(documentId As Guid) As GARTARO.Documents.Domain.SubmitionMessageInfo Implements ISubmitionMessageProvider.GetInfoForSubmitionMessage

        ' The procedure row drives the other lookups: its manager_id, contact_id and deptor_id
        ' select the manager profile, the court contact and the debtor.
        Dim mpdr As ManagerProcedureDS.ManagerProcedureRow = ManagerProcedureBO.GetByManProcId(documentId).ManagerProcedure.FirstOrDefault()

        Dim userProfile As ManagerDS.ManagerRow = ManagerBO.GetById(mpdr.manager_id).Manager.FirstOrDefault()
        Dim contactRow As ContactDS.ContactRow = ContactBO.GetById(mpdr.contact_id, Nothing, Nothing).Contact.FirstOrDefault()
        Dim deptor As DeptorDS.DeptorRow = DeptorBO.GetById(mpdr.deptor_id).Deptor.FirstOrDefault()

        ' DateTime.MinValue is the 'not set' marker for every date in the result, and
        ' CheckProcedureStartEqualsAssigned depends on that marker.
        Dim publicationDate As DateTime = DateTime.MinValue
        Dim procedureStart As DateTime = DateTime.MinValue
        Dim procStartResolution As DateTime = DateTime.MinValue
        Dim managerAssignDate As DateTime = DateTime.MinValue
        Dim managerAssignResolution As DateTime = DateTime.MinValue
        Dim caseNumber As String = String.Empty
        Dim procBeginFoundation As DocumentOnInproductionProcedure
        Dim procBeginFoundCourt As String = String.Empty
        Dim procAssignFoundation As DocumentOnInproductionProcedure
        Dim procAssignFoundCourt As String = String.Empty
        Dim isMonitoring As Boolean = False

        If mpdr IsNot Nothing Then
            ' CloseDate is two calendar months after the publication date, not the date itself;
            ' AddMonths keeps the day number and clamps it to the last day of a shorter month, so
            ' the 31st becomes the 30th when the target month has 30 days.
            publicationDate = If(mpdr.Ispublication_dateNull, DateTime.MinValue, mpdr.publication_date.AddMonths(2))
            procedureStart = If(mpdr.Isprocedure_startNull, DateTime.MinValue, mpdr.procedure_start)
            procStartResolution = If(mpdr.Isproc_start_resoluteNull, DateTime.MinValue, mpdr.proc_start_resolute)
            managerAssignDate = mpdr.assigned_manager_date
            managerAssignResolution = If(mpdr.Isassigned_manager_resoluteNull, DateTime.MinValue, mpdr.assigned_manager_resolute)
            ' A missing verdict id gives Nothing rather than String.Empty, so CaseNumber can be
            ' Nothing.
            caseNumber = If(mpdr.Isverdict_idNull(), Nothing, mpdr.verdict_id)
            ' The stored foundation codes are cast directly to DocumentOnInproductionProcedure,
            ' and CheckProcedureStartEqualsAssigned compares those values.
            procBeginFoundation = CType(mpdr.beginFoundation, DocumentOnInproductionProcedure)
            procBeginFoundCourt = If(mpdr.Isbegin_foundation_courtNull(), String.Empty, mpdr.begin_foundation_court)
            procAssignFoundation = CType(mpdr.appointFoundation, DocumentOnInproductionProcedure)
            procAssignFoundCourt = If(mpdr.Isappoint_foundation_courtNull(), String.Empty, mpdr.appoint_foundation_court)
            ' This flag appears in the result as IsActing.
            isMonitoring = mpdr.is_iomanager
        End If

        ' Evrono procedures use different "already equal" foundation codes in
        ' CheckProcedureStartEqualsAssigned, so the procedure type is resolved here and passed as
        ' a flag.
        Dim procedureStartEqualsAssigned As Boolean = _
            CheckProcedureStartEqualsAssigned(procedureStart,
                                              managerAssignDate,
                                              procBeginFoundCourt,
                                              procAssignFoundCourt,
                                              procBeginFoundation,
                                              procAssignFoundation,
                                              procStartResolution,
                                              managerAssignResolution,
                                              DBCommon.GetGuid(DBCommon.GetProcedureType(mpdr.procedure_id, Nothing)).Equals(DBCommon.GetGuid(DBCommon.ManagerProcedureType.CompetitiveProceedingsNew)))

        ' The membership fields (the sro variables) come from the same manager profile row as the
        ' manager's own data; the membership name comes from the memberof column.
        Dim managerName As String = String.Empty
        Dim managerInn As String = String.Empty
        Dim managerSnils As String = String.Empty
        Dim managerCorAddress As String = String.Empty
        Dim sroName As String = String.Empty
        Dim sroInn As String = String.Empty
        Dim sroOgrn As String = String.Empty
        Dim sroAddress As String = String.Empty


        If userProfile IsNot Nothing Then
            ' StringUtils.FullName receives first, middle and last name in that order, with each
            ' null part passed as an empty string.
            managerName = StringUtils.FullName(If(userProfile.IsfirstnameNull, String.Empty, userProfile.firstname), If(userProfile.IsmiddlenameNull, String.Empty, userProfile.middlename), If(userProfile.IslastnameNull, String.Empty, userProfile.lastname))
            managerInn = If(userProfile.IsinnNull, String.Empty, userProfile.inn)
            managerSnils = If(userProfile.IssnilsNull, String.Empty, userProfile.snils)
            managerCorAddress = If(userProfile.Isc_addressNull, String.Empty, userProfile.c_address)
            sroName = If(userProfile.IsmemberofNull, String.Empty, userProfile.memberof)
            sroInn = If(userProfile.Issro_innNull, String.Empty, userProfile.sro_inn)
            sroOgrn = If(userProfile.Issro_ogrnNull, String.Empty, userProfile.sro_ogrn)
            sroAddress = If(userProfile.Issro_addressNull, String.Empty, userProfile.sro_address)
        End If

        ' Court data is filled only when the contact row exists: the name comes from the contact's
        ' lastname column and the date from the procedure's next_session_date.
        Dim courtDate As DateTime = DateTime.MinValue
        Dim courtAddress As String = String.Empty
        Dim courtName As String = String.Empty
        If contactRow IsNot Nothing Then
            courtName = If(contactRow.IslastnameNull, String.Empty, contactRow.lastname)
            courtDate = If(mpdr.Isnext_session_dateNull(), DateTime.MinValue, mpdr.next_session_date)
            ' The address is built from postal index, region, city and street address, in that
            ' order.
            courtAddress = StringUtils.GetFullAddress(If(contactRow.Ispost_indexNull(), String.Empty, contactRow.post_index),
                                                      If(contactRow.Isregion1Null, String.Empty, contactRow.region1),
                                                      If(contactRow.IscityNull(), String.Empty, contactRow.city),
                                                      If(contactRow.Isa_addressNull(), String.Empty, contactRow.a_address))
        End If

        Dim debtorName As String = String.Empty
        Dim debtorOgrn As String = String.Empty
        Dim debtorInn As String = String.Empty
        Dim debtorSnils As String = String.Empty
        Dim debtorPlaceBirth As String = String.Empty
        Dim debtorDateBirth As DateTime = DateTime.MinValue
        Dim debtorRegisterAddress As String = String.Empty
        Dim debtorFacticalAddress As String = String.Empty
        Dim debtorIsDeregistredDueDeath As Boolean = False
        ' With no debtor row, debtorSex keeps the enum's zero value because it has no explicit
        ' initial value.
        Dim debtorSex As OBVEVO.Domain.Debtor.Sex
        Dim debtorPrevFios As String = String.Empty
        Dim debtorDeclensionId As Guid = Guid.Empty

        If deptor IsNot Nothing Then
            debtorName = If(deptor.IsnameNull, String.Empty, deptor.name)
            debtorOgrn = If(deptor.IsogrnNull, String.Empty, deptor.ogrn)
            debtorInn = If(deptor.IsinnNull, String.Empty, deptor.inn)
            debtorSnils = If(deptor.IssnilsNull, String.Empty, deptor.snils)
            debtorPlaceBirth = If(deptor.Isplace_birthNull, String.Empty, deptor.place_birth)
            debtorDateBirth = If(deptor.Isdate_birthNull, DateTime.MinValue, deptor.date_birth)
            ' The registration address uses the first set of address columns; the actual address
            ' below uses the second set, whose names end in 2.
            debtorRegisterAddress = StringUtils.GetFullAddress(If(deptor.Ispost_indexNull(), String.Empty, deptor.post_index),
                                                               If(deptor.Isregion1Null, String.Empty, deptor.region1), If(deptor.IscityNull(), String.Empty, deptor.city),
                                                               If(deptor.Isa_addressNull(), String.Empty, deptor.a_address))
            debtorFacticalAddress = StringUtils.GetFullAddress(If(deptor.Ispost_index2Null(), String.Empty, deptor.post_index2),
                                                               If(deptor.Isregion2Null, String.Empty, deptor.region2), If(deptor.Iscity2Null(), String.Empty, deptor.city2),
                                                               If(deptor.Isa_address2Null(), String.Empty, deptor.a_address2))
            debtorIsDeregistredDueDeath = deptor.deregistred
            debtorSex = deptor.sex
            ' The previous-names formulation is built only when a list of previous names is
            ' stored; otherwise it stays empty.
            If Not deptor.Isprevious_fio_listNull Then
                debtorPrevFios = OBVEVO.Data.BO.Deptor.PreviousFIOFormulation.GetFullFormulation(deptor, False)
            End If
            debtorDeclensionId = If(deptor.Isdeclension_idNull(), Guid.Empty, deptor.declension_id)
        End If

        Return New GARTARO.Documents.Domain.SubmitionMessageInfo With {
            .CloseDate = publicationDate,
            .CorrespondenceAddres = managerCorAddress,
            .CourtDate = courtDate,
            .CourtAddres = courtAddress,
            .CourtName = courtName,
            .ProcedureStart = procedureStart,
            .ProcedureStartResolute = procStartResolution,
            .ManagerAssign = managerAssignDate,
            .ManagerAssignResolute = managerAssignResolution,
            .CaseNumber = caseNumber,
            .DebtorName = debtorName,
            .DebtorDeclensionId = debtorDeclensionId,
            .PreviousFiosFormulation = debtorPrevFios,
            .DebtorSex = debtorSex,
            .DebtorOGRN = debtorOgrn,
            .DebtorINN = debtorInn,
            .DebtorSNILS = debtorSnils,
            .PlaceBirth = debtorPlaceBirth,
            .DateBirth = debtorDateBirth,
            .RegisterAddres = debtorRegisterAddress,
            .FacticalAddres = debtorFacticalAddress,
            .IsDeregisteredDueDeath = debtorIsDeregistredDueDeath,
            .ManagerName = managerName,
            .IsActing = isMonitoring,
            .ManagerINN = managerInn,
            .ManagerSNILS = managerSnils,
            .MembershipName = sroName,
            .MembershipINN = sroInn,
            .MembershipOGRN = sroOgrn,
            .MembershipAddress = sroAddress,
            .BeginFoundationType = procBeginFoundation,
            .AssignFoundtaionType = procAssignFoundation,
            .BeginFoundationCourt = procBeginFoundCourt,
            .AssignFoundationCourt = procAssignFoundCourt,
            .IsProcedureStartEqualsManagerAssign = procedureStartEqualsAssigned
        }
    End Function

    ''' <summary>
    ''' Decides whether the start data and the appointment data match. If both resolution dates are
    ''' set, they must be equal and the courts and foundations must also match. If neither is set,
    ''' the plain start and appointment dates are compared instead. If exactly one is set, the
    ''' result is False. Optional dates that are omitted default to DateTime.MinValue, which means
    ''' 'not set'.
    ''' </summary>
    Private Function CheckProcedureStartEqualsAssigned(procedureStart As DateTime, managerAssign As DateTime, beginCourt As String, assignCourt As String, beginFoundation As DocumentOnInproductionProcedure, assignFoundation As DocumentOnInproductionProcedure, Optional procedureStartResolute As DateTime = Nothing, Optional managerAssignResolute As DateTime = Nothing, Optional isEvrono As Boolean = False) As Boolean
        ' An appointment foundation of -1 (outside Evrono) or 0 (for Evrono) counts as equal without
        ' comparing anything else.
        If assignFoundation = -1 AndAlso Not isEvrono Then
            Return True
        ElseIf isEvrono AndAlso assignFoundation = 0 Then
            Return True
        End If
        ' Example: both resolutions on the same date and time, the same court text and the same
        ' foundation give True; changing only the court text gives False. DateTime equality also
        ' compares the time of day.
        If procedureStartResolute <> DateTime.MinValue AndAlso managerAssignResolute <> DateTime.MinValue Then
            Return procedureStartResolute = managerAssignResolute AndAlso beginCourt = assignCourt AndAlso beginFoundation = assignFoundation
        ElseIf procedureStartResolute = DateTime.MinValue AndAlso managerAssignResolute = DateTime.MinValue Then
            Return procedureStart = managerAssign AndAlso beginCourt = assignCourt AndAlso beginFoundation = assignFoundation
        Else
            ' Only one of the two resolution dates is known, so the pair cannot be compared and
            ' the answer is False.
            Return False
        End If
    End Function


    ''' <summary>
    ''' Both dialogs are shown through the host's Alert helper, parented to the owner window passed
    ''' in.
    ''' </summary>
    Public Sub ShowAlert(message As String, owner As IWin32Window) Implements KommersantMessages.IKommersantMessagesBridge.ShowAlert
        OBVEVO.Common.Alert.Info(owner, message)
    End Sub
    Public Function ShowDialog(message As String, owner As IWin32Window) As Boolean Implements KommersantMessages.IKommersantMessagesBridge.ShowDialog
        Return OBVEVO.Common.Alert.YesNo(owner, message)
    End Function
    ''' <summary>
    ''' Returns Nothing when no procedure row exists for the id; otherwise the model bundles
    ''' manager, debtor and procedure info, each loaded separately by its BO class.
    ''' </summary>
    Public Function GetApplicationInfo(manProcId As Guid) As KommersantMessages.Models.ApplicationKommersantModel Implements KommersantMessages.IKommersantMessagesBridge.GetApplicationInfo
        Dim applicationKommersantModel As KommersantMessages.Models.ApplicationKommersantModel = Nothing

        Dim mpdr As ManagerProcedureDS.ManagerProcedureRow = ManagerProcedureBO.GetByManProcId(manProcId).ManagerProcedure.FirstOrDefault()

        If mpdr IsNot Nothing Then

            Dim manager As OBVEVO.Domain.Manager.ManagerData.ManagerFullInfo = ManagerBO.GetManagerInfo(mpdr.manager_id)
            Dim debtor As OBVEVO.Domain.Debtor.DebtorData.DebtorFullInfo = DeptorBO.GetDebtorInfo(mpdr.deptor_id)
            Dim manProcedure As OBVEVO.Domain.ManagerProcedure.ManagerProcedureInfo =
                OBVEVO.Data.BO.ManagerProcedureBO.GetManagerProcedureInfo(manProcId)

            applicationKommersantModel = New KommersantMessages.Models.ApplicationKommersantModel With {
                .Debtor = debtor,
                .Manager = manager,
                .ManagerProcedure = manProcedure
            }

        End If

        Return applicationKommersantModel

    End Function

    ''' <summary>
    ''' The procedure's folder comes from FileStorageBO. GetRootPath returns the configured root,
    ''' which is also the start folder OpenFolderDialog falls back to.
    ''' </summary>
    Public Function GetProcedurePath(manProcId As Guid) As String Implements KommersantMessages.IKommersantMessagesBridge.GetProcedurePath
        Return OBVEVO.Data.BO.FileStorageBO.GetFolderByManProcId(manProcId, Nothing)
    End Function

    Public Function GetRootPath() As String Implements KommersantMessages.IKommersantMessagesBridge.GetRootPath
        Return OBVEVO.Common.Settings.Instance.AConnectedFMRoot
    End Function
    ''' <summary>
    ''' Starts in initialPath if that folder exists and in the configured root otherwise. Returns
    ''' the chosen folder on OK and the unchanged initialPath when the dialog is cancelled.
    ''' </summary>
    Public Function OpenFolderDialog(initialPath As String, owner As IWin32Window) As String Implements KommersantMessages.IKommersantMessagesBridge.OpenFolderDialog
        Try
            Dim fbd As New OBVEVO.Common.CS.UI.Dialogs.FolderBrowserDialogEx
            fbd.ShowEditbox = True
            fbd.ShowNewFolderButton = True
            fbd.Title = "Выбор папки"
            fbd.RootFolder = Environment.SpecialFolder.MyComputer
            If (IO.Directory.Exists(initialPath)) Then
                fbd.SelectedPath = initialPath
            Else
                fbd.SelectedPath = GetRootPath()

            End If
            fbd.StartPosition = FormStartPosition.CenterParent
            If (fbd.ShowDialog(owner) = DialogResult.OK) Then
                Return fbd.SelectedPath
            End If
        Catch ex As Exception
            Throw ex
        End Try
        Return initialPath
    End Function
    ''' <summary>
    ''' True exactly when GetSignedItems finds a procedure, its manager and a stored signature
    ''' image; the image is decoded just to answer this question.
    ''' </summary>
    Public Function IsManagerHasSign(manProcId As Guid) As Boolean Implements KommersantMessages.IKommersantMessagesBridge.IsManagerHasSign
        Return GetSignedItems(manProcId) IsNot Nothing
    End Function

    ''' <summary>
    ''' The integer is cast to DMStatisticSections without a range check, so callers must pass a
    ''' number that enum defines; the sending goes through the MainController singleton.
    ''' </summary>
    Public Sub SendStatisticToDatamart(sectionNumber As Integer) Implements KommersantMessages.IKommersantMessagesBridge.SendStatisticToDatamart
        Dim queriesRequester = CType(OBVEVO.UIBase.AMABaseController.Instance, MainController)
        Dim statisticSection = CType(sectionNumber, Interop.Datamart.DMStatisticSections)
        queriesRequester.DoSendStatisticToDatamart(statisticSection, Nothing)
    End Sub

    ''' <summary>
    ''' Returns the procedure-type Guid for the procedure, the same lookup
    ''' GetInfoForSubmitionMessage compares with CompetitiveProceedingsNew.
    ''' </summary>
    Public Function GetSystemProcedureId(manProcId As Guid) As Guid Implements ISubmitionMessageProvider.GetSystemProcedureId
        Return DBCommon.GetGuid(DBCommon.GetProcedureType(manProcId, Nothing))

    End Function
    ''' <summary>
    ''' Converts each generated HTML, keyed by a file name without extension, into a .doc file in
    ''' settings.PathToSave. Documents are paired with models by position: the j-th dictionary entry
    ''' uses the j-th model's procedure for its signature, so the order of documents must match
    ''' models and models needs at least as many entries. Returns False on cancellation or on any
    ''' exception, which is caught here.
    ''' </summary>
    Public Function SaveDocuments(documents As Dictionary(Of String, String), settings As KommersantMessages.Models.ApplicationGenerationSettings, models As List(Of KommersantMessages.Models.ApplicationGenerationModel)) As Boolean Implements KommersantMessages.IKommersantMessagesBridge.SaveDocuments
        Dim result = True
        _cancelRequested = False
        Dim applications = models.ToArray()
        Try
            If _cancelRequested Then
                Return False
            End If

            ' Maps each temporary HTML path to its unique target .doc path; the batch converter
            ' consumes this map, and the cleanup steps use its keys and values.
            Dim filesMD As New Dictionary(Of String, String)
            Dim j As Integer = 0

            For Each kvp In documents
                Dim manProcId = applications(j).Procedure.ManprocId
                Dim imagesWithSize = GetSignedItems(manProcId)

                ' Each document gets the signature of its own procedure's manager, or Nothing when
                ' there is none.
                Dim html As String = SaveTemporaryDocument(kvp.Value, kvp.Key, imagesWithSize)
                ' Example: key "Act" becomes Act.doc in PathToSave, or Act_1.doc, Act_2.doc and so
                ' on when those files already exist.
                Dim wordDocFileName As String = kvp.Key & ".doc"
                Dim saveTo As String = IO.Path.Combine(settings.PathToSave, wordDocFileName)

                ' GetFileName can throw for an over-long target path; the outer Catch then turns
                ' that into a False result.
                filesMD.Add(html, GetFileName(saveTo))
                j += 1

                If _cancelRequested Then
                    Exit For
                End If
            Next

            If _cancelRequested Then
                ' Cancelled before conversion, so only temporary output exists; DeleteFiles with
                ' its default removes the whole parent folder of each HTML file.
                DeleteFiles(filesMD.Keys.Where(Function(path) IO.File.Exists(path)))
                Return False
            End If

            ' The target folder must exist before the batch converter writes into it.
            IO.Directory.CreateDirectory(settings.PathToSave)
            ' All files are converted in one call; the lambda lets the converter poll the cancel
            ' flag while it works.
            OBVEVO.Reports.BO.ComBO.HtmlToWordAsMany(filesMD, True, Function() _cancelRequested, Nothing)

            If _cancelRequested Then
                DeleteFiles(filesMD.Keys.Where(Function(path) IO.File.Exists(path)))
                ' Converted .doc files sit in the user's chosen folder, so only the files
                ' themselves are deleted (deleteFolder False), never that folder.
                DeleteFiles(filesMD.Values.Where(Function(path) path IsNot Nothing AndAlso IO.File.Exists(path)), False)
                Return False
            End If

            ' After success the temporary HTML folders are removed and the .doc files stay.
            DeleteFiles(filesMD.Keys.Where(Function(path) IO.File.Exists(path)))

            If settings.OpenAfterSave Then
                ' Opens Explorer with the last target file selected; the path is wrapped in quote
                ' characters (Chr(34)) so spaces in it survive.
                Process.Start("explorer.exe", "/select, " & Chr(34) & filesMD.Values.Last & Chr(34))
            End If
        Catch ex As Exception
            result = False
        End Try

        Return result
    End Function

    ''' <summary>
    ''' Creates the outgoing-mail record through MailOutCreator for the procedure named in
    ''' mailOutInfo.
    ''' </summary>
    Public Sub CreateNewMailOut(mailOutInfo As OBVEVO.Domain.Mails.MailOutInfo) Implements KommersantMessages.IKommersantMessagesBridge.CreateNewMailOut
        Dim mailOutCreator As New MailOutCreator(Nothing, mailOutInfo.ManProcId)
        mailOutCreator.AddMailOutRecord(mailOutInfo, Nothing, True)
    End Sub
    ''' <summary>
    ''' Deletes each path, or by default its whole containing folder. A failure on one path is
    ''' logged and the loop continues with the next path.
    ''' </summary>
    Private Sub DeleteFiles(files As IEnumerable(Of String), Optional deleteFolder As Boolean = True)
        If files.Any() Then
            For Each filePath In files
                Try
                    If deleteFolder Then
                        IO.Directory.Delete(IO.Path.GetDirectoryName(filePath), True)
                    Else
                        IO.File.Delete(filePath)
                    End If
                Catch ex As Exception
                    log.ErrorFormat("Ошибка при попытке удалить {0}: {1}", If(deleteFolder, "папку", "файл"), ex.Message)
                End Try
            Next
        End If
    End Sub
    ''' <summary>
    ''' tempPath is built before the extension changes, so WriteDocument gets a folder named after
    ''' the key and a file name ending in .html, e.g. key "Act" gives the temp path Act and the file
    ''' Act.html. A key such as "Act.v2" would have "v2" replaced, giving Act.html.
    ''' </summary>
    Private Function SaveTemporaryDocument(html As String, fileName As String, images As Dictionary(Of String, GARTARO.Data.CS.Documents.HtmlToDocument.Base.ImageWithSizeInfo)) As String
        Dim tempPath As String = Path.Combine(Path.GetTempPath(), fileName)
        fileName = Path.ChangeExtension(fileName, ".html")
        Return htmlToWordConverter.WriteDocument(html, tempPath, fileName, images)
    End Function

    ''' <summary>
    ''' Finds a path in the same folder that does not exist yet. A trailing underscore plus eight
    ''' digits is kept in front of the counter: for Act_12345678.doc the candidates are
    ''' Act_12345678_1.doc, Act_12345678_2.doc and so on, while Act.doc becomes Act_1.doc.
    ''' </summary>
    Private Function GetFileName(filePath As String) As String
        Dim counter As Integer = 0

        Dim resultPath As String = filePath
        Dim directoryName As String = Path.GetDirectoryName(filePath)
        Dim nameWithoutExtension As String = Path.GetFileNameWithoutExtension(filePath)
        Dim extension As String = Path.GetExtension(filePath)

        Dim dateTimePattern As New Regex("_(\d{8})$")
        Dim dateMatch As Match = dateTimePattern.Match(nameWithoutExtension)
        Dim nameWithoutDate As String = If(dateMatch.Success, nameWithoutExtension.Substring(0, dateMatch.Index), nameWithoutExtension)
        Dim dateSuffix As String = If(dateMatch.Success, dateMatch.Value, "")

        While File.Exists(resultPath)
            counter += 1
            resultPath = Path.Combine(directoryName, String.Format("{0}{1}_{2}{3}", nameWithoutDate, dateSuffix, counter, extension))
        End While

        If String.IsNullOrEmpty(resultPath) Then
            Throw New Exception("Путь не может быть пустым")
        End If
        ' Paths longer than 255 characters are rejected before any file is written, with a message
        ' asking for a shorter folder path.
        If resultPath.Length > 255 Then
            Throw New PathTooLongException("Слишком длинный путь: " & resultPath & ". Выберите более короткий путь до папки.")
        End If

        Return resultPath
    End Function

    ''' <summary>
    ''' Returns Nothing unless the procedure, its manager and a stored signature image all exist;
    ''' otherwise returns a one-entry dictionary keyed manager_sign.png holding the decoded image
    ''' and its scaled size.
    ''' </summary>
    Private Function GetSignedItems(manProcId As Guid) As Dictionary(Of String, GARTARO.Data.CS.Documents.HtmlToDocument.Base.ImageWithSizeInfo)
        Dim signedItems As Dictionary(Of String, GARTARO.Data.CS.Documents.HtmlToDocument.Base.ImageWithSizeInfo) = Nothing
        Dim mpdr As ManagerProcedureDS.ManagerProcedureRow = ManagerProcedureBO.GetByManProcId(manProcId).ManagerProcedure.FirstOrDefault()

        If (mpdr IsNot Nothing) Then
            Dim userProfile As ManagerDS.ManagerRow = ManagerBO.GetById(mpdr.manager_id).Manager.FirstOrDefault()

            If userProfile IsNot Nothing AndAlso Not userProfile.Issign_imageNull() Then
                signedItems = New Dictionary(Of String, GARTARO.Data.CS.Documents.HtmlToDocument.Base.ImageWithSizeInfo)

                ' Вставка подписи руководителя, если она есть
                Dim oImage As Image = Drawing.Image.FromStream((New MemoryStream(userProfile.sign_image)))
                ' IMAGE_WIDTH is passed for both bounds, so the signature is scaled to fit a 100
                ' by 100 box.
                Dim signSize As Size = OBVEVO.Reports.GeneratorUtil.ProportionalScaleImage(oImage, IMAGE_WIDTH, IMAGE_WIDTH, 0)
                signedItems.Add("manager_sign.png", New GARTARO.Data.CS.Documents.HtmlToDocument.Base.ImageWithSizeInfo With {.Image = oImage, .ProportionalSize = signSize})
            End If
        End If

        Return signedItems
    End Function
End Class
End Namespace
