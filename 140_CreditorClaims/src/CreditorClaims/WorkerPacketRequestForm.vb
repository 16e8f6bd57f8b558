' Hosts a web page in the form's WebBrowser and serves as its COM-visible back end for dismissing
' a debtor's workers: the page reads a JSON snapshot of workers, debtor, manager and procedure,
' then calls back with finished HTML to edit, print, address envelopes, register outgoing mail or
' record dismissal dates. The constructor loads the debtor row and the manager-procedure row, and
' derives the procedure and manager ids from that row, so every later call works from these
' fields. Editing and printing share one pipeline: choose a unique file name, write barcode images
' into a "<name>_files" folder, add Word's VML markup to the HTML, convert it through ComBO, then
' copy the .doc into the procedure's storage folder. Both run on a BackgroundWorker while the
' calling method pumps messages until the worker finishes, so the page's call does not return
' early. The request type decides the window title, which workers are listed, the file name and
' the target folder.
Imports System.ComponentModel
Imports System.Drawing.Imaging
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Text
Imports System.Text.RegularExpressions
Imports GARTARO.NameDeclension.Core
Imports App.Interop
Imports Newtonsoft.Json
Imports OBVEVO.Analytics
Imports OBVEVO.Common
Imports OBVEVO.Common.CS
Imports OBVEVO.Data
Imports OBVEVO.Data.BO
Imports OBVEVO.Data.ManagerProcedure.Controllers
Imports OBVEVO.Domain.Debtor.DebtorData
Imports OBVEVO.Domain.Declension
Imports OBVEVO.Domain.Logs
Imports OBVEVO.Domain.Manager.ManagerData
Imports OBVEVO.Domain.Workers.PacketRequest
Imports OBVEVO.Reports
Imports OBVEVO.Reports.BO
Imports OBVEVO.SharpUtils.Actions
Imports OBVEVO.UIBase
Imports OBVEVO.WebForms.Helpers
Imports OBVEVO.WebForms.Interfaces.BrowsersExternal.WorkersPacketRequest

Namespace CreditorClaims
''' <summary>
''' Marked COM-visible so the IWorkersPacketRequestExternal members can be reached over COM; every
''' member of that interface takes or returns plain strings, most of them JSON.
''' </summary>
<ComVisible(True)>
Public Class WorkerPacketRequestForm
    Implements IWorkersPacketRequestExternal

    ''' <summary>
    ''' Shared logger, used only by the outgoing-mail loop to record items that fail without
    ''' stopping the others.
    ''' </summary>
    Private Shared Logger As log4net.ILog = log4net.LogManager.GetLogger(GetType(WorkerPacketRequestForm))
    Private _debtorId As Guid
    ''' <summary>
    ''' Manager-procedure id passed to the constructor; it keys the mail numbering, the storage
    ''' folders, the mail-out rows and the procedure snapshot.
    ''' </summary>
    Private _manProcId As Guid
    ''' <summary>
    ''' Taken from the loaded manager-procedure row, or Guid.Empty when that row is missing; used
    ''' for the logo, the envelope return address and procedure switching.
    ''' </summary>
    Private _managerId As Guid
    ''' <summary>
    ''' Procedure id from the same row, with the same Guid.Empty fallback.
    ''' </summary>
    Private _procedureId As Guid
    ''' <summary>
    ''' Chooses the worker filter in GetWorkers, the file name pattern, the target folder and the
    ''' wording sent to analytics.
    ''' </summary>
    Private _requestType As TypeWorkerPacketRequest
    ''' <summary>
    ''' Nothing when no debtor row exists; the file-name code checks for that and falls back to an
    ''' empty owner name.
    ''' </summary>
    Private _debtor As DeptorDS.DeptorRow
    Private _managerProcedure As ManagerProcedureDS.ManagerProcedureRow
    ''' <summary>
    ''' Kept as a field because PrintRequest polls it until printing ends.
    ''' </summary>
    Private _printWorker As BackgroundWorker
    ''' <summary>
    ''' Casts the shared controller to MainController; if the instance is some other controller
    ''' type, the cast throws an InvalidCastException.
    ''' </summary>
    Private ReadOnly Property AMAState As WorkspaceState
        Get
            Return CType(AMABaseController.Instance, MainController).AMAState
        End Get
    End Property
    ''' <summary>
    ''' The order of these assignments matters: the id fields must be set before the lookups that
    ''' read them.
    ''' </summary>
    Sub New(debtorId As Guid, monId As Guid, requestType As TypeWorkerPacketRequest)
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Me._debtorId = debtorId
        ' The constructor parameter named monId is the manager-procedure id.
        Me._manProcId = monId
        Me._debtor = GetDebtor()
        ' The row must be loaded before GetProcId and GetManagerId run, because both read it and
        ' return Guid.Empty while it is Nothing.
        Me._managerProcedure = GetManProc()
        Me._procedureId = GetProcId()
        Me._managerId = GetManagerId()
        Me._requestType = requestType
        ' T8 and T8a both produce a dismissal order, so both get this title; every other type
        ' keeps the title set in the designer.
        If Me._requestType = TypeWorkerPacketRequest.T8 OrElse Me._requestType = TypeWorkerPacketRequest.T8a Then
            Me.Text = "Приказ о расторжении трудового договора"
        End If
        ' Navigation waits for Load so that the browser control exists and the title set above is
        ' the one sent to analytics.
        AddHandler Me.Load, AddressOf OnFormLoad
    End Sub

    Sub OnFormLoad(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' Loads the page whose script calls back into this object.
        Me.WebBrowser.Navigate(PathHelper.WorkersNotificationPath)
        Me.SetContextMenuItemForInputElement()
        Me.SendScreenToGoogleAnalitycs(Me.Text)
    End Sub

    ''' <summary>
    ''' Fixed identifier for this form, returned through the overridden base member.
    ''' </summary>
    Public Overrides Function GetFormName() As String
        Return "workersPacketRequest"
    End Function

    ''' <summary>
    ''' Удалить форму
    ''' </summary>
    ''' <remarks></remarks>
    Public Overrides Sub CloseForm() Implements IWorkersPacketRequestExternal.CloseForm
        Me.Close()
    End Sub

    Public Function GetViewContent() As String Implements IWorkersPacketRequestExternal.GetViewContent
        ' Fetches the procedure row again instead of using _managerProcedure; indexing row 0
        ' throws if the procedure has no row.
        Dim currentManagerProcedure = ManagerProcedureBO.GetByManProcId(Me._manProcId).ManagerProcedure(0)
        ' DeclarationDate is an empty string when the column is DBNull; otherwise it is DBCommon's
        ' date-formatted text of the column. The worker list has already been filtered by request
        ' type in GetWorkers.
        Dim info As New WorkerPacketRequestInfo() With {.Workers = GetWorkers(), .DebtorInfo = GetDebtorInfo(), .ManagerInfo = GetManagerInfo(), .ProcedureInfo = GetProcedureInfo(), .RequestType = Me._requestType, .DeclarationDate = CType(IIf(IsDBNull(currentManagerProcedure("declaration_date")), String.Empty, DBCommon.StringDBValue(currentManagerProcedure, "declaration_date", DBCommon.DBTypeEnum.Date)), String)}

        ' The page receives one JSON object with Workers, DebtorInfo, ManagerInfo, ProcedureInfo,
        ' RequestType and DeclarationDate.
        Return JsonConvert.SerializeObject(info)
    End Function

    ''' <summary>
    ''' contentArgs is a JSON array of strings, used only as an analytics label; the sender argument
    ''' is the HTML that actually gets edited.
    ''' </summary>
    Public Sub OpenRequestWordArgs(contentArgs As String, sender As String) Implements IWorkersPacketRequestExternal.OpenRequestWordArgs
        Try
            Dim resArgs = JsonConvert.DeserializeObject(Of String())(contentArgs)
            ' Each item is followed by an underscore, so ["a","b"] becomes the label "a_b_".
            If resArgs IsNot Nothing And resArgs.Length > 0 Then
                Dim result As New StringBuilder()
                For Each item In resArgs
                    result.AppendFormat("{0}_", item)
                Next
                GoogleAnalytics.Instance().SendAction("Пакетная генерация документов по работникам", "Редактирование", result.ToString())
            End If

        Catch ex As Exception
        Finally
            ' Runs even when parsing or analytics failed, and passes an empty workers array, so
            ' workers.Length is 0 and the packet file name is always used.
            OpenRequestWord(sender, "[]")
        End Try
    End Sub

    ''' <summary>
    ''' contentArgs is the finished HTML and args is a JSON array of WorkerInfo; with exactly one
    ''' worker and a non-notification type, the file is named after that worker.
    ''' </summary>
    Public Sub OpenRequestWord(contentArgs As String, args As String) Implements IWorkersPacketRequestExternal.OpenRequestWord
        Dim bw As New BackgroundWorker
        bw.WorkerSupportsCancellation = True
        AddHandler bw.DoWork, AddressOf GenerateRequestWordDocument
        AddHandler bw.RunWorkerCompleted, AddressOf OnOpenRequestWordCompleted
        ' A newly created worker is never busy, so this branch always runs: the form is disabled
        ' and the progress window opened before the work starts.
        If Not bw.IsBusy = True Then
            Me.Enabled = False
            Progress.Start(Me, "Редактирование шаблона", "Формируем название файла", True, False)
            ' The anonymous object is read late-bound in GenerateRequestWordDocument through its
            ' content and workers properties.
            bw.RunWorkerAsync(New With {Key .content = contentArgs, Key .workers = args})
        End If
        ' Pumps the message queue so the progress window keeps updating, and returns to the page
        ' only once the worker no longer reports busy.
        Do While bw.IsBusy = True
            Application.DoEvents()
        Loop
    End Sub

    ''' <summary>
    ''' Runs whether or not DoWork ended with an exception, so the form is always re-enabled and the
    ''' progress window always closed.
    ''' </summary>
    Public Sub OnOpenRequestWordCompleted(sender As Object, e As RunWorkerCompletedEventArgs)
        Progress.CloseP()
        CType(AMABaseController.Instance, MainController).DoSendStatisticToDatamart(36, Nothing)
        ' The analytics label says notification for the Notification type and order for every
        ' other type.
        GoogleAnalytics.Instance().SendAction("Пакетная генерация запросов", "Редактирование", $"Редактирование {If(Me._requestType = TypeWorkerPacketRequest.Notification, "Уведомления", "Приказа")} об увольнении сотрудников")
        Me.Enabled = True
    End Sub

    ''' <summary>
    ''' Worker-thread body that turns the page's HTML into a Word document, saves it under the
    ''' procedure's folder and opens it in Word.
    ''' </summary>
    Public Sub GenerateRequestWordDocument(sender As Object, e As DoWorkEventArgs)
        Try
            Dim content = e.Argument.content.ToString()
            Dim workers = JsonConvert.DeserializeObject(Of WorkerInfo())(e.Argument.workers)

            Dim ownerName = String.Empty
            ' The owner name is the debtor's name, or empty when the row or name is missing, and
            ' is then shortened into an organisation short name.
            If Me._debtor IsNot Nothing AndAlso Not Me._debtor.IsnameNull() AndAlso Not String.IsNullOrEmpty(Me._debtor.name) Then
                ownerName = Me._debtor.name
            End If
            ownerName = StringUtils.GetOrganizationShortName(ownerName)
            Me.Cursor = Cursors.WaitCursor
            ' Invalid file-name characters and spaces both become underscores, so the owner name
            ' can be placed in a path.
            Dim safeOwnerName = PathHelper2.ReplaceInvalidFileNameChars(ownerName, "_"c).Replace(" ", "_")
            Dim namePattern = String.Empty
            Dim fileNamePart = String.Empty
            Dim fileName = String.Empty
            ' A single order gets a personal file name: the genitive full name "Иванова Петра
            ' Сергеевича" gives "Иванова_ПС" and so "Приказ_об_увольнении_Иванова_ПС";
            ' surname-only names give just the surname.
            If workers.Length = 1 AndAlso Me._requestType <> TypeWorkerPacketRequest.Notification Then
                namePattern = "Приказ_об_увольнении_{0}"
                Dim nameParts = workers(0).FullNameGenetive.Split(" "c)
                Dim formatFileName = nameParts(0)
                If nameParts.Length > 1 Then
                    formatFileName = $"{formatFileName}_{nameParts(1).Substring(0, 1)}"
                End If
                If nameParts.Length > 2 Then
                    formatFileName = $"{formatFileName}{nameParts(2).Substring(0, 1)}"
                End If

                fileName = GetNextFileNameTmp(String.Format(namePattern, formatFileName))
            Else
                ' Every other case, including any notification, gets a packet name such as
                ' "Пакет_приказов_об_увольнении_работников_<owner>" or "Пакет_уведомлений_…".
                namePattern = "Пакет_{0}_об_увольнении_работников_{1}"
                fileNamePart = If(Me._requestType = TypeWorkerPacketRequest.Notification, "уведомлений", "приказов")
                fileName = GetNextFileNameTmp(String.Format(namePattern, fileNamePart, safeOwnerName))
            End If
            ' The HTML and its "<name>_files" companion folder sit in the temp directory; the
            ' images are linked by a path relative to the HTML file, so both must share a
            ' directory.
            Dim fullFileName = Path.Combine(Path.GetTempPath(), $"{fileName}.html")
            Dim fullFileNameFiles = Path.Combine(Path.GetTempPath(), $"{fileName}_files")

            If Not Directory.Exists(fullFileNameFiles) Then
                Directory.CreateDirectory(fullFileNameFiles)
            End If
            Progress.ShowMessage("Подготавливаем изображения для шаблона..")
            ' Collects the image names for the logo and manifest writers; AddImageTemplateImage
            ' also adds to it, so each image adds two entries.
            Dim imageNames = New ArrayList()
            ' Any failure while loading or saving an image ends the image loop quietly: the
            ' remaining placeholders stay in the HTML and generation carries on.
            Try

                ' The eight barcode images the page may contain as placeholders; each is written
                ' out and its placeholder replaced even if the page does not use it.
                Dim imageSrcs = New List(Of String) From
                {
                    "egrul_barcode_1.png",
                    "egrul_barcode_2.png",
                    "egrul_barcode_2-2.png",
                    "egrul_barcode_3.png",
                    "egrul_barcode_4.png",
                    "egrul_barcode_5.png",
                    "egrul_barcode_6.png",
                    "egrul_barcode_7.png"
                }

                Dim image = IconList.GetImage("egrul_barcode_1.png")

                For Each src In imageSrcs
                    Select Case src
                        Case "egrul_barcode_1.png"
                            image = IconList.GetImage("egrul_barcode_1.png")
                        Case "egrul_barcode_2.png"
                            image = IconList.GetImage("egrul_barcode_2.png")
                        Case "egrul_barcode_2-2.png"
                            image = IconList.GetImage("egrul_barcode_2-2.png")
                        Case "egrul_barcode_3.png"
                            image = IconList.GetImage("egrul_barcode_3.png")
                        Case "egrul_barcode_4.png"
                            image = IconList.GetImage("egrul_barcode_4.png")
                        Case "egrul_barcode_5.png"
                            image = IconList.GetImage("egrul_barcode_5.png")
                        Case "egrul_barcode_6.png"
                            image = IconList.GetImage("egrul_barcode_6.png")
                        Case "egrul_barcode_7.png"
                            image = IconList.GetImage("egrul_barcode_7.png")
                    End Select
                    Dim fullFileNameSrc = Path.Combine(fullFileNameFiles, src)
                    ' Saved as PNG into the companion folder under its own name, which is the
                    ' relative path the replacement markup points to.
                    image.Save(fullFileNameSrc, ImageFormat.Png)
                    imageNames.Add(src)

                    ' Shape numbering follows the list count: the first image is numbered "0001"
                    ' after its first add and the second "0003", because each image adds two
                    ' names.
                    Dim imgString = Me.AddImageTemplateImage(src, 115, 48, imageNames, $"{fileName}_files")
                    ' Matches only the form <img data-src='name' src='…'/> with single quotes and
                    ' no space before "/>"; the lazy ".*?" stops at the first "'/>", so adjacent
                    ' placeholders are not merged.
                    content = Regex.Replace(content, "<img data-src='" & src & "' src='.*?'/>", imgString)
                Next

            Catch
            End Try
            Progress.ShowMessage("..Подготовили изображения для шаблона")

            ' Declares the VML and Office namespaces on every "<html" so Word reads the v:shape
            ' markup inserted above.
            content = Regex.Replace(content, "<html", "<html xmlns:v=""urn:schemas-microsoft-com:vml"" xmlns:o=""urn:schemas-microsoft-com:office:office""")
            ' The file-list link, the edit-time link and the VML behaviour style are added in
            ' front of each "<style>" tag, only when the page has not already linked filelist.xml
            ' and has a bare "<style>" tag.
            If Not content.Contains("filelist.xml") AndAlso content.Contains("<style>") Then
                Dim addition = $"<link rel=""File-List"" href=""{fileName}_files\filelist.xml"">"
                addition = $"{addition}<link rel=""Edit-Time-Data"" href=""{fileName}_files\editdata.mso"">"
                addition &= "<!--[if !mso]><style>v\:* {behavior:url(#default#VML);}</style><![endif]-->"
                content = Regex.Replace(content, "<style>", addition & "<style>")
            End If

            Progress.ShowMessage($"Формируем HTML файл..")
            ' Overwrites any earlier file of the same name and writes UTF-8, which StreamWriter
            ' prefixes with a byte-order mark for Encoding.UTF8.
            Using writer As New StreamWriter(fullFileName, False, Encoding.UTF8)
                writer.Write(content)
            End Using
            Progress.ShowMessage("..Сформировали HTML файл.")

            ' Создание документа Word с временным именем
            Dim tmpNewFile = ComBO.HtmlToWord(fullFileName, True, False)

            Dim utf8Content = Encoding.Default.GetBytes(content)

            ' Logo and image manifest are written into the companion folder after the HTML has
            ' been converted.
            GeneratorUtil.WriteLogo(Me._managerId, fullFileNameFiles, imageNames)
            GeneratorUtil.WriteImageManifest(imageNames, Util.ConvertLongToGuid(166), fullFileNameFiles, fullFileNameFiles)

            ' For notifications the target folder is a subfolder named after the file inside the
            ' outgoing-mail folder; for orders it is the worker-orders folder itself.
            Dim docFileName = Path.Combine(Me.GetCurrentFilePath(fileName), $"{fileName}.doc")
            ' Paths longer than 254 characters are neither copied nor given a read-only original;
            ' Word opens the temporary document and that path is what gets logged.
            If docFileName.Length <= 254 Then
                If Not Directory.Exists(Path.GetDirectoryName(docFileName)) Then
                    Directory.CreateDirectory(Path.GetDirectoryName(docFileName))
                End If

                ' Overwrites a .doc of the same name, then makes the hidden read-only ".orig" copy
                ' from it.
                File.Copy(tmpNewFile, docFileName, True)
                Me.CreateReadOnlyTemplate(docFileName)
                ComBO.OpenWordDocument(docFileName, True, False, False, False, False, "")
                ' The log entry uses the workspace's current procedure id from AMAState, not
                ' _manProcId.
                LogsController.AddInfoToLogAboutGenerationDocument(AMAState.ManProcId, WorkspaceState.CurrentUser?.Id, fileName, docFileName, Guid.Empty, ActionType.GenerateDocument, SectionType.PacketRequest, "Document")
            Else
                ' Открытие документа Word с временным именем
                ComBO.OpenWordDocument(tmpNewFile, True, False, False, False, False, "")
                LogsController.AddInfoToLogAboutGenerationDocument(AMAState.ManProcId, WorkspaceState.CurrentUser?.Id, fileName, tmpNewFile, Guid.Empty, ActionType.GenerateDocument, SectionType.PacketRequest, "Document")
            End If

        Catch ex As UnauthorizedAccessException
            ' Only access and path-length errors are shown as warnings here; any other exception
            ' leaves the worker and reaches the completion handler through its event arguments.
            Alert.Warning(Me, ex.Message)
        Catch ex As PathTooLongException
            Alert.Warning(Me, ex.Message)
        Finally
            ' The wait cursor set earlier is reset on every exit path.
            Me.Cursor = Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' Called by the page when a dismissal-order template is chosen; it only sends statistics and
    ''' does not change _requestType.
    ''' </summary>
    Public Sub OnSelectT8TemplateType(t8TemplateType As Integer) Implements IWorkersPacketRequestExternal.OnSelectT8TemplateType
        Dim form = CType(AMABaseController.Instance, MainController)
        ' Integers outside the enum are ignored, and defined values other than T8 and T8a send
        ' nothing.
        If [Enum].IsDefined(GetType(TypeWorkerPacketRequest), t8TemplateType) Then
            Select Case CType(t8TemplateType, TypeWorkerPacketRequest)
                Case TypeWorkerPacketRequest.T8
                    form.DoSendStatisticToDatamart(186, Nothing)
                Case TypeWorkerPacketRequest.T8a
                    form.DoSendStatisticToDatamart(187, Nothing)
            End Select

        End If
    End Sub

    ''' <summary>
    ''' Same blocking pattern as OpenRequestWord, but the form is disabled inside DoWork rather than
    ''' here.
    ''' </summary>
    Public Sub PrintRequest(contentArgs As String, args As String) Implements IWorkersPacketRequestExternal.PrintRequest
        Me._printWorker = New BackgroundWorker
        Me._printWorker.WorkerSupportsCancellation = True

        AddHandler Me._printWorker.DoWork, AddressOf Me.PrintWorker_DoWork
        AddHandler Me._printWorker.RunWorkerCompleted, AddressOf Me.PrintWorker_RunWorkerCompleted

        If Not Me._printWorker.IsBusy = True Then
            Progress.Start(Me, "Печать запросов", "Формируем название файла", True, False)
            Me._printWorker.RunWorkerAsync(New With {Key .content = contentArgs, Key .workers = args})
        End If

        Do While Me._printWorker.IsBusy = True
            Application.DoEvents()
        Loop
    End Sub

    ''' <summary>
    ''' Closes progress, sends the print statistic and a notification-or-order analytics label, then
    ''' re-enables the form that DoWork disabled.
    ''' </summary>
    Private Sub PrintWorker_RunWorkerCompleted(sender As Object, e As RunWorkerCompletedEventArgs)
        Progress.CloseP()
        CType(AMABaseController.Instance, MainController).DoSendStatisticToDatamart(35, Nothing)
        GoogleAnalytics.Instance().SendAction("Пакетная генерация запросов", "Печать", $"Печать {If(Me._requestType = TypeWorkerPacketRequest.Notification, "Уведомления", "Приказа")} об увольнении сотрудников")
        Me.Enabled = True
    End Sub

    ''' <summary>
    ''' Repeats the naming, image, HTML and conversion steps of GenerateRequestWordDocument, but any
    ''' exception is shown through Progress.ShowError and the document is printed instead of opened.
    ''' </summary>
    Private Sub PrintWorker_DoWork(sender As Object, e As DoWorkEventArgs)
        Me.Cursor = Cursors.WaitCursor

        Try
            Me.Enabled = False
            Dim ownerName = String.Empty
            ' Same owner-name rule as the editing path: the debtor's name or empty, then
            ' shortened.
            If Me._debtor IsNot Nothing AndAlso Not Me._debtor.IsnameNull() AndAlso Not String.IsNullOrEmpty(Me._debtor.name) Then
                ownerName = Me._debtor.name
            End If
            ownerName = StringUtils.GetOrganizationShortName(ownerName)

            Dim content = e.Argument.content.ToString()
            Dim workers = JsonConvert.DeserializeObject(Of WorkerInfo())(e.Argument.workers)

            Dim safeOwnerName = PathHelper2.ReplaceInvalidFileNameChars(ownerName, "_"c).Replace(" ", "_")
            Dim namePattern = String.Empty
            Dim fileNamePart = String.Empty
            Dim fileName = String.Empty
            ' Same single-order versus packet naming as the editing path, built by concatenation.
            If workers.Length = 1 AndAlso Me._requestType <> TypeWorkerPacketRequest.Notification Then
                namePattern = "Приказ_об_увольнении_{0}"
                Dim nameParts = workers(0).FullNameGenetive.Split(" "c)
                Dim formatFileName = nameParts(0)
                If nameParts.Length > 1 Then
                    formatFileName = formatFileName & "_" & nameParts(1).Substring(0, 1)
                End If
                If nameParts.Length > 2 Then
                    formatFileName = formatFileName & nameParts(2).Substring(0, 1)
                End If

                fileName = GetNextFileNameTmp(String.Format(namePattern, formatFileName))
            Else
                namePattern = "Пакет_{0}_об_увольнении_работников_{1}"
                fileNamePart = If(Me._requestType = TypeWorkerPacketRequest.Notification, "уведомлений", "приказов")
                fileName = GetNextFileNameTmp(String.Format(namePattern, fileNamePart, safeOwnerName))
            End If

            Dim fullFileName = Path.Combine(Path.GetTempPath(), $"{fileName}.html")
            Dim fullFileNameFiles = Path.Combine(Path.GetTempPath(), $"{fileName}_files")

            If Not Directory.Exists(fullFileNameFiles) Then
                Directory.CreateDirectory(fullFileNameFiles)
            End If
            Progress.ShowMessage("Подготавливаем изображения для шаблона..")
            Dim imageNames = New ArrayList()
            ' As in the editing path, any image failure silently ends the loop.
            Try

                Dim imageSrcs = New List(Of String) From
                {
                    "egrul_barcode_1.png",
                    "egrul_barcode_2.png",
                    "egrul_barcode_2-2.png",
                    "egrul_barcode_3.png",
                    "egrul_barcode_4.png",
                    "egrul_barcode_5.png",
                    "egrul_barcode_6.png",
                    "egrul_barcode_7.png"
                }

                Dim image = IconList.GetImage("egrul_barcode_1.png")

                For Each src In imageSrcs
                    Select Case src
                        Case "egrul_barcode_1.png"
                            image = IconList.GetImage("egrul_barcode_1.png")
                        Case "egrul_barcode_2.png"
                            image = IconList.GetImage("egrul_barcode_2.png")
                        Case "egrul_barcode_2-2.png"
                            image = IconList.GetImage("egrul_barcode_2-2.png")
                        Case "egrul_barcode_3.png"
                            image = IconList.GetImage("egrul_barcode_3.png")
                        Case "egrul_barcode_4.png"
                            image = IconList.GetImage("egrul_barcode_4.png")
                        Case "egrul_barcode_5.png"
                            image = IconList.GetImage("egrul_barcode_5.png")
                        Case "egrul_barcode_6.png"
                            image = IconList.GetImage("egrul_barcode_6.png")
                        Case "egrul_barcode_7.png"
                            image = IconList.GetImage("egrul_barcode_7.png")
                    End Select
                    Dim fullFileNameSrc = Path.Combine(fullFileNameFiles, src)
                    image.Save(fullFileNameSrc, ImageFormat.Png)
                    imageNames.Add(src)

                    Dim imgString = Me.AddImageTemplateImage(src, 115, 48, imageNames, fileName & "_files")
                    content = Regex.Replace(content, "<img data-src='" & src & "' src='.*?'/>", imgString)
                Next

            Catch
            End Try
            Progress.ShowMessage("..Подготовили изображения для шаблона")


            ' Same Word and VML preparation of the HTML as the editing path.
            content = Regex.Replace(content, "<html", "<html xmlns:v=""urn:schemas-microsoft-com:vml"" xmlns:o=""urn:schemas-microsoft-com:office:office""")
            If Not content.Contains("filelist.xml") AndAlso content.Contains("<style>") Then
                Dim addition = "<link rel=""File-List"" href=""" & fileName & "_files\filelist.xml"">"
                addition = addition & "<link rel=""Edit-Time-Data"" href=""" & fileName & "_files\editdata.mso"">"
                addition &= "<!--[if !mso]><style>v\:* {behavior:url(#default#VML);}</style><![endif]-->"
                content = Regex.Replace(content, "<style>", addition & "<style>")
            End If

            ' Shows the user the temp HTML path before writing it.
            Progress.ShowMessage($"В файле{vbNewLine}""{fullFileName}""")
            Progress.ShowMessage($"Формируем HTML файл..")
            Using writer As New StreamWriter(fullFileName, False, Encoding.UTF8)
                writer.Write(content)
            End Using
            Progress.ShowMessage("..Сформировали HTML файл.")

            ' Создание документа Word с временным именем
            Dim tmpNewFile = ComBO.HtmlToWord(fullFileName, True, False)

            Dim utf8Content = Encoding.Default.GetBytes(content)

            GeneratorUtil.WriteLogo(Me._managerId, fullFileNameFiles, imageNames)
            GeneratorUtil.WriteImageManifest(imageNames, Util.ConvertLongToGuid(166), fullFileNameFiles, fullFileNameFiles)

            Dim docFileName = Path.Combine(Me.GetCurrentFilePath(fileName), fileName & ".doc")
            ' Over 254 characters the storage copy and its ".orig" twin are skipped, but printing
            ' still goes ahead.
            If docFileName.Length <= 254 Then
                If Not Directory.Exists(Path.GetDirectoryName(docFileName)) Then
                    Directory.CreateDirectory(Path.GetDirectoryName(docFileName))
                End If

                File.Copy(tmpNewFile, docFileName, True)
                Me.CreateReadOnlyTemplate(docFileName)
            End If

            ' Prints from the temp HTML file, not from the copied .doc.
            ComBO.PrintHtmlWordDocument(fullFileName, Me, True, Nothing)

        Catch ex As Exception
            Progress.ShowError(Me, ex.Message, ex)
        Finally
            Me.Cursor = Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' Получение последнего номера исходящего
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetLastMailOutNumber() As String Implements IWorkersPacketRequestExternal.GetLastMailOutNumber
        ' Returns JSON [last used number, total outgoing count, count in the current year]; a next
        ' number of 15 gives 14 as the first element.
        Try
            Dim monId = Me._manProcId
            ' The year count is taken relative to SimpleTimeProvider's clock.
            Dim tp As ITimeProvider = New SimpleTimeProvider()

            Dim lastMailsInType As Long = MailOutBO.GetNextMailNumberSimply(monId) - 1
            Dim mailsCount As Long = MailOutBO.GetCountMail(monId)
            Dim mailsInYearCount As Long = MailOutBO.GetCountMailInYear(monId, tp)

            Return JsonConvert.SerializeObject(New Long() {lastMailsInType, mailsCount, mailsInYearCount})
        Catch ex As Exception
            ' Any failure becomes one generic exception with the Russian message for the page.
            Throw New Exception("Ошибка при получении последнего номера исходящего")
        End Try
    End Function

    ''' <summary>
    ''' contentArgs is a JSON list of dictionaries with optional "name" and "index" keys; an empty
    ''' list shows no preview.
    ''' </summary>
    Public Sub PrintEnvelopes(contentArgs As String) Implements IWorkersPacketRequestExternal.PrintEnvelopes
        Try
            Me.Cursor = Cursors.WaitCursor
            Dim envelopes = JsonConvert.DeserializeObject(Of List(Of Dictionary(Of String, String)))(contentArgs)
            If envelopes.Count > 0 Then
                ' An array sized to the list, filled in list order through the counter i.
                Dim data = New GALRIRIX.PrintEnvelope.Data(envelopes.Count - 1) {}
                Dim i = 0
                For Each envelope In envelopes
                    Dim newData As New GALRIRIX.PrintEnvelope.Data()

                    If envelope.ContainsKey("name") Then
                        Dim toName = envelope("name")
                        newData.ToName = toName
                        ' Declension is tried only when the Morpher setting is on and the name
                        ' holds none of the quote characters " « », so quoted organisation names
                        ' are kept as written.
                        If Settings.Instance.AUseMorpher AndAlso toName.IndexOf(""""c) = -1 AndAlso toName.IndexOf("«") = -1 AndAlso toName.IndexOf("»") = -1 Then
                            Dim сущ = (New Slepov.Russian.Morpher.Склонятель()).Проанализировать(toName)
                            If сущ IsNot Nothing Then
                                Dim isFio = сущ.ЯвляетсяФИО
                                ' A non-zero РодЧисло is passed on as the male flag for personal
                                ' names.
                                Dim isMan = (Not сущ.РодЧисло = 0)
                                ' Names starting "ИП ", "ООО " or "ПАО " are declined as plain
                                ' text even when the analyser reports a full personal name.
                                If toName.StartsWith("ИП ") OrElse toName.StartsWith("ООО ") OrElse toName.StartsWith("ПАО ") Then
                                    isFio = False
                                End If
                                ' Personal names and other text are both put in the dative case;
                                ' if the analyser returns Nothing, the name stays as given.
                                newData.ToName = If(isFio, MorpherDeclension.ExclusionWordsName.GetFIOToPadezh(toName, Padezh.Dative, isMan), DeclensionUtils.GetTextToPadezh(toName, Padezh.Dative))
                            End If
                        End If
                    Else
                        newData.ToName = String.Empty
                    End If

                    ' The recipient address is always blank on these envelopes; only the postal
                    ' index is taken from the page.
                    newData.ToAddr = String.Empty
                    If envelope.ContainsKey("index") Then
                        newData.ToIndex = envelope("index")
                    Else
                        newData.ToIndex = String.Empty
                    End If

                    Dim fromName As String = IIf(Settings.Instance.EnvelopeFrom = Settings.EnvelopeFromEnum.Header OrElse Settings.Instance.EnvelopeFrom = Settings.EnvelopeFromEnum.FooterDebtor, AMAState.DebtorShortName, AMAState.DebtorName).ToString()

                    ' The return address comes from the manager, the procedure and the debtor row,
                    ' using the default address kind.
                    EnvelopeBuilder.FillFromAddress(newData, Me._managerId, Me._procedureId, AddressKind.DefaultAddress, Me._debtor)
                    data(i) = newData
                    i += 1
                Next
                ' Opens a preview with every envelope; printing is left to that preview.
                GALRIRIX.PrintEnvelopeAPI.PrintEnvelope.ShowPrintPreview(Me, data)
            End If
            Me.Cursor = Cursors.Default
        Catch ex As Exception
            Me.Cursor = Cursors.Default
            ' Any failure becomes one generic exception with the Russian message; the cursor was
            ' reset just before.
            Throw New Exception("Ошибка при печати конвертов")
        End Try
    End Sub

    Public Function GetFirstWorkDateForPeriod(dateJson As String) As String Implements IWorkersPacketRequestExternal.GetFirstWorkDateForPeriod
        ' Returns the first working day on or after the given date as JSON, or an empty string
        ' when the calendar lacks its year.
        Dim currentDate = JsonConvert.DeserializeObject(Of System.DateTime)(dateJson)
        Dim workCalendarManager = New WorkCalendarManager(Settings.Instance.AConnectedFMRoot)
        Dim calendarIndex = workCalendarManager.GetCalendarIndexByYear(currentDate.Year)
        If calendarIndex = -1 Then
            Return String.Empty
        End If
        Dim month = currentDate.Month
        Dim days = workCalendarManager.Years(calendarIndex).GetDaysForMonth(currentDate.Month)
        ' days is indexed from zero by day of month; a False entry marks a day off, so the date
        ' moves forward one day at a time.
        Do While days(currentDate.Day - 1) = False
            currentDate = currentDate.AddDays(1)

            ' On a month change the next month's flags are loaded, and the calendar is looked up
            ' again only when the year changes.
            If Not month = currentDate.Month Then
                month = currentDate.Month
                If calendarIndex <> workCalendarManager.GetCalendarIndexByYear(currentDate.Year) Then
                    calendarIndex = workCalendarManager.GetCalendarIndexByYear(currentDate.Year)
                    ' Stepping into a year with no calendar also ends with an empty string.
                    If calendarIndex = -1 Then
                        Return String.Empty
                    End If
                End If
                days = workCalendarManager.Years(calendarIndex).GetDaysForMonth(currentDate.Month)
            End If
        Loop
        Return JsonConvert.SerializeObject(currentDate)
    End Function

    ''' <summary>
    ''' contentArgs is a JSON list of dictionaries with senderName, shortSenderName, address,
    ''' mailOutNumber and title; each becomes an outgoing-mail row dated now.
    ''' </summary>
    Public Sub AddToMailOut(contentArgs As String) Implements IWorkersPacketRequestExternal.AddToMailOut
        Try
            Dim procedureId = Me._manProcId
            Me.Cursor = Cursors.WaitCursor
            Dim list = JsonConvert.DeserializeObject(Of List(Of Dictionary(Of String, String)))(contentArgs)
            Dim mailNumbers As String() = {}
            For Each item In list

                Dim senderName As String = String.Empty
                Dim senderAddress As String = String.Empty
                Dim mailNumber As String = String.Empty
                Dim Title As String = String.Empty
                Try
                    senderName = item("senderName")

                    ' Names over 145 characters are replaced by the short name only if it fits in
                    ' 145; otherwise the long name is kept.
                    If senderName.Length > 145 Then
                        If item("shortSenderName").Length <= 145 Then
                            senderName = item("shortSenderName")
                        End If
                    End If
                    senderAddress = item("address")
                    mailNumber = item("mailOutNumber")
                    Title = item("title")
                    ' The number is recorded for later selection only after all keys have been
                    ' read, but before the insert, so it stays selected even if the insert fails.
                    Array.Resize(mailNumbers, mailNumbers.Length + 1)
                    mailNumbers(mailNumbers.Length - 1) = item("mailOutNumber")
                    AddToMailOut(senderName, senderAddress, Title, DateTime.Now, mailNumber, procedureId)


                Catch ex As BOException
                    ' Database errors and missing keys are logged separately, and the loop goes on
                    ' with the next item.
                    Logger.Error($"Ошибка во время записи данных о запросе по работнику {JsonConvert.SerializeObject(item)} в БД", ex)
                Catch ex As Exception
                    Logger.Error($"Ошибка при получении данных о запросе по работнику: {JsonConvert.SerializeObject(item)}", ex)
                End Try
            Next

            Me.Cursor = Cursors.Default
            ' The form is closed before navigation, and the workspace is then switched to this
            ' procedure if another one is current.
            Me.Close()

            Me.Cursor = Cursors.WaitCursor
            Dim currentProcedureId = CType(AMABaseController.Instance, MainController).AMAState.ManProcId
            If Not procedureId = currentProcedureId Then
                CType(AMABaseController.Instance, MainController).SelectManagerProcedure(Me._managerId, Me._debtorId, Me._procedureId)
            End If
            ' Opening the mail section, then the outgoing tab, then refreshing loads the new rows
            ' into the grid before they are selected.
            AMABaseController.Instance.DoCommand("MailSection")
            AMABaseController.Instance.DoCommand("MailOutSection")
            AMAState.CurrentSection = "MailOutSection"
            AMABaseController.Instance.DoCommand("Refresh")

            Me.SelectMailOutRows(mailNumbers)

            Me.DialogResult = DialogResult.OK
            Me.Cursor = Cursors.Default
        Catch ex As Exception
            Me.Cursor = Cursors.Default
            ' Wraps the failure with a Russian message and keeps the original as the inner
            ' exception.
            Throw New Exception("Ошибка при добавлении записей об исходящих при пакетной генерации запросов", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Указать дату приказа об увольнении для всех выбранных работников в форме "Свойства работника"
    ''' </summary>
    ''' <param name="contentArgs">SelectedWorkers</param>
    ''' <param name="args">DismissalDate</param>
    ''' <remarks></remarks>
    Public Sub SetWorkersOrderDate(contentArgs As String, args As String) Implements IWorkersPacketRequestExternal.SetWorkersOrderDate
        ' Nothing happens if the user answers No; on Yes the JSON array of worker Guids is
        ' dismissed with the parsed date.
        If Alert.YesNo(Me, "Указать дату приказа об увольнении для всех выбранных работников в форме ""Свойства работника""?") Then
            Dim workers = JsonConvert.DeserializeObject(Of Guid())(contentArgs)
            Dim dismissalDate As DateTime
            ' Parsed with the current culture's date formats; text that fails to parse raises
            ' InvalidCastException and the form stays open.
            If DateTime.TryParse(args, dismissalDate) Then
                WorkerBO.DismissWorkersByDate(workers, dismissalDate)
                Me.Close()
            Else
                Throw New InvalidCastException("Невалидная дата увольнения")
            End If
        End If
    End Sub

#Region "Получение данных"

    ''' <summary>
    ''' Lists only workers with no order date; for notifications those already notified are also
    ''' left out.
    ''' </summary>
    Private Function GetWorkers() As List(Of WorkerInfo)
        Dim workersInfo As List(Of WorkerInfo) = New List(Of WorkerInfo)

        Dim ds = WorkerBO.GetByDeptorId(_debtorId)

        If ds IsNot Nothing Then

            For Each worker In ds.Worker
                If worker.Isorder_dateNull() Then
                    ' For any type other than Notification, the notification date is not checked.
                    If Not Me._requestType = TypeWorkerPacketRequest.Notification OrElse worker.Isdate_notificationNull() Then
                        Dim fullname = New Text.StringBuilder()
                        ' Name parts are joined with single spaces, and null parts are skipped.
                        If Not worker.IslastnameNull() And worker.lastname IsNot String.Empty Then
                            fullname.Append(worker.lastname)
                        End If
                        If Not worker.IsfirstnameNull() And worker.firstname IsNot String.Empty Then
                            If fullname.Length > 0 Then fullname.Append(" ")
                            fullname.Append(worker.firstname)
                        End If
                        If Not worker.IsmiddlenameNull() And worker.middlename IsNot String.Empty Then
                            If fullname.Length > 0 Then fullname.Append(" ")
                            fullname.Append(worker.middlename)
                        End If

                        ' Null address parts are replaced by empty strings on the dataset row
                        ' itself before the full address is built.
                        If worker.Ispost_indexNull() Then worker.post_index = String.Empty
                        If worker.Isregion1Null() Then worker.region1 = String.Empty
                        If worker.IscityNull() Then worker.city = String.Empty
                        If worker.Isa_addressNull() Then worker.a_address = String.Empty

                        Dim address = StringUtils.GetFullAddress(worker.post_index, worker.region1, worker.city, worker.a_address)
                        ' The sex flag is inverted before being passed where PrintEnvelopes passes
                        ' its male flag; the genitive name feeds the order file name.
                        Dim workerInfo As WorkerInfo = New WorkerInfo() With
                                                          {.Id = worker.worker_id,
                                                           .LastName = worker.lastname,
                                                           .FirstName = worker.firstname,
                                                           .MiddleName = worker.middlename,
                                                           .Position = worker.position,
                                                           .PositionGenetive = DeclensionUtils.GetTextToPadezh(worker.position, Padezh.Genitive),
                                                           .FullNameGenetive = MorpherDeclension.ExclusionWordsName.GetFIOToPadezh(fullname.ToString(), Padezh.Genitive, Not worker.sex),
                                                           .FullNameDative = MorpherDeclension.ExclusionWordsName.GetFIOToPadezh(fullname.ToString(), Padezh.Dative, Not worker.sex),
                                                           .Address = address}

                        workersInfo.Add(workerInfo)
                    End If
                End If
            Next
        End If

        Return workersInfo
    End Function

    Private Function GetDebtorInfo() As DebtorFullInfo
        ' Debtor details for the page snapshot.
        Return DeptorBO.GetDebtorInfo(Me._debtorId)
    End Function

    Private Function GetManagerInfo() As ManagerFullInfo
        ' Uses _managerId, so it receives Guid.Empty when the procedure row was not found.
        Return ManagerBO.GetManagerInfo(Me._managerId)
    End Function

    Private Function GetProcedureInfo()
        ' Procedure details for the page snapshot, looked up by the manager-procedure id.
        Return OBVEVO.Data.BO.ManagerProcedureBO.GetManagerProcedureInfo(Me._manProcId)
    End Function

    ''' <summary>
    ''' Falls back to Guid.Empty while _managerProcedure is Nothing.
    ''' </summary>
    Private Function GetManagerId() As Guid
        If Me._managerProcedure IsNot Nothing Then
            Return Me._managerProcedure.manager_id
        End If

        Return Guid.Empty
    End Function

    ''' <summary>
    ''' First debtor row for _debtorId, or Nothing when there is none.
    ''' </summary>
    Private Function GetDebtor() As DeptorDS.DeptorRow
        Dim dsDebtor_ = DeptorBO.GetById(Me._debtorId)
        If dsDebtor_.Deptor.Count > 0 Then
            Return dsDebtor_.Deptor(0)
        End If

        Return Nothing
    End Function

    ''' <summary>
    ''' First manager-procedure row, or Nothing; the other lookups depend on this result.
    ''' </summary>
    Private Function GetManProc() As ManagerProcedureDS.ManagerProcedureRow
        Dim dsManProc = ManagerProcedureBO.GetByManProcId(Me._manProcId)
        If dsManProc.ManagerProcedure.Count > 0 Then
            Return dsManProc.ManagerProcedure(0)
        End If

        Return Nothing
    End Function

    ''' <summary>
    ''' Same Guid.Empty fallback as GetManagerId.
    ''' </summary>
    Private Function GetProcId() As Guid
        If Me._managerProcedure IsNot Nothing Then
            Return Me._managerProcedure.procedure_id
        End If

        Return Guid.Empty
    End Function
#End Region

#Region "Печать приказов"

    ''' <summary>
    ''' Builds conditional markup: VML-aware readers such as Word see a v:shape with v:imagedata,
    ''' other readers see an &lt;img&gt; linked to that shape through v:shapes.
    ''' </summary>
    Private Function AddImageTemplateImage(src As String, width As Integer, height As Integer, ByVal imageNames As ArrayList, ByVal relativePath As String) As String
        ' The shape number is the four-digit list count before this call's add: a count of 3 gives
        ' "0003" and the id "_x0000_i0003".
        Dim imageNumber As String = String.Format("{0:0000}", imageNames.Count)

        Dim res As StringBuilder = New StringBuilder()

        res.Append("<!--[if gte vml 1]>")

        res.Append("<v:shape id=""_x0000_i" + imageNumber + """")
        res.Append("type=""#_x0000_t75""")
        res.Append("style='width:" & width & "px; height:" & height & "px; color: ffffff;'")
        res.Append("o:allowoverlap=""f"">")
        ' The image path is relative to the HTML file and uses a backslash, matching the
        ' "<name>_files" folder written next to it.
        res.Append("<v:imagedata src=""" + relativePath + "\" + src + """ o:title=""img" + imageNumber + """ />")
        res.Append("</v:shape>")

        res.Append("<![endif]-->")

        res.Append("<![if !vml]>")
        res.Append("<img src=""" + relativePath + "\" + src + """ v:shapes=""_x0000_i" + imageNumber + """>")
        res.Append("<![endif]>")

        ' Adding the name here is a second add for the same image in the callers, which raises the
        ' next image's number by two.
        imageNames.Add(src)


        Return res.ToString()
    End Function

    ''' <summary>
    ''' Cоздание файла, доступного для чтения, удаление старой версии
    ''' </summary>
    ''' <param name="fileName"></param>
    Private Sub CreateReadOnlyTemplate(ByVal fileName As String)
        ' Inserts "orig." before the last extension, so "Приказ.doc" becomes "Приказ.orig.doc" in
        ' the same folder.
        Dim fileParts = fileName.Split("."c)
        fileParts(fileParts.Count - 1) = "orig." & fileParts(fileParts.Count - 1)
        Dim arrivedLetterTemplate = String.Join(".", fileParts)
        ' A previous read-only copy has its attributes cleared first, since File.Copy cannot
        ' overwrite a read-only file.
        If File.Exists(arrivedLetterTemplate) Then
            File.SetAttributes(arrivedLetterTemplate, FileAttributes.Normal)
        End If
        File.Copy(fileName, arrivedLetterTemplate, True)
        ' Adds ReadOnly and Hidden to the attributes the copy already has.
        File.SetAttributes(arrivedLetterTemplate, File.GetAttributes(arrivedLetterTemplate) Or FileAttributes.ReadOnly Or FileAttributes.Hidden)
    End Sub

    ''' <summary>
    ''' Returns a bare file name, not a path, that is not yet taken as a directory in the target
    ''' folder, creating that folder if needed.
    ''' </summary>
    Private Function GetNextFileNameTmp(baseName As String) As String
        Dim index As Integer = 0
        Dim file As String = baseName
        Dim dir As String
        ' Notifications go in the outgoing-mail folder; orders go in the worker-orders folder and
        ' get a ten-digit ddMMyyHHmm timestamp.
        If Me._requestType = TypeWorkerPacketRequest.Notification Then
            dir = CorrespondenceFolders.GetMailTypeFolder(Me._manProcId, DBCommon.MailTypeEnum.MailOut)
        Else
            dir = FileStorageBO.GetWorkerOrdersPath(Me._manProcId)
            file = file & "_" & DateTime.Now.ToString("ddMMyyHHmm")
        End If

        If (Not System.IO.Directory.Exists(dir)) Then
            System.IO.Directory.CreateDirectory(dir)
        End If

        Dim target As String = Path.Combine(dir, file)

        ' Checks for directories because notifications get a per-file subfolder; a clash gives
        ' baseName_1, then baseName_2, and so on, without the timestamp.
        While Directory.Exists(target)
            index += 1
            file = baseName & "_" & index.ToString()
            target = Path.Combine(dir, file)
        End While

        Return file
    End Function

    ''' <summary>
    ''' Returns the folder where the final .doc goes and creates it if missing; notifications get
    ''' their own subfolder named after the file.
    ''' </summary>
    Private Function GetCurrentFilePath(fileName As String) As String
        Dim resultFolder As String = String.Empty
        If Me._requestType = TypeWorkerPacketRequest.Notification Then
            resultFolder = CorrespondenceFolders.GetMailTypeFolder(Me._manProcId, DBCommon.MailTypeEnum.MailOut)
            resultFolder = Path.Combine(resultFolder, fileName)
        Else
            resultFolder = FileStorageBO.GetWorkerOrdersPath(Me._manProcId)
        End If

        If Not Directory.Exists(resultFolder) Then
            Directory.CreateDirectory(resultFolder)
        End If
        Return resultFolder
    End Function

#End Region

#Region "Добавление в исходящие"

    ''' <summary>
    ''' Builds one MailOut row with is_list and include_report False, the type set to Other and an
    ''' empty receipt date, then inserts it and writes the change log.
    ''' </summary>
    Private Sub AddToMailOut(ByVal senderName As String,
                             ByVal senderAddress As Object,
                             ByVal documentName As String,
                             ByVal docDate As DateTime,
                             ByVal mailNumber As Object,
                             ByVal manProcId As Guid)
        Dim sender As String = String.Empty
        Dim sender_address As String = String.Empty
        Dim mail_out_number As String = String.Empty

        ' Null arguments become empty strings, so no column gets Nothing.
        If senderName IsNot Nothing Then
            sender = senderName.ToString()
        End If

        If senderAddress IsNot Nothing Then
            sender_address = senderAddress.ToString()
        End If

        If mailNumber IsNot Nothing Then
            mail_out_number = mailNumber.ToString()
        End If

        Dim ds = New MailOutDS()
        Dim row As MailOutDS.MailOutRow = MailOutBO.NewMailOutRow(ds)

        DBCommon.SetDbValue(row, "manproc_id", Util.FormatGuid(manProcId), DBCommon.DBTypeEnum.Guid)
        DBCommon.SetDbValue(row, "is_list", "False", DBCommon.DBTypeEnum.Boolean)

        ' Only the date part of docDate is stored as the send date.
        DBCommon.SetDbValue(row, "send_date", Util.GetDate(docDate.Date), DBCommon.DBTypeEnum.Date)
        DBCommon.SetDbValue(row, "mail_number", mail_out_number, DBCommon.DBTypeEnum.String)
        DBCommon.SetDbValue(row, "receipt_date", String.Empty, DBCommon.DBTypeEnum.String)
        DBCommon.SetDbValue(row, "sender", sender, DBCommon.DBTypeEnum.String)
        DBCommon.SetDbValue(row, "sender_address", sender_address, DBCommon.DBTypeEnum.String)

        DBCommon.SetDbValue(row, "type_request", CStr(OBVEVO.Domain.PacketRequest.RequestTypeEnum.Other), DBCommon.DBTypeEnum.String)
        DBCommon.SetDbValue(row, "include_report", "False", DBCommon.DBTypeEnum.Boolean)
        DBCommon.SetDbValue(row, "document_name", documentName, DBCommon.DBTypeEnum.String)
        Dim typeEnvelope = Settings.Instance.AMailRegistryTypeEnvelope
        ' The envelope type is set only when the setting is non-empty; otherwise the column keeps
        ' the value NewMailOutRow gave it.
        If Not String.IsNullOrEmpty(typeEnvelope) Then
            DBCommon.SetDbValue(row, "type_envelope", typeEnvelope, DBCommon.DBTypeEnum.String)
        End If
        ds.MailOut.AddMailOutRow(row)

        ' The insert must come before logging, because the log text is read from the same row.
        MailOutBO.Create(ds)
        SaveLogs(ds, row)
    End Sub

    ''' <summary>
    ''' Clears the grid selection, then selects the first row whose "_mail_no" cell text equals each
    ''' number; numbers not found are skipped.
    ''' </summary>
    Private Sub SelectMailOutRows(mailNumbers As Object())
        Dim grid = Me.AMAState.ContentView.ContentViewState.GridControl.Grid
        grid.SelectedRows.Clear()

        For Each mailNumber As String In mailNumbers
            Dim item = grid.DataRows.Cast(Of Xceed.Grid.DataRow)() _
                .FirstOrDefault(Function(x) x.Cells("_mail_no").Value.ToString() = mailNumber)
            If item IsNot Nothing Then
                grid.SelectedRows.Add(item)
            End If
        Next

    End Sub

    ''' <summary>
    ''' Обработка логов
    ''' </summary>
    ''' <param name="ds"></param>
    ''' <param name="row"></param>
    ''' <remarks></remarks>
    Private Sub SaveLogs(ByVal ds As MailOutDS, ByVal row As MailOutDS.MailOutRow)
        Dim logs As LogsController = New LogsController
        ' Records a creation entry for the row under the current user and this form's
        ' manager-procedure id.
        logs.AddLogsToRow(row, "Создана запись ", CreateInfoLogs(row), WorkspaceState.CurrentUser.Id, Me._manProcId)
        ' Writes the queued log entries to the database.
        logs.SaveLogsToDB(Nothing)
    End Sub

    ''' <summary>
    ''' Формируем текст для лога
    ''' </summary>
    ''' <param name="row"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function CreateInfoLogs(ByVal row As MailOutDS.MailOutRow) As String
        ' Gives, for example, "Номер исх. 12, <title>, получатель <sender>, дата отправки <short
        ' date>".
        Dim info = String.Format("Номер исх. {0}, {1}, получатель {2}, дата отправки {3}",
                                 row.mail_number, row.document_name, row.sender, row.send_date.ToShortDateString())
        ' The report clause is added only when include_report is set, and rows from AddToMailOut
        ' always have it False, so it never appears for them.
        If row.include_report Then
            info += $", установлен признак отображения в отчёте, формулировка для отчёта: ""{row.report_string}"""
        End If

        Return info
    End Function

#End Region

End Class
End Namespace
