' Hosts a browser page for preparing batch documents about dismissing a debtor's workers, and
' exposes IWorkersPacketRequestExternal methods as the page's entry points. The constructor loads
' the debtor row and manager procedure row and derives the manager and procedure ids; requestType
' then decides the title, which workers are listed, how files are named and where they are stored.
' GetViewContent hands the page a JSON snapshot of workers, debtor, manager and procedure.
' OpenRequestWord and PrintRequest take the page's HTML and render it through a temporary HTML
' file into a Word document. That document is either kept in storage with a hidden read-only
' ".orig." copy or printed. AddToMailOut writes outgoing-mail rows, closes the form and moves the
' main window to the outgoing mail list with the new rows selected.
Imports System.IO
Imports System.Text
Imports System.Text.RegularExpressions

Imports Newtonsoft.Json
Imports OBVEVO.Common
Imports OBVEVO.Common.CS
Imports OBVEVO.Data
Imports OBVEVO.Data.BO
Imports OBVEVO.Data.LogsController
Imports OBVEVO.Domain
Imports OBVEVO.Domain.Debtor.DebtorData
Imports OBVEVO.Domain.Declension
Imports OBVEVO.Domain.Workers.PacketRequest
Imports OBVEVO.Reports.BO
Imports OBVEVO.Reports.GeneratorUtil
Imports GALRIRIX.PrintEnvelope
Imports GALRIRIX.PrintEnvelopeAPI
Imports OBVEVO.SharpUtils.Actions
Imports OBVEVO.Analytics
Imports Slepov.Russian.Morpher
Imports System.ComponentModel
Imports OBVEVO.UIBase
Imports OBVEVO.WebForms
Imports System.Reflection
Imports OBVEVO.WebForms.Interfaces.BrowsersExternal.WorkersPacketRequest

Namespace ManagerProcedureForms
<System.Runtime.InteropServices.ComVisible(True)>
Partial Public Class WorkersPacketRequestForm
    Inherits WebBrowserFormBase
    Implements IWorkersPacketRequestExternal

    ''' <summary>
    ''' Shared by all instances; only AddToMailOut writes to it, logging each failed entry so the
    ''' rest of the batch still gets processed.
    ''' </summary>
    Private Shared Logger As log4net.ILog = log4net.LogManager.GetLogger(GetType(WorkersPacketRequestForm))
    ''' <summary>
    ''' deptorId and managerProcId come from the constructor. managerId and procedureId are derived
    ''' from managerProcedureRow and are Guid.Empty when no procedure row was found.
    ''' </summary>
    Private deptorId As Guid
    Private managerProcId As Guid
    Private managerId As Guid
    Private procedureId As Guid
    ''' <summary>
    ''' Drives the form title, the worker filter in getWorkers, the file name pattern, the storage
    ''' folder and the analytics labels.
    ''' </summary>
    Private requestType As TypeWorkerPacketRequest

    ''' <summary>
    ''' Nothing when the debtor lookup returns no rows. Name readers check for that, and the row is
    ''' passed as is to the envelope sender fill.
    ''' </summary>
    Private deptor As DeptorDS.DeptorRow
    Private managerProcedureRow As ManagerProcedureDS.ManagerProcedureRow
    ''' <summary>
    ''' Held in a field for printing only; the edit path in OpenRequestWord uses a local worker
    ''' instead.
    ''' </summary>
    Private backgroundWorkerLetter As BackgroundWorker

    ''' <summary>
    ''' Re-read from the main controller singleton on every access, so it always reflects the
    ''' procedure currently active in the main window rather than this form's managerProcId.
    ''' </summary>
    Private ReadOnly Property CurrentState() As WorkspaceState
        Get
            Return CType(AMABaseController.Instance, MainController).AMAState
        End Get
    End Property

    ''' <summary>
    ''' Order matters here: managerProcedureRow must be loaded before getProcId and getManagerId
    ''' run, because both read that field and fall back to Guid.Empty when it is Nothing.
    ''' </summary>
    Public Sub New(deptorId As Guid, managerProcId As Guid, packetRequestType As TypeWorkerPacketRequest)
        InitializeComponent()
        Me.deptorId = deptorId
        Me.managerProcId = managerProcId
        Me.deptor = getDeptor()
        Me.managerProcedureRow = getManProc()
        Me.procedureId = getProcId()
        Me.managerId = getManagerId()
        Me.requestType = packetRequestType
        ' Both order types use the order title. Only Notification keeps the notice title from the
        ' designer.
        If Me.requestType = TypeWorkerPacketRequest.T8 OrElse Me.requestType = TypeWorkerPacketRequest.T8a Then
            ' Any other request type keeps the title set in the designer.
            MyBase.Text = "Приказ о расторжении трудового договора"
        End If

        ' The page is loaded only once the form's Load event fires, not in the constructor.
        AddHandler Me.Load, AddressOf HandleFormLoad
    End Sub

    Public Sub HandleFormLoad(sender As Object, e As EventArgs)
        ' Every request type loads the same page; the page tells the types apart through the
        ' RequestType value returned by GetViewContent.
        WebBrowser.Navigate(Helpers.PathHelper.WorkersNotificationPath)
        SetContextMenuItemForInputElement()
        SendScreenToGoogleAnalitycs(Me.Text)
    End Sub

    Public Overrides Function GetFormName() As String
        Return "workersPacketRequest"
    End Function

    Public Overrides Sub CloseForm() Implements IWorkersPacketRequestExternal.CloseForm
        Me.Close()
    End Sub

    ''' <summary>
    ''' Fetches the manager procedure afresh instead of using managerProcedureRow, so the
    ''' declaration date and mail mask reflect the current database state. The code indexes row 0
    ''' without a check, so an unknown managerProcId throws here. A null declaration date or null
    ''' mask becomes an empty string in the JSON.
    ''' </summary>
    Public Function GetViewContent() As String Implements IWorkersPacketRequestExternal.GetViewContent
        Dim manProcDs = ManagerProcedureBO.GetByManProcId(managerProcId)
        Dim manProcRow = manProcDs.ManagerProcedure(0)
        Dim requestInfo As New WorkerPacketRequestInfo() With {
            .Workers = getWorkers(),
            .DebtorInfo = getDebtorFullInfo(),
            .ManagerInfo = getManagerFullInfo(),
            .ProcedureInfo = getProcedureInfo(),
            .RequestType = requestType,
            .DeclarationDate = CStr(IIf(IsDBNull(manProcRow("declaration_date")), String.Empty, DBCommon.StringDBValue(manProcRow, "declaration_date", DBCommon.DBTypeEnum.Date))),
            .MailOutMask = If(manProcRow.Ismask_mail_outNull, String.Empty, manProcRow.mask_mail_out)
        }

        Return JsonConvert.SerializeObject(requestInfo)
    End Function

    Public Sub OpenRequestWordArgs(idsJson As String, content As String) Implements IWorkersPacketRequestExternal.OpenRequestWordArgs
        Try
            ' The ids only feed the analytics label, for example ["a","b"] gives "a_b_". Any parse
            ' or send failure is swallowed by the empty Catch.
            Dim debtorIds = JsonConvert.DeserializeObject(Of String())(idsJson)
            If debtorIds IsNot Nothing And debtorIds.Length > 0 Then
                Dim guids As StringBuilder = New StringBuilder()
                For Each id In debtorIds
                    guids.AppendFormat("{0}_", id)
                Next

                GoogleAnalytics.Instance().SendAction("Пакетная генерация документов по работникам",
                                                      "Редактирование", guids.ToString())
            End If
        Catch ex As Exception
        Finally
            ' Runs in every case, even after an exception. It passes an empty JSON array as
            ' workers, so the generation step sees zero workers and always takes the packet-style
            ' file name.
            OpenRequestWord(content, "[]")
        End Try
    End Sub

    ''' <summary>
    ''' Disables the form and starts generation on a background worker. It then pumps the message
    ''' loop until the worker finishes, so the page's call returns only after the document has been
    ''' produced. OnGenerationCompleted re-enables the form.
    ''' </summary>
    Public Sub OpenRequestWord(content As String, workers As String) Implements IWorkersPacketRequestExternal.OpenRequestWord
        Dim backgroundWorker As BackgroundWorker = New BackgroundWorker()
        With backgroundWorker
            .WorkerSupportsCancellation = True
            AddHandler .DoWork, AddressOf GenerateRequestDocument
            AddHandler .RunWorkerCompleted, AddressOf OnGenerationCompleted
            If Not .IsBusy Then
                Me.Enabled = False
                Progress.Start(Me, "Редактирование шаблона", "Формируем название файла", True, False)
                .RunWorkerAsync(New With {Key .content = content, Key .workers = workers})
            End If
            While backgroundWorker.IsBusy
                Application.DoEvents()
            End While
        End With
    End Sub

    ''' <summary>
    ''' Runs when the worker finishes, on the thread that started it. It closes the progress window,
    ''' records statistics and an analytics event labelled by request type, and undoes the
    ''' Me.Enabled = False set in OpenRequestWord.
    ''' </summary>
    Public Sub OnGenerationCompleted(sender As Object, e As RunWorkerCompletedEventArgs)

        Progress.CloseP()
        CType(AMABaseController.Instance, MainController).DoSendStatisticToDatamart(Interop.Datamart.DMStatisticSections.WorkersPacketRequestEdit, Nothing)
        GoogleAnalytics.Instance().SendAction("Пакетная генерация запросов", "Редактирование",
                                              String.Format("Редактирование {0} об увольнении сотрудников", If(requestType = TypeWorkerPacketRequest.Notification, "Уведомления", "Приказа")))
        Me.Enabled = True
    End Sub

    ''' <summary>
    ''' Background step for the edit path. It builds a unique file name, moves barcode images into a
    ''' sibling "_files" folder and adds Word VML namespaces and links to the page HTML. It then
    ''' writes the HTML to a temp file, converts it to Word, and stores and opens the result.
    ''' </summary>
    Public Sub GenerateRequestDocument(sender As Object, e As DoWorkEventArgs)
        Try
            'Пакетная генерация запросов
            Dim content As String = e.Argument.content.ToString()
            ' e.Argument is the anonymous object built in OpenRequestWord; its members are read
            ' late-bound, which needs Option Strict Off.
            Dim workers As WorkerInfo() = JsonConvert.DeserializeObject(Of WorkerInfo())(e.Argument.workers)
            Dim shortName As String = String.Empty
            ' A missing or empty debtor name leaves shortName empty before shortening.
            If Not deptor Is Nothing AndAlso Not deptor.IsnameNull AndAlso Not String.IsNullOrEmpty(deptor.name) Then
                shortName = deptor.name
            End If
            shortName = StringUtils.GetOrganizationShortName(shortName)

            Cursor = Cursors.WaitCursor
            ' Invalid path characters become underscores and then spaces do too, so the debtor
            ' part of the packet name has no spaces.
            Dim debtorName As String = PathHelper2.ReplaceInvalidChars(shortName, "_"c).Replace(" ", "_")
            Dim templateName As String = String.Empty
            Dim packFlagStr As String = String.Empty
            Dim fileNameU As String = String.Empty

            ' Only a single-worker order gets a personal file name. Notifications and multi-worker
            ' or zero-worker batches get the packet name, which carries the plural document kind
            ' and the debtor name.
            If workers.Length = 1 AndAlso requestType <> TypeWorkerPacketRequest.Notification Then
                templateName = "Приказ_об_увольнении_{0}"

                ' Builds the surname with initials from the genitive full name. For example
                ' "Иванова Петра Сергеевича" gives "Иванова_ПС", and a single-word name is used
                ' whole.
                Dim arrFIO = workers(0).FullNameGenetive.Split(" "c)
                Dim lfio = arrFIO(0)

                If (arrFIO.Length > 1) Then
                    lfio &= "_" & arrFIO(1).Substring(0, 1)

                    If (arrFIO.Length > 2) Then
                        lfio &= arrFIO(2).Substring(0, 1)
                    End If
                End If
                ' GetNewFileName adds a timestamp for orders and a counter when a same-named
                ' folder already exists.
                fileNameU = GetNewFileName(String.Format(templateName, lfio))
            Else
                templateName = "Пакет_{0}_об_увольнении_работников_{1}"
                packFlagStr = If(requestType = TypeWorkerPacketRequest.Notification, "уведомлений", "приказов")
                fileNameU = GetNewFileName(String.Format(templateName, packFlagStr, debtorName))
            End If

            ' The HTML file and its "<name>_files" folder sit side by side in the temp directory.
            ' The image tags and the style links below refer to that folder name relative to the
            ' HTML file.
            Dim htmlFileName As String = Path.Combine(Path.GetTempPath(), String.Format("{0}.html", fileNameU))
            Dim htmlFolder As String = Path.Combine(Path.GetTempPath(), String.Format("{0}_files", fileNameU))
            If Not Directory.Exists(htmlFolder) Then
                Directory.CreateDirectory(htmlFolder)
            End If

            Progress.ShowMessage("Подготавливаем изображения для шаблона..")
            ' Collects image file names for WriteLogo and WriteImageManifest. Its Count also
            ' numbers the VML shape ids in GetImageTag.
            Dim arrImage As ArrayList = New ArrayList()
            Try
                ' For each barcode name, the image is saved as PNG into the folder and the page's
                ' matching placeholder is swapped for Word-ready image markup.
                Dim barcodeList = New List(Of String)(New String() {"egrul_barcode_1.png", "egrul_barcode_2.png", "egrul_barcode_2-2.png", "egrul_barcode_3.png", "egrul_barcode_4.png", "egrul_barcode_5.png", "egrul_barcode_6.png", "egrul_barcode_7.png"})
                ' Overwritten on each iteration by the Select below, which has a case for every
                ' name in barcodeList.
                Dim barcodeImage As Image = IconList.GetImage("egrul_barcode_1.png")
                For Each item In barcodeList
                    Select Case item
                        Case "egrul_barcode_1.png"
                            barcodeImage = IconList.GetImage("egrul_barcode_1.png")
                            Exit Select
                        Case "egrul_barcode_2.png"
                            barcodeImage = IconList.GetImage("egrul_barcode_2.png")
                            Exit Select
                        Case "egrul_barcode_2-2.png"
                            barcodeImage = IconList.GetImage("egrul_barcode_2-2.png")
                            Exit Select
                        Case "egrul_barcode_3.png"
                            barcodeImage = IconList.GetImage("egrul_barcode_3.png")
                            Exit Select
                        Case "egrul_barcode_4.png"
                            barcodeImage = IconList.GetImage("egrul_barcode_4.png")
                            Exit Select
                        Case "egrul_barcode_5.png"
                            barcodeImage = IconList.GetImage("egrul_barcode_5.png")
                            Exit Select
                        Case "egrul_barcode_6.png"
                            barcodeImage = IconList.GetImage("egrul_barcode_6.png")
                            Exit Select
                        Case "egrul_barcode_7.png"
                            barcodeImage = IconList.GetImage("egrul_barcode_7.png")
                            Exit Select
                    End Select

                    Dim destName As String = Path.Combine(htmlFolder, item)
                    barcodeImage.Save(destName, Imaging.ImageFormat.Png)
                    arrImage.Add(item)
                    Dim img As String = GetImageTag(item, 115, 48, CType(arrImage, ArrayList), fileNameU & "_files")
                    ' Only placeholders written exactly as "<img data-src='name' src='...'/>" with
                    ' single quotes are replaced; any other form leaves the content unchanged.
                    content = Regex.Replace(content, "<img data-src='" & item & "' src='.*?'/>", img)
                Next

            Catch
            End Try

            ' Any failure while preparing images is swallowed by the empty Catch above, so
            ' generation goes on with whatever placeholders were already replaced.
            Progress.ShowMessage("..Подготовили изображения для шаблона")

            'добавление пространства имен Word'а для отображения страниц как в Word стиле
            content = Regex.Replace(content, "<html", "<html xmlns:v=""urn:schemas-microsoft-com:vml"" xmlns:o=""urn:schemas-microsoft-com:office:office""")
            ' Adds the file-list and edit-data links only when the HTML has none yet and contains
            ' a "<style>" tag. For fileNameU "X" the link is "X_files\filelist.xml", and the links
            ' are inserted before every "<style>" occurrence.
            If Not content.Contains("filelist.xml") AndAlso content.Contains("<style>") Then
                Dim styleLink As String = "<link rel=""File-List"" href=""" & fileNameU & "_files\filelist.xml"">"
                styleLink += "<link rel=""Edit-Time-Data"" href=""" & fileNameU & "_files\editdata.mso"">"
                styleLink += "<!--[if !mso]><style>v\:* {behavior:url(#default#VML);}</style><![endif]-->"

                content = Regex.Replace(content, "<style>", styleLink & "<style>")
            End If

            Progress.ShowMessage("Формируем HTML файл..")
            ' False overwrites any earlier temp HTML of the same name; the content is written as
            ' UTF-8.
            Using sw As New StreamWriter(htmlFileName, False, System.Text.Encoding.UTF8)
                sw.Write(content)
            End Using
            Progress.ShowMessage("..Сформировали HTML файл.")

            ' The returned path is the converted document, which the steps below copy into storage
            ' or open directly.
            Dim wordFilePath As String = ComBO.HtmlToWord(htmlFileName, True, False)
            'Запись логотипа АУ
            WriteLogo(managerId, htmlFolder, arrImage)
            ' Both calls work on htmlFolder and arrImage after conversion, leaving the folder's
            ' images and manifest next to the temp HTML.
            WriteImageManifest(arrImage, Util.ConvertLongToGuid(166), htmlFolder, htmlFolder)

            '19.04.2022 в каком-то случае файл заменялся. Отловить этот случай не удалось
            '...прибегаем к протоколированию изменений...
            Dim filePath As String = Path.Combine(GetFileStoragePath(fileNameU), $"{fileNameU}.doc")

            ' For Notification the storage path includes a subfolder named after the file (see
            ' GetFileStoragePath). Paths of 254 characters or fewer are stored, tracked, opened
            ' and logged with the storage path; a longer path skips storage, and the temp
            ' conversion result is opened and logged instead.
            If filePath.Length <= 254 Then
                If Not Directory.Exists(Path.GetDirectoryName(filePath)) Then
                    Directory.CreateDirectory(Path.GetDirectoryName(filePath))
                End If

                ' True overwrites a same-named document already in storage.
                File.Copy(wordFilePath, filePath, True)

                ' The snapshot is taken before Word opens the file, so the ".orig." copy holds the
                ' unedited generated version.
                PrepareToTrack(filePath)

                ComBO.OpenWordDocument(filePath, True, False, False, False, False, "")

                ' Logged against CurrentState.ManProcId, the procedure active in the main window,
                ' not this form's managerProcId.
                AddInfoToLogAboutGenerationDocument(CurrentState.ManProcId, WorkspaceState.CurrentUser?.Id, fileNameU, filePath, Guid.Empty, Logs.ActionType.GenerateDocument, Logs.SectionType.PacketRequest, "Document")
            Else
                ComBO.OpenWordDocument(wordFilePath, True, False, False, False, False, "")

                AddInfoToLogAboutGenerationDocument(CurrentState.ManProcId, WorkspaceState.CurrentUser?.Id, fileNameU, wordFilePath, Guid.Empty, Logs.ActionType.GenerateDocument, Logs.SectionType.PacketRequest, "Document")
            End If
        Catch err As UnauthorizedAccessException
            Alert.Warning(Me, err.Message)
        Catch ex As PathTooLongException
            Alert.Warning(Me, ex.Message)
        Finally
            ' Only access and path-length errors become warnings above. Any other exception leaves
            ' DoWork and reaches OnGenerationCompleted through the worker's result arguments.
            Me.Cursor = Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' Only records a statistic. Integers outside the enum are ignored, and a defined value with no
    ''' case here, such as Notification, sends nothing.
    ''' </summary>
    Public Sub OnSelectT8TemplateType(templateType As Integer) Implements IWorkersPacketRequestExternal.OnSelectT8TemplateType
        Dim amaCtrl = CType(AMABaseController.Instance, MainController)

        If Not [Enum].IsDefined(GetType(TypeWorkerPacketRequest), templateType) Then
            Exit Sub
        End If

        Select Case templateType
            Case TypeWorkerPacketRequest.T8
                amaCtrl.DoSendStatisticToDatamart(Interop.Datamart.DMStatisticSections.tsEditingNotificationPacketPacket, Nothing)
                Exit Sub
            Case TypeWorkerPacketRequest.T8a
                amaCtrl.DoSendStatisticToDatamart(Interop.Datamart.DMStatisticSections.tsEditingOrderPacketPacket, Nothing)
                Exit Sub
        End Select
    End Sub

    ''' <summary>
    ''' Mirrors OpenRequestWord but keeps the worker in backgroundWorkerLetter and leaves disabling
    ''' the form to the DoWork handler. The message-pumping wait likewise makes the call return only
    ''' after printing has finished.
    ''' </summary>
    Public Sub PrintRequest(content As String, workers As String) Implements IWorkersPacketRequestExternal.PrintRequest
        backgroundWorkerLetter = New BackgroundWorker()
        With backgroundWorkerLetter
            .WorkerSupportsCancellation = True
            AddHandler .DoWork, AddressOf BackgroundWorkerPrintRequest_DoWork
            AddHandler .RunWorkerCompleted, AddressOf BackgroundWorkerPrintRequest_RunWorkerCompleted
            If Not .IsBusy Then
                Progress.Start(Me, "Печать запросов", "Формируем название файла", True, False)
                .RunWorkerAsync(New With {Key .content = content, Key .workers = workers})
            End If
            While backgroundWorkerLetter.IsBusy
                Application.DoEvents()
            End While
        End With
    End Sub

    ''' <summary>
    ''' Closes progress, records print statistics and analytics, and re-enables the form that
    ''' BackgroundWorkerPrintRequest_DoWork disabled.
    ''' </summary>
    Private Sub BackgroundWorkerPrintRequest_RunWorkerCompleted(sender As Object, e As RunWorkerCompletedEventArgs)
        Progress.CloseP()
        CType(AMABaseController.Instance, MainController).DoSendStatisticToDatamart(Interop.Datamart.DMStatisticSections.WorkersPacketRequestPrint, Nothing)
        GoogleAnalytics.Instance().SendAction("Пакетная генерация запросов", "Печать",
                                            String.Format("Печать {0} об увольнении сотрудников", If(requestType = TypeWorkerPacketRequest.Notification, "Уведомления", "Приказа")))

        Me.Enabled = True
    End Sub

    ''' <summary>
    ''' Same naming, image, namespace and HTML steps as GenerateRequestDocument. Instead of opening
    ''' Word it prints from the temp HTML file, and any exception is shown through
    ''' Progress.ShowError rather than escaping the worker.
    ''' </summary>
    Private Sub BackgroundWorkerPrintRequest_DoWork(sender As Object, e As DoWorkEventArgs)
        Me.Cursor = Cursors.WaitCursor
        Try
            Me.Enabled = False

            Dim shortName As String = String.Empty
            If Not deptor Is Nothing AndAlso Not deptor.IsnameNull AndAlso Not String.IsNullOrEmpty(deptor.name) Then
                shortName = deptor.name
            End If
            shortName = StringUtils.GetOrganizationShortName(shortName)

            Dim content As String = e.Argument.content.ToString()
            Dim workers As WorkerInfo() = JsonConvert.DeserializeObject(Of WorkerInfo())(e.Argument.workers)
            Dim debtorName As String = PathHelper2.ReplaceInvalidChars(shortName, "_"c).Replace(" ", "_")
            Dim templateName As String = String.Empty
            Dim packFlagStr As String = String.Empty
            Dim fileNameU As String = String.Empty

            'при формировании "Приказа" в название файла дописывалась Фамилия первого работника.
            If workers.Length = 1 AndAlso requestType <> TypeWorkerPacketRequest.Notification Then

                ' Same surname-with-initials rule as the edit path, so both paths name a
                ' single-worker order the same way.
                templateName = "Приказ_об_увольнении_{0}"
                Dim arrFIO = workers(0).FullNameGenetive.Split(" "c)
                Dim lfio As String = arrFIO(0)

                If (arrFIO.Length > 1) Then
                    lfio &= "_" & arrFIO(1).Substring(0, 1)

                    If (arrFIO.Length > 2) Then
                        lfio &= arrFIO(2).Substring(0, 1)
                    End If
                End If

                fileNameU = GetNewFileName(String.Format(templateName, lfio))
            Else
                templateName = "Пакет_{0}_об_увольнении_работников_{1}"
                packFlagStr = If(requestType = TypeWorkerPacketRequest.Notification, "уведомлений", "приказов")
                fileNameU = GetNewFileName(String.Format(templateName, packFlagStr, debtorName))
            End If

            Dim htmlFileName As String = Path.Combine(Path.GetTempPath(), String.Format("{0}.html", fileNameU))
            Dim htmlFolder As String = Path.Combine(Path.GetTempPath(), String.Format("{0}_files", fileNameU))
            If Not Directory.Exists(htmlFolder) Then
                Directory.CreateDirectory(htmlFolder)
            End If

            Progress.ShowMessage("Подготавливаем изображения для шаблона..")
            Dim arrImage As ArrayList = New ArrayList()
            Try
                Dim barcodeList = New List(Of String)(New String() {"egrul_barcode_1.png", "egrul_barcode_2.png", "egrul_barcode_2-2.png", "egrul_barcode_3.png", "egrul_barcode_4.png", "egrul_barcode_5.png", "egrul_barcode_6.png", "egrul_barcode_7.png"})
                Dim barcodeImage As Image = IconList.GetImage("egrul_barcode_1.png")
                For Each item In barcodeList
                    Select Case item
                        Case "egrul_barcode_1.png"
                            barcodeImage = IconList.GetImage("egrul_barcode_1.png")
                            Exit Select
                        Case "egrul_barcode_2.png"
                            barcodeImage = IconList.GetImage("egrul_barcode_2.png")
                            Exit Select
                        Case "egrul_barcode_2-2.png"
                            barcodeImage = IconList.GetImage("egrul_barcode_2-2.png")
                            Exit Select
                        Case "egrul_barcode_3.png"
                            barcodeImage = IconList.GetImage("egrul_barcode_3.png")
                            Exit Select
                        Case "egrul_barcode_4.png"
                            barcodeImage = IconList.GetImage("egrul_barcode_4.png")
                            Exit Select
                        Case "egrul_barcode_5.png"
                            barcodeImage = IconList.GetImage("egrul_barcode_5.png")
                            Exit Select
                        Case "egrul_barcode_6.png"
                            barcodeImage = IconList.GetImage("egrul_barcode_6.png")
                            Exit Select
                        Case "egrul_barcode_7.png"
                            barcodeImage = IconList.GetImage("egrul_barcode_7.png")
                            Exit Select
                    End Select

                    Dim destName As String = Path.Combine(htmlFolder, item)
                    barcodeImage.Save(destName, Imaging.ImageFormat.Png)
                    arrImage.Add(item)
                    Dim img As String = GetImageTag(item, 115, 48, CType(arrImage, ArrayList), fileNameU & "_files")
                    content = Regex.Replace(content, "<img data-src='" & item & "' src='.*?'/>", img)
                Next

            Catch
            End Try

            Progress.ShowMessage("..Подготовили изображения для шаблона")

            'добавление пространства имен Word'а для отображения страниц как в Word стиле
            content = Regex.Replace(content, "<html", "<html xmlns:v=""urn:schemas-microsoft-com:vml"" xmlns:o=""urn:schemas-microsoft-com:office:office""")
            If Not content.Contains("filelist.xml") AndAlso content.Contains("<style>") Then
                Dim styleLink As String = "<link rel=""File-List"" href=""" & fileNameU & "_files\filelist.xml"">"
                styleLink += "<link rel=""Edit-Time-Data"" href=""" & fileNameU & "_files\editdata.mso"">"
                styleLink += "<!--[if !mso]><style>v\:* {behavior:url(#default#VML);}</style><![endif]-->"

                content = Regex.Replace(content, "<style>", styleLink & "<style>")
            End If

            ' Shows the full temp HTML path to the user before the file is written.
            Progress.ShowMessage(String.Format("В файле" & vbCrLf & """{0}""", htmlFileName))
            Progress.ShowMessage("Формируем HTML файл..")

            Using sw As New StreamWriter(htmlFileName, False, System.Text.Encoding.UTF8)
                sw.Write(content)
            End Using
            Progress.ShowMessage("..Сформировали HTML файл.")

            Dim wordFilePath As String = ComBO.HtmlToWord(htmlFileName, True, False)

            'Запись логотипа АУ
            WriteLogo(managerId, htmlFolder, arrImage)
            WriteImageManifest(arrImage, Util.ConvertLongToGuid(166), htmlFolder, htmlFolder)

            Dim filePath As String = Path.Combine(GetFileStoragePath(fileNameU), $"{fileNameU}.doc")
            ' Storage and the ".orig." tracking copy happen only within the 254-character limit.
            ' When the path is longer, nothing is stored and printing still goes ahead.
            If filePath.Length <= 254 Then
                If Not Directory.Exists(Path.GetDirectoryName(filePath)) Then
                    Directory.CreateDirectory(Path.GetDirectoryName(filePath))
                End If

                File.Copy(wordFilePath, filePath, True)

                PrepareToTrack(filePath)
            End If

            ' Prints from the HTML file; the converted Word file is used only for the stored copy.
            ComBO.PrintHtmlWordDocument(htmlFileName, Me, True, Nothing)
        Catch ex As Exception
            Progress.ShowError(Me, ex.Message, ex)
        Finally
            Me.Cursor = Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' Returns a JSON array of three numbers: the last used outgoing number (next number minus
    ''' one), the total mail count and the count for the current year. For example, a next number of
    ''' 15 with 14 letters, 3 of them this year, gives "[14,14,3]". Any failure becomes a generic
    ''' exception.
    ''' </summary>
    Public Function GetLastMailOutNumber() As String Implements IWorkersPacketRequestExternal.GetLastMailOutNumber
        Dim result As String
        Try
            Dim lastMailNumber = BO.MailOutBO.GetNextMailNumberSimply(managerProcId) - 1
            Dim countMail = BO.MailOutBO.GetCountMail(managerProcId)
            Dim countMailInYear = BO.MailOutBO.GetCountMailInYear(managerProcId, New SimpleTimeProvider())
            result = JsonConvert.SerializeObject(New Long() {lastMailNumber, countMail, countMailInYear})
        Catch ex As Exception
            Throw New Exception("Ошибка при получении последнего номера исходящего")
        End Try

        Return result
    End Function

    Public Sub PrintEnvelopes(envelopesJson As String) Implements IWorkersPacketRequestExternal.PrintEnvelopes
        Try
            Me.Cursor = Cursors.WaitCursor

            ' Each dictionary describes one envelope, read by the keys "name" and "index". An
            ' empty list shows nothing.
            Dim envelopeList = JsonConvert.DeserializeObject(Of List(Of Dictionary(Of String, String)))(envelopesJson)

            If envelopeList.Count > 0 Then
                ' The upper bound is Count - 1, so the array has exactly one slot per entry,
                ' filled in order through count.
                Dim envelopes = New GALRIRIX.PrintEnvelope.Data(envelopeList.Count - 1) {}
                Dim count = 0
                For Each env In envelopeList
                    Dim envD As New GALRIRIX.PrintEnvelope.Data()
                    If env.ContainsKey("name") Then
                        Dim nameTo = env("name")
                        envD.ToName = nameTo
                        ' Declension to the dative runs only when the setting is on and the name
                        ' has no straight or angled quotes; names with quotes are printed as
                        ' given.
                        If OBVEVO.Common.Settings.Instance.AUseMorpher AndAlso nameTo.IndexOf(""""c) = -1 AndAlso nameTo.IndexOf("«") = -1 AndAlso nameTo.IndexOf("»") = -1 Then
                            Dim ps As IСклоняемое = (New Склонятель()).Проанализировать(nameTo)
                            If Not ps Is Nothing Then
                                Dim isFIO = ps.ЯвляетсяФИО
                                ' ps.РодЧисло being non-zero becomes the third argument of the
                                ' person-name declension.
                                Dim hasGenitive = ps.РодЧисло <> 0

                                ' Names starting with these prefixes are always treated as
                                ' non-personal and go through the general text declension, even if
                                ' the analyser flagged them as a person's name.
                                If nameTo.StartsWith("ИП ") OrElse nameTo.StartsWith("ООО ") OrElse nameTo.StartsWith("ПАО ") Then
                                    isFIO = False
                                End If
                                envD.ToName = If(isFIO, GARTARO.NameDeclension.Core.MorpherDeclension.ExclusionWordsName.GetFIOToPadezh(nameTo, Padezh.Dative, hasGenitive), GARTARO.NameDeclension.Core.DeclensionUtils.GetTextToPadezh(nameTo, Padezh.Dative))
                            End If
                        End If
                    Else
                        envD.ToName = String.Empty
                    End If

                    ' The recipient address is always left empty; only the name and index come
                    ' from the page.
                    envD.ToAddr = String.Empty
                    If env.ContainsKey("index") Then
                        envD.ToIndex = env("index")
                    Else
                        envD.ToIndex = String.Empty
                    End If

                    ' Sender fields come from this form's manager, procedure and debtor, using the
                    ' default address kind.
                    EnvelopeBuilder.FillSenderEnvelope(envD, managerId, procedureId, AddressKind.DefaultAddress, deptor)
                    envelopes(count) = envD
                    count += 1
                Next

                GALRIRIX.PrintEnvelopeAPI.PrintEnvelope.ShowPrintPreview(Me, envelopes)
            End If

            Me.Cursor = Cursors.Default
        Catch ex As Exception
            Me.Cursor = Cursors.Default
            ' The cursor is restored before wrapping, because the wrapped exception leaves the
            ' method.
            Throw New Exception("Ошибка при печати конвертов", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Takes a JSON date and steps forward one day at a time until the work calendar marks a
    ''' working day. It returns that date as JSON, or "" when no calendar exists for the start year
    ''' or for any year crossed. For example, a Saturday start with Monday as the next working day
    ''' returns Monday.
    ''' </summary>
    Public Function GetFirstWorkDateForPeriod(dateStr As String) As String Implements IWorkersPacketRequestExternal.GetFirstWorkDateForPeriod
        Dim strRes As String
        Dim startDate As Date = JsonConvert.DeserializeObject(Of Date)(dateStr)

        'Вычисляем календарь
        Dim wcm = New WorkCalendarManager(OBVEVO.Common.Settings.Instance.AConnectedFMRoot)
        ' A result of -1 means no calendar is loaded for that year.
        Dim nYearIndex = wcm.GetCalendarIndexByYear(startDate.Year)
        If nYearIndex = -1 Then
            strRes = ""
        Else
            Dim currMonth As Integer = startDate.Month
            Dim currMonthWork = wcm.Years(nYearIndex).GetDaysForMonth(startDate.Month)

            'Находим первую рабочую дату
            Do Until currMonthWork(startDate.Day - 1)
                ' currMonthWork is indexed from zero, so day N of the month is element N - 1.
                startDate = startDate.AddDays(1)
                ' When the date crosses into a new month the month's day flags are reloaded; when
                ' it crosses into a new year the calendar index is looked up first.
                If currMonth <> startDate.Month Then
                    currMonth = startDate.Month
                    'Сменился год
                    If nYearIndex <> wcm.GetCalendarIndexByYear(startDate.Year) Then
                        nYearIndex = wcm.GetCalendarIndexByYear(startDate.Year)
                        If (nYearIndex = -1) Then
                            strRes = ""
                            Return strRes
                        End If
                    End If
                    currMonthWork = wcm.Years(nYearIndex).GetDaysForMonth(startDate.Month)
                End If
            Loop

            strRes = JsonConvert.SerializeObject(startDate)
        End If

        Return strRes
    End Function

    ''' <summary>
    ''' Writes one outgoing-mail row per entry, then closes the form. It moves the main window to
    ''' the outgoing mail list of this procedure and selects the rows just added.
    ''' </summary>
    Public Sub AddToMailOut(mailOutJson As String) Implements IWorkersPacketRequestExternal.AddToMailOut
        Try
            'Блок вставляем в реестр исходящих
            Dim msgId = managerProcId
            Me.Cursor = Cursors.WaitCursor

            Dim addRowMessage = JsonConvert.DeserializeObject(Of List(Of Dictionary(Of String, String)))(mailOutJson)

            ' Grows by one slot per entry; its numbers later drive SelectRows.
            Dim numbers As String() = New String() {}

            For Each mesment In addRowMessage
                Dim nameTo As String = String.Empty
                Dim addrConverted As String = String.Empty
                Dim mailNumber As String = String.Empty
                Dim documentName As String = String.Empty

                Try
                    nameTo = mesment("senderName")
                    ' A name longer than 145 characters is replaced by "shortSenderName" only if
                    ' that fits in 145. For example, a 150-character name with a 100-character
                    ' short form uses the short form. "shortSenderName" is read only in this case.
                    If nameTo.Length > 145 AndAlso mesment("shortSenderName").Length <= 145 Then
                        nameTo = mesment("shortSenderName")
                    End If

                    addrConverted = mesment("address")
                    mailNumber = mesment("mailOutNumber")
                    documentName = mesment("title")

                    ' The number is recorded before AddRowEnvelope runs, so an entry whose
                    ' database write fails is still in the selection list.
                    Array.Resize(numbers, numbers.Length + 1)
                    numbers(numbers.Length - 1) = mesment("mailOutNumber")

                    AddRowEnvelope(nameTo, addrConverted, documentName, Date.Now, mailNumber, msgId)

                Catch ex As BOException
                    ' Any failure on one entry, including a missing dictionary key, is logged with
                    ' the entry's JSON and the loop goes on with the next entry.
                    Logger.Error(String.Format("Ошибка во время записи данных о запросе по работнику {0} в БД", JsonConvert.SerializeObject(mesment)), ex)
                Catch ex As Exception
                    Logger.Error(String.Format("Ошибка при получении данных о запросе по работнику: {0}", JsonConvert.SerializeObject(mesment)), ex)
                End Try
            Next

            Me.Cursor = Cursors.Default
            ' The form closes before the main window is navigated, and DialogResult is set
            ' afterwards.
            Me.Close()

            Me.Cursor = Cursors.WaitCursor
            Dim currentManProcId = CType(AMABaseController.Instance, MainController).AMAState.ManProcId
            ' Switches the main window to this form's procedure only when another one is active,
            ' so the refreshed list contains the new rows.
            If msgId <> currentManProcId Then
                CType(AMABaseController.Instance, MainController).SelectManagerProcedure(Me.managerId, Me.deptorId, Me.procedureId, Nothing)
            End If

            AMABaseController.Instance.DoCommand("MailSection")
            AMABaseController.Instance.DoCommand("MailOutSection")
            ' Section commands, the state update and Refresh must run before SelectRows, which
            ' reads the grid that Refresh reloads.
            CurrentState.CurrentSection = "MailOutSection"
            AMABaseController.Instance.DoCommand("Refresh")

            SelectRows(numbers)
            Me.DialogResult = DialogResult.OK

            Me.Cursor = Cursors.Default
        Catch ex As Exception
            Me.Cursor = Cursors.Default
            Throw New Exception("Ошибка при добавлении записей об исходящих при пакетной генерации запросов", ex)
        End Try
    End Sub

    Public Sub SetWorkersOrderDate(workerIdsJson As String, dateStr As String) Implements IWorkersPacketRequestExternal.SetWorkersOrderDate
        ' Declining the prompt leaves all workers unchanged and keeps the form open.
        If Not Alert.YesNo(Me, "Указать дату приказа об увольнении для всех выбранных работников в форме ""Свойства работника""?") Then
            Exit Sub
        End If

        Dim workerIds As Guid() = JsonConvert.DeserializeObject(Of Guid())(workerIdsJson)
        Dim selectDate As Date
        ' The date is parsed with the current culture; a failed parse throws before any worker is
        ' changed.
        If Not Date.TryParse(dateStr, selectDate) Then
            Throw New InvalidCastException("Невалидная дата увольнения")
        End If

        WorkerBO.DismissWorkersByDate(workerIds, selectDate)
        Me.Close()
    End Sub

#Region "Private function"

    ''' <summary>
    ''' Lists only workers with no order date. For Notification it also drops those who already have
    ''' a notification date, so each worker gets a document once per kind.
    ''' </summary>
    Private Function getWorkers() As List(Of WorkerInfo)
        Dim resultWorkers As List(Of WorkerInfo) = New List(Of WorkerInfo)
        Dim workers = WorkerBO.GetByDeptorId(deptorId, Nothing)
        If Not workers Is Nothing Then
            For Each worker In workers.Worker

                'Отсеиваем всех кого надо
                'Только у кого пустая дата приказа
                If worker.Isorder_dateNull Then
                    'Не включаем в список тех, у кого есть уведомление
                    If requestType <> TypeWorkerPacketRequest.Notification OrElse worker.Isdate_notificationNull Then
                        ' Joins the non-null, non-empty name parts with single spaces. For
                        ' example, surname "Иванов", no first name and middle name "Петрович" give
                        ' "Иванов Петрович".
                        Dim sbFullFio As StringBuilder = New StringBuilder()
                        If Not worker.IslastnameNull And Not worker.lastname Is String.Empty Then
                            sbFullFio.Append(worker.lastname)
                        End If

                        If Not worker.IsfirstnameNull And Not worker.firstname Is String.Empty Then
                            If sbFullFio.Length > 0 Then
                                sbFullFio.Append(" ")
                            End If

                            sbFullFio.Append(worker.firstname)
                        End If

                        If Not worker.IsmiddlenameNull And Not worker.middlename Is String.Empty Then
                            If sbFullFio.Length > 0 Then
                                sbFullFio.Append(" ")
                            End If

                            sbFullFio.Append(worker.middlename)
                        End If

                        ' Null address parts are set to empty on the loaded row so GetFullAddress
                        ' always gets strings.
                        If (worker.Ispost_indexNull) Then
                            worker.post_index = String.Empty
                        End If
                        If (worker.Isregion1Null) Then
                            worker.region1 = String.Empty
                        End If
                        If (worker.IscityNull) Then
                            worker.city = String.Empty
                        End If
                        If (worker.Isa_addressNull) Then
                            worker.a_address = String.Empty
                        End If

                        Dim address As String = StringUtils.GetFullAddress(worker.post_index, worker.region1, worker.city, worker.a_address)

                        ' The genitive and dative full names are both declined from the joined
                        ' name, with Not worker.sex as the declension flag. FullNameGenetive also
                        ' feeds the single-order file name.
                        Dim newWorker As WorkerInfo = New WorkerInfo() With {
                            .Id = worker.worker_id,
                            .LastName = worker.lastname,
                            .FirstName = worker.firstname,
                            .MiddleName = worker.middlename,
                            .Position = worker.position,
                            .PositionGenetive = GARTARO.NameDeclension.Core.DeclensionUtils.GetTextToPadezh(worker.position, Padezh.Genitive),
                            .FullNameGenetive = GARTARO.NameDeclension.Core.MorpherDeclension.ExclusionWordsName.GetFIOToPadezh(sbFullFio.ToString, Padezh.Genitive, Not worker.sex),
                            .FullNameDative = GARTARO.NameDeclension.Core.MorpherDeclension.ExclusionWordsName.GetFIOToPadezh(sbFullFio.ToString, Padezh.Dative, Not worker.sex),
                            .Address = address
                        }

                        resultWorkers.Add(newWorker)
                    End If
                End If

            Next
        End If

        Return resultWorkers
    End Function

    Private Function getDebtorFullInfo() As DebtorFullInfo
        Return DeptorBO.GetDebtorInfo(Me.deptorId)
    End Function

    Private Function getManagerFullInfo() As Manager.ManagerData.ManagerFullInfo
        Return ManagerBO.GetManagerInfo(Me.managerId)
    End Function

    ''' <summary>
    ''' No return type is declared, so the result is typed Object and serialized as whatever
    ''' ManagerProcedureBO returns.
    ''' </summary>
    Private Function getProcedureInfo()
        Return OBVEVO.Data.BO.ManagerProcedureBO.GetManagerProcedureInfo(managerProcId)
    End Function

    ''' <summary>
    ''' Depends on managerProcedureRow already being loaded by the constructor.
    ''' </summary>
    Private Function getManagerId() As Guid
        Return If(Not managerProcedureRow Is Nothing, managerProcedureRow.manager_id, Guid.Empty)
    End Function

    ''' <summary>
    ''' Returns the first matching debtor row, or Nothing when the lookup is empty.
    ''' </summary>
    Private Function getDeptor() As DeptorDS.DeptorRow
        Dim resDeptorDs As DeptorDS
        Dim resultRow As DeptorDS.DeptorRow
        resDeptorDs = DeptorBO.GetById(Me.deptorId)
        If resDeptorDs.Deptor.Count > 0 Then
            resultRow = resDeptorDs.Deptor(0)
        Else
            resultRow = Nothing
        End If

        Return resultRow
    End Function

    ''' <summary>
    ''' Returns the first matching procedure row, or Nothing when the lookup is empty.
    ''' </summary>
    Private Function getManProc() As ManagerProcedureDS.ManagerProcedureRow
        Dim resDs As ManagerProcedureDS
        Dim resultRow As ManagerProcedureDS.ManagerProcedureRow
        resDs = ManagerProcedureBO.GetByManProcId(Me.managerProcId)
        If resDs.ManagerProcedure.Count > 0 Then
            resultRow = resDs.ManagerProcedure(0)
        Else
            resultRow = Nothing
        End If

        Return resultRow
    End Function

    Private Function getProcId() As Guid
        Return If(Not managerProcedureRow Is Nothing, managerProcedureRow.procedure_id, Guid.Empty)
    End Function

    ''' <summary>
    ''' Вставляет заданный файл
    ''' </summary>
    ''' <param name="fileName">Имя файла</param>
    ''' <param name="width">Ширина</param>
    ''' <param name="height">Высота</param>
    ''' <param name="arrImage">Массив изображений</param>
    ''' <param name="imagesLocation">каталог расположения изображений</param>
    Private Function GetImageTag(fileName As String, width As Integer, height As Integer, arrImage As ArrayList, imagesLocation As String) As String
        ' The shape number is the image count padded to four digits. The caller adds each name
        ' before calling and this method adds it again, so the first image gets "0001" and the
        ' second "0003".
        Dim ss As String = String.Format("{0:0000}", arrImage.Count)
        Dim t As StringBuilder = New StringBuilder()
        ' The VML shape is read by renderers that honour the "gte vml 1" conditional, and the
        ' plain img below serves the rest. Both point at imagesLocation\fileName.
        t.Append("<!--[if gte vml 1]>")
        t.Append("<v:shape id=""_x0000_i" & ss & """")
        t.Append("type=""#_x0000_t75""")
        t.Append("style='width:" & width & "px; height:" & height & "px; color: ffffff;'")
        t.Append("o:allowoverlap=""f"">")
        t.Append("<v:imagedata src=""" & imagesLocation & "\" & fileName & """ o:title=""img" & ss & """ />")
        t.Append("</v:shape>")
        t.Append("<![endif]-->")
        t.Append("<![if !vml]>")
        t.Append("<img src=""" & imagesLocation & "\" & fileName & """ v:shapes=""_x0000_i" & ss & """>")
        t.Append("<![endif]>")
        ' A second entry for the same file, on top of the caller's own Add.
        arrImage.Add(fileName)
        Return t.ToString()

    End Function

    ''' <summary>
    ''' Saves a hidden, read-only copy of the stored document, with "orig." inserted before its last
    ''' extension. For example "Приказ.doc" becomes "Приказ.orig.doc".
    ''' </summary>
    Private Sub PrepareToTrack(docPath As String)
        Dim filePathParts As String() = docPath.Split("."c)
        filePathParts(filePathParts.Count() - 1) = "orig." & filePathParts(filePathParts.Count() - 1)
        Dim newFilePath As String = String.Join(".", filePathParts)

        ' An earlier copy is reset to Normal first, because File.Copy cannot overwrite a read-only
        ' destination.
        If File.Exists(newFilePath) Then
            File.SetAttributes(newFilePath, FileAttributes.Normal)
        End If

        File.Copy(docPath, newFilePath, True)
        ' The read-only and hidden flags are added to the attributes the copy already has.
        File.SetAttributes(newFilePath, File.GetAttributes(newFilePath) Or FileAttributes.ReadOnly Or FileAttributes.Hidden)
    End Sub

    ''' <summary>
    ''' Notification names are checked against the outgoing mail folder. Order names go to the
    ''' worker orders folder with a ddMMyyHHmm suffix; for example, 5 March 2024 at 14:07 gives
    ''' "_0503241407".
    ''' </summary>
    Private Function GetNewFileName(fileName As String) As String
        Dim countFile As Integer = 0
        Dim newFileName = fileName

        Dim filePath As String
        If (requestType = TypeWorkerPacketRequest.Notification) Then
            filePath = Global.App.Interop.CorrespondenceFolders.GetMailTypeFolder(Me.managerProcId, DBCommon.MailTypeEnum.MailOut)
        Else
            filePath = FileStorageBO.GetWorkerOrdersPath(Me.managerProcId)
            newFileName = newFileName + "_" + Date.Now.ToString("ddMMyyHHmm")
        End If

        If Not Directory.Exists(filePath) Then
            Directory.CreateDirectory(filePath)
        End If

        Dim newFilePath As String = Path.Combine(filePath, newFileName)
        ' While a folder of that name exists, "_1", "_2" and so on are appended to the original
        ' name, without the timestamp.
        Do While Directory.Exists(newFilePath)
            countFile += 1
            newFileName = fileName & "_" & countFile.ToString()
            newFilePath = Path.Combine(filePath, newFileName)
        Loop

        Return newFileName
    End Function

    ''' <summary>
    ''' Notification documents get their own subfolder named after the file inside the outgoing mail
    ''' folder, while orders share the worker orders folder. The folder is created when missing.
    ''' </summary>
    Private Function GetFileStoragePath(ByVal fileName As String) As String
        Dim filePath As String = String.Empty

        If requestType = TypeWorkerPacketRequest.Notification Then
            filePath = Global.App.Interop.CorrespondenceFolders.GetMailTypeFolder(managerProcId, DBCommon.MailTypeEnum.MailOut)
            filePath = Path.Combine(filePath, fileName)
        Else
            filePath = FileStorageBO.GetWorkerOrdersPath(managerProcId)
        End If

        If Not Directory.Exists(filePath) Then
            Directory.CreateDirectory(filePath)
        End If

        Return filePath
    End Function

    ''' <summary>
    ''' Builds a single outgoing-mail row with the date part of sendDate and no receipt date. Report
    ''' inclusion is off and type_envelope is set only when the setting is non-empty. The row is
    ''' saved, then logged.
    ''' </summary>
    Private Sub AddRowEnvelope(sender As String, senderAddress As Object, documentName As String, sendDate As Date, mailNumbers As Object, manProcId As Guid)
        Dim senderStr As String = String.Empty
        Dim senderAddressStr As String = String.Empty
        Dim documentNumberStr As String = String.Empty

        If sender IsNot Nothing Then
            senderStr = sender.ToString
        End If
        If senderAddress IsNot Nothing Then
            senderAddressStr = senderAddress.ToString
        End If
        If mailNumbers IsNot Nothing Then
            documentNumberStr = mailNumbers.ToString
        End If

        Dim madpouto As MailOutDS = New MailOutDS()
        Dim moutrowt As MailOutDS.MailOutRow = MailOutBO.NewMailOutRow(madpouto)

        DBCommon.SetDbValue(moutrowt, "manproc_id", Util.FormatGuid(manProcId), DBCommon.DBTypeEnum.Guid)
        DBCommon.SetDbValue(moutrowt, "is_list", "False", DBCommon.DBTypeEnum.Boolean)
        DBCommon.SetDbValue(moutrowt, "send_date", Util.GetDate(sendDate.Date, Util.DateFormat.dfDB), DBCommon.DBTypeEnum.Date)
        DBCommon.SetDbValue(moutrowt, "mail_number", documentNumberStr, DBCommon.DBTypeEnum.String)
        DBCommon.SetDbValue(moutrowt, "receipt_date", String.Empty, DBCommon.DBTypeEnum.String)
        DBCommon.SetDbValue(moutrowt, "sender", senderStr, DBCommon.DBTypeEnum.String)
        DBCommon.SetDbValue(moutrowt, "sender_address", senderAddressStr, DBCommon.DBTypeEnum.String)
        ' The request type is stored as 0 for every row written here.
        DBCommon.SetDbValue(moutrowt, "type_request", 0, DBCommon.DBTypeEnum.String)
        DBCommon.SetDbValue(moutrowt, "include_report", "False", DBCommon.DBTypeEnum.Boolean)
        DBCommon.SetDbValue(moutrowt, "document_name", documentName, DBCommon.DBTypeEnum.String)

        Dim typeEnvelope As String = OBVEVO.Common.Settings.Instance.AMailRegistryTypeEnvelope
        If Not String.IsNullOrEmpty(typeEnvelope) Then
            DBCommon.SetDbValue(moutrowt, "type_envelope", typeEnvelope, DBCommon.DBTypeEnum.String)
        End If

        madpouto.MailOut.AddMailOutRow(moutrowt)

        ' The row is persisted before the log entry is written, so the log describes a saved
        ' record.
        BO.MailOutBO.Create(madpouto)

        WriteToLog(madpouto, moutrowt)
    End Sub

    ''' <summary>
    ''' Replaces the grid selection with the rows whose "_mail_no" cell matches one of the numbers;
    ''' numbers with no matching row are skipped.
    ''' </summary>
    Private Sub SelectRows(numbers As Object())
        Dim grid As Xceed.Grid.GridControl = CurrentState.ContentView.ContentViewState.GridControl.Grid

        grid.SelectedRows.Clear()
        For Each num As String In numbers
            Dim row As Xceed.Grid.DataRow = grid.DataRows.Cast(Of Xceed.Grid.DataRow)().FirstOrDefault(Function(p As Xceed.Grid.DataRow) CType(p, Xceed.Grid.CellRow).Cells("_mail_no").Value.ToString() = num)
            If Not row Is Nothing Then
                grid.SelectedRows.Add(row)
            End If
        Next
    End Sub

#Region "Логирование рассылки"


    Private Sub WriteToLog(madpouto As MailOutDS, moutrowt As MailOutDS.MailOutRow)
        Dim logController = New LogsController()
        ' The entry is attributed to the current user and this form's managerProcId and carries
        ' the row description built below.
        logController.AddLogsToRow(moutrowt, "Создана запись ", GetShortDescription(moutrowt), WorkspaceState.CurrentUser.Id, managerProcId)
        logController.SaveLogsToDB(Nothing)
    End Sub


    Private Function GetShortDescription(rowt As MailOutDS.MailOutRow) As String
        Dim result As String = String.Format("Номер исх. {0}, {1}, получатель {2}, дата отправки {3}", rowt.mail_number, rowt.document_name, rowt.sender, rowt.send_date.ToShortDateString)

        If rowt.include_report Then
            result &= String.Format(", установлен признак отображения в отчёте, формулировка для отчёта: ""{0}""", rowt.report_string)
        End If

        Return result
    End Function

#End Region

#End Region
End Class
End Namespace
