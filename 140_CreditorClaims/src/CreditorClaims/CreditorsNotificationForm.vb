' Backs a browser-hosted form for notifying a procedure's creditors. The embedded page calls the
' public interface methods to get the view model as JSON, to search for and pick contacts, and to
' turn the HTML it composes into a print job, a Word document, one PDF, one PDF per creditor, or
' envelopes. Each export method runs its work on a BackgroundWorker behind a progress window, then
' pumps messages until the worker finishes, so the page receives a plain success flag. The debtor
' row and the cached manager-procedure row are shared by the naming, view and export code.
' Temporary HTML reports are written under a temp folder named after the document.
Imports System.ComponentModel
Imports System.IO
Imports GARTARO.Data.CS.CustomMessageBox
Imports GARTARO.Data.CS.Debtor
Imports GARTARO.Data.CS.Documents.HtmlToDocument
Imports GARTARO.Data.CS.Documents.HtmlToDocument.Base
Imports GARTARO.Data.CS.PassportDocument.Controller
Imports GARTARO.NameDeclension.Core
Imports Interop.Mimelio.MimelioClient
Imports Interop.Mimelio.MimelioClient.Model
Imports Newtonsoft.Json
Imports OBVEVO.Common
Imports OBVEVO.Common.CS
Imports OBVEVO.Data
Imports OBVEVO.Data.BO
Imports OBVEVO.Data.ManagerProcedure.Controllers
Imports OBVEVO.Domain.Debtor.DebtorProps
Imports OBVEVO.Domain.Declension
Imports OBVEVO.Domain.Logs
Imports OBVEVO.Domain.Search
Imports OBVEVO.PacketRequestModels
Imports OBVEVO.Reports
Imports OBVEVO.Reports.BO
Imports OBVEVO.UIBase
Imports OBVEVO.UIBase.Lookup
Imports OBVEVO.UIBase.Lookup.StandartLookup
Imports OBVEVO.WebForms
Imports OBVEVO.WebForms.Browsers
Imports OBVEVO.WebForms.Helpers
Imports OBVEVO.WebForms.Interfaces.BrowsersExternal.Assembly
Imports OBVEVO.WebForms.Interfaces.BrowsersExternal.PassportDocument
Imports OBVEVO.WebForms.Interfaces.BrowsersExternal.Procedures
Imports OBVEVO.WebForms.Model
Imports Slepov.Russian.Morpher

Namespace CreditorClaims
Partial Public Class CreditorsNotificationForm
    Implements IExternalPacketCreditorsNotification, IUserPermissionChecker, IPdfForm, IExternalPassportProps

    ''' <summary>
    ''' Designer setup must run before ApplyFormSize, because sizing reads the screen and graphics
    ''' of the created control; every public constructor chains here.
    ''' </summary>
    Private Sub New()
        InitializeComponent()
        Me.ApplyFormSize()
    End Sub

    ''' <summary>
    ''' Stores the identifiers and creates the mail-out manager for this procedure. It also loads
    ''' the debtor row once, and later calls reuse it for naming, declension and updates. The debtor
    ''' row is taken with FirstOrDefault, so an unknown debtor id leaves it Nothing.
    ''' </summary>
    Public Sub New(ByVal procId As Guid, ByVal managerId As Guid, ByVal deptorId As Guid, ByVal procedureId As Guid)
        Me.New()
        Me._procId = procId
        Me._deptorId = deptorId
        Me._managerId = managerId
        Me._procedureId = procedureId
        Me._mailOutManager = New MailOutManager(Me, procId)
        Me.Text = "Уведомление кредиторов о введении процедуры"
        Me._deptorDS = DeptorBO.GetById(Me._deptorId)
        Me._deptorRow = Me._deptorDS.Deptor.FirstOrDefault()
        ' A physical debtor gets a short personal name built from first, middle and last name. Any
        ' other debtor gets the short organization form of its name column.
        Me._nameShortName = If(DeptorBO.IsPhysical(_deptorRow), StringUtils.ShortName(_deptorRow.first_name, _deptorRow.middle_name, _deptorRow.last_name), StringUtils.GetOrganizationShortName(_deptorRow.name))
    End Sub

    ''' <summary>
    ''' Runs the id-based constructor, then seeds the row cache, so ManProcRowCache does not query
    ''' the procedure again.
    ''' </summary>
    Public Sub New(ByVal managerProcedureRow As ManagerProcedureDS.ManagerProcedureRow)
        Me.New(managerProcedureRow.manproc_id, managerProcedureRow.manager_id, managerProcedureRow.deptor_id, managerProcedureRow.procedure_id)
        ManProcRowCache = managerProcedureRow
    End Sub

#Region "Private"

    ''' <summary>
    ''' Bounding box, in pixels, into which the manager signature image is proportionally scaled for
    ''' documents.
    ''' </summary>
    Const _defaultImageWidth As Integer = 110
    Const _defaultImageHeight As Integer = 110

    ''' <summary>
    ''' Prefix used for physical-person debtors; other debtors get the shorter prefix on the next
    ''' line (see _docName).
    ''' </summary>
    Private _cFileNameBase As String = "Уведомление_кредиторов_о_введении_"
    Private _cFileNameBaseNew As String = "Уведомление_кредиторов_"
    Private _procId As Guid
    Private _managerId As Guid
    Private _deptorId As Guid
    Private _procedureId As Guid
    Private _deptorDS As DeptorDS
    Private _deptorRow As DeptorDS.DeptorRow
    Private _nameShortName As String
    Private _managerProcedureRow As ManagerProcedureDS.ManagerProcedureRow
    ''' <summary>
    ''' Cleared only by CloseWithoutMessage, so a close requested by the page skips the "list will
    ''' not be saved" prompt.
    ''' </summary>
    Private _closeWithMessage As Boolean = True
    ''' <summary>
    ''' Replaced by each export call. The closing handler and the worker lambdas read whichever
    ''' worker is current.
    ''' </summary>
    Private _backgroundWorker As BackgroundWorker
    ''' <summary>
    ''' Attached to each progress window, so closing that window requests cancellation. The DoWork
    ''' lambdas poll CancellationPending at fixed checkpoints; they are not interrupted.
    ''' </summary>
    Private _progressClosingHandler As FormClosingEventHandler =
        Sub(sender As Object, e As FormClosingEventArgs)
            If _backgroundWorker IsNot Nothing AndAlso _backgroundWorker.IsBusy Then
                _backgroundWorker.CancelAsync()
            End If
        End Sub
    Private ReadOnly _mailOutManager As MailOutManager
    Private ReadOnly Log As log4net.ILog = log4net.LogManager.GetLogger(GetType(CreditorsNotificationForm))
    ''' <summary>
    ''' Filled lazily by ImageDictionary with the scaled manager signature and passed to the report
    ''' writer when images are requested.
    ''' </summary>
    Private _imageDictionary As New Dictionary(Of String, ImageWithSizeInfo)
    ''' <summary>
    ''' Created on the first subdivision search and reused afterwards.
    ''' </summary>
    Private controller As PassportDocumentController = Nothing

    ''' <summary>
    ''' Base document name: the debtor-type prefix plus the procedure short name. It names the temp
    ''' report folder, the outgoing and outcomes subfolders, and the default output file. It reads
    ''' the backing field directly, so it relies on the row having been loaded, either by the row
    ''' constructor or by an earlier ManProcRowCache access.
    ''' </summary>
    Public ReadOnly Property _docName() As String
        Get
            Return String.Concat(If(DeptorBO.IsPhysical(_deptorRow), _cFileNameBase, _cFileNameBaseNew), _managerProcedureRow.p_shortname)
        End Get
    End Property

    Private ReadOnly Property AMAState() As WorkspaceState
        Get
            Return CType(AMABaseController.Instance, MainController).AMAState
        End Get
    End Property

    ''' <summary>
    ''' Lazily loads the manager-procedure row by _procId on the first read. It throws when no row
    ''' exists, so every caller either gets a row or an exception, never Nothing.
    ''' </summary>
    Public Property ManProcRowCache() As ManagerProcedureDS.ManagerProcedureRow
        Get
            If _managerProcedureRow Is Nothing Then _managerProcedureRow = ManagerProcedureBO.GetByManProcId(_procId).ManagerProcedure.FirstOrDefault()
            If _managerProcedureRow Is Nothing Then Throw New Exception("Процедура не найдена!")
            Return _managerProcedureRow
        End Get
        Set(ByVal value As ManagerProcedureDS.ManagerProcedureRow)
            _managerProcedureRow = value
        End Set
    End Property

    ''' <summary>
    ''' Sizes the form from the working area of its screen. Narrow screens (width 1024 or less) use
    ''' the full width, and short screens (height 768 or less) use the height minus 20. Wider
    ''' screens get 75% of the height and 5/6 of the width, divided by the DPI scale. Example: a
    ''' 1920×1040 area at 144 DPI gives 780×1600, scaled by 1.5 to 520×1067. The form's 860×900
    ''' minimum size still bounds the result.
    ''' </summary>
    Public Sub ApplyFormSize()
        Me.SuspendLayout()
        Me.AutoScaleDimensions = New SizeF(6.0F, 13.0F)
        Me.AutoScaleMode = AutoScaleMode.Font
        Me.MinimumSize = New Size(860, 900)
        ' Both small-screen checks can apply together, for example on a 1024×768 screen.
        If Screen.FromControl(Me).WorkingArea.Width <= 1024 Then
            Me.Width = Screen.FromControl(Me).WorkingArea.Width
        End If
        If Screen.FromControl(Me).WorkingArea.Height <= 768 Then
            Me.Height = Screen.FromControl(Me).WorkingArea.Height - 20
        End If
        If Screen.FromControl(Me).WorkingArea.Width > 1024 Then
            Dim formHeight As Integer = CInt(Screen.FromControl(Me).WorkingArea.Height * 0.75)
            Dim formWidth As Integer = CInt(Screen.FromControl(Me).WorkingArea.Width * 0.8333333333333334)
            Using g As Graphics = Me.CreateGraphics()
                Dim dpi As Integer = CInt(g.DpiX)
                Dim dpiScale As Double = 1
                ' Only DPI above 96 shrinks the size. At 96 DPI or lower the scale stays 1.
                If dpi > 96 Then
                    dpiScale = dpi / 96
                End If
                formHeight = CInt(formHeight / dpiScale)
                formWidth = CInt(formWidth / dpiScale)
            End Using
            Me.ClientSize = New Size(formWidth, formHeight)
        End If
        Me.MinimizeBox = False
        Me.StartPosition = FormStartPosition.CenterScreen
        Me.ResumeLayout(False)
    End Sub

    ''' <summary>
    ''' Loads the notification page into the embedded browser. From then on the page drives the form
    ''' through the exposed interface methods.
    ''' </summary>
    Public Sub HandleLoad(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
        Me.WebBrowser.Navigate(PathHelper.CreditorsNotificationForm)
        MyBase.SetContextMenuItemForInputElement()
    End Sub

    ''' <summary>
    ''' Asks for confirmation before closing, unless the close came from CloseWithoutMessage or the
    ''' user turned the prompt off. The "don't show again" choice is saved whatever the answer, and
    ''' any answer other than Yes cancels the close.
    ''' </summary>
    Public Sub ConfirmClose(ByVal sender As Object, ByVal e As FormClosingEventArgs) Handles Me.FormClosing
        If _closeWithMessage Then
            If Not Settings.Instance.DoNotShowCreditorsNotificationListWillNotSaved Then
                Dim msgWithCheckbox = New FormMessageWithCheckBox(
                    "Обращаем внимание, при закрытии окна список выбранных кредиторов не сохранится." & vbCrLf & vbCrLf &
                    "Вы уверены, что хотите закрыть окно?", Nothing, MessageBoxIcon.Asterisk, MessageBoxButtons.YesNo, 450)

                e.Cancel = msgWithCheckbox.ShowDialog(Me) <> DialogResult.Yes
                Settings.Instance.DoNotShowCreditorsNotificationListWillNotSaved = msgWithCheckbox.DontShowAgain
            End If
        End If
    End Sub

    ''' <summary>
    ''' View model serialized by GetViewContent. The JSON keys come from the JsonProperty names, not
    ''' the field names, so renaming a field does not change the payload.
    ''' </summary>
    Private Class CreditorsNotificationContentModel
        <JsonProperty("должник")> Public DebtorInfo As OBVEVO.Domain.Debtor.DebtorData.DebtorFullInfo
        <JsonProperty("управляющий")> Public ManagerInfo As OBVEVO.Domain.Manager.ManagerData.ManagerFullInfo
        <JsonProperty("процедура")> Public ProcedureInfo As Object
        <JsonProperty("датаПриемаЗаявления")> Public AcceptApplicationDate As String
        <JsonProperty("публикация")> Public PublishInfo As PublishInfo
        <JsonProperty("mailOutMask")> Public MailOutMask As String
        <JsonProperty("подписьАУ")> Public ManagerSign As String
        <JsonProperty("isEmptyHeader")> Public IsEmptyHeader As Boolean
    End Class

    Private Class PublishInfo
        <JsonProperty("номер")> Public Number As String
        <JsonProperty("дата")> Public [Date] As String
    End Class

    ''' <summary>
    ''' One element of the many-PDF payload: a creditor and the HTML content rendered for that
    ''' creditor.
    ''' </summary>
    Private Class CreditorContentPairPdf
        <JsonProperty("creditor")> Public CreditorInfo As ContactSearchResult
        <JsonProperty("content")> Public Content As String
    End Class

    ''' <summary>
    ''' Builds the view model from the debtor, manager and procedure data plus fields of the cached
    ''' procedure row. Null or DBNull values become empty strings, so the page never receives nulls
    ''' for the dates, the newspaper number or the mask.
    ''' </summary>
    Private Function GetView() As CreditorsNotificationContentModel
        Dim defaultMailOutMask As String = String.Empty
        ' A mask made only of whitespace counts as absent and yields an empty string. Otherwise
        ' the stored value is passed through untrimmed.
        If Not ManProcRowCache.Ismask_mail_outNull AndAlso Not String.IsNullOrEmpty(ManProcRowCache.mask_mail_out.Trim()) Then
            defaultMailOutMask = ManProcRowCache.mask_mail_out
        End If

        Dim view = New CreditorsNotificationContentModel With {
            .DebtorInfo = DeptorBO.GetDebtorInfo(_deptorId),
            .ManagerInfo = ManagerBO.GetManagerInfo(_managerId),
            .ProcedureInfo = OBVEVO.Data.BO.ManagerProcedureBO.GetManagerProcedureInfo(Me._procId),
            .AcceptApplicationDate = If(IsDBNull(ManProcRowCache("declaration_date")), String.Empty, DBCommon.StringDBValue(ManProcRowCache, "declaration_date", DBCommon.DBTypeEnum.Date)),
            .PublishInfo = New PublishInfo With {
               .Number = If(ManProcRowCache.Isnewspaper_noNull(), String.Empty, ManProcRowCache.newspaper_no),
               .Date = If(IsDBNull(ManProcRowCache("publication_date")), String.Empty, DBCommon.StringDBValue(ManProcRowCache, "publication_date", DBCommon.DBTypeEnum.Date))
               },
            .ManagerSign = GetManagerSignature(),
            .MailOutMask = defaultMailOutMask,
            .IsEmptyHeader = Addresses.HeaderDataHelper.IsSpecialDocument(_managerId)
        }

        ' An e-mail stored on the procedure row overrides the one from the manager profile, but
        ' only when it is non-empty.
        If Not String.IsNullOrEmpty(ManProcRowCache.manager_email) Then
            view.ManagerInfo.Email = ManProcRowCache.manager_email
        End If
        Return view
    End Function

    'Получаем Dictionary для присоединения изображений
    Public Property ImageDictionary() As Dictionary(Of String, ImageWithSizeInfo)
        Get
            ' Loaded only while the dictionary is empty. If the manager has no signature image,
            ' nothing is added and the check repeats on every access.
            If _imageDictionary.Count = 0 Then
                Dim managerDs As ManagerDS.ManagerRow = ManagerBO.GetById(_managerId).Manager(0)
                If Not managerDs.Issign_imageNull Then
                    Dim img = Image.FromStream(New MemoryStream(managerDs.sign_image))
                    ' Keeps the aspect ratio within the 110×110 box. The original image and its
                    ' computed size are stored together.
                    Dim proportionalSize = GeneratorUtil.ProportionalScaleImage(img, _defaultImageWidth, _defaultImageHeight)
                    _imageDictionary.Add("manager_sign.png", New ImageWithSizeInfo With {
                                         .Image = img,
                                         .ProportionalSize = proportionalSize})
                End If
            End If
            Return _imageDictionary
        End Get
        Set(ByVal value As Dictionary(Of String, ImageWithSizeInfo))
            _imageDictionary = value
        End Set
    End Property

    ''' <summary>
    ''' Maps a contact row to the search-result shape the page uses. Person contacts get titles
    ''' built from their name parts, and other contacts take the lastname and shortname columns.
    ''' </summary>
    Private Function ToContactSearchResult(ByVal c As ContactDS.ContactRow) As ContactSearchResult
        Dim isPerson = c.type_id = DBCommon.GetGuid(DBCommon.ContactType.Person)
        Dim csr = CType(ContactMapper.CreateContactSearchResult(c, False), ContactSearchResult)
        ' A contact with no correspondence address falls back to its AddressF value, so the
        ' envelope and notification code still see an address.
        If String.IsNullOrEmpty(csr.СorrespondenceAddress) Then
            csr.СorrespondenceAddress = csr.AddressF
        End If
        csr.Title = If(isPerson, StringUtils.FullName(c.firstname, c.middlename, c.lastname), c.lastname)
        csr.ShortTitle = If(isPerson, StringUtils.ShortName(c.firstname, c.middlename, c.lastname), c.shortname)
        ' Guarantees a non-empty short title whenever the full title exists, which the file-naming
        ' code relies on.
        If String.IsNullOrEmpty(csr.ShortTitle) Then
            csr.ShortTitle = csr.Title
        End If
        Return csr
    End Function

    ''' <summary>
    ''' Returns the signature image bytes as a Base64 string for the view. A missing image, or any
    ''' failure while loading the manager, yields an empty string.
    ''' </summary>
    Private Function GetManagerSignature() As String
        Try
            Dim managerDs As ManagerDS.ManagerRow = ManagerBO.GetById(_managerId).Manager(0)
            If managerDs.Issign_imageNull Then
                Return String.Empty
            Else
                Return Convert.ToBase64String(New MemoryStream(managerDs.sign_image).ToArray())
            End If
        Catch ex As Exception
        End Try
        Return String.Empty
    End Function

    ''' <summary>
    ''' Writes the HTML into a temp subfolder named after _docName and returns the path the writer
    ''' reports. Callers delete that path's directory to clean up. Names without an extension get
    ''' ".html", so "Уведомление_X" becomes "Уведомление_X.html".
    ''' </summary>
    Private Function CreateAndSaveReportForWord(ByVal htmlContent As String, ByVal useCustomImages As Boolean, ByVal fileName As String) As String
        'Генерим отчет в папку Temp
        Dim genericReportPath As String = Path.Combine(Path.GetTempPath(), Me._docName)

        If Not Path.HasExtension(fileName) Then
            fileName = Path.ChangeExtension(fileName, ".html")
        End If

        Dim writer = New PrintHtmlDocument()
        Return writer.WriteDocument(htmlContent, genericReportPath, fileName,
                     If(useCustomImages, ImageDictionary, Nothing))
    End Function

    ''' <summary>
    ''' Turns a creditor name into a file-name fragment: spaces become underscores, dots are
    ''' removed, and the characters * ? " &lt; &gt; | are dropped. Example: ООО "Ромашка" Ltd.
    ''' becomes ООО_Ромашка_Ltd, which is appended after the procedure short name.
    ''' </summary>
    Private Function GetFileName(ByVal creditorName As String) As String
        creditorName = creditorName.Replace(" "c, "_"c)
        creditorName = creditorName.Replace(".", String.Empty)
        Dim badChars As Char() = {"*"c, "?"c, """"c, "<"c, ">"c, "|"c}
        ' Splitting on the bad characters and joining with an empty string removes every
        ' occurrence of them.
        creditorName = String.Join(String.Empty, creditorName.Split(badChars))
        'Имя файла
        Return String.Format("Уведомление_кредитора_о_{0}_{1}", ManProcRowCache.p_shortname, creditorName)
    End Function

    ''' <summary>
    ''' Appends or bumps a numeric suffix until no file exists at the path. Example: if "a.doc"
    ''' exists, it tries "a_1.doc"; if that also exists, the regex finds "_1" before the extension
    ''' and it tries "a_2.doc". If nothing exists at the path, the path is returned unchanged.
    ''' </summary>
    Private Function GetUniqueFileName(ByVal fullName As String) As String
        ' При сохранении уведомления Должник - Кредиторам добавить в название
        ' файла 1, 2, 3 и т.д. при выборе одноименных кредиторов. 
        ' Например, компания VISA имеет следующие адреса - в Москве, в Петербурге и в Сочи
        ' Должно сохраниться так:
        ' 1 VISA Москва М Петровка 33 
        ' 2 VISA Санкт-Петербург Суворовский 19 
        ' 3 VISA Сочи Виноградная 10 

        Dim copyNumber As Integer = 0
        Dim newFileFullPath As String = fullName
        Dim extension As String = Path.GetExtension(fullName)
        ' Matches an underscore and digits that sit right before a final dot-and-word extension,
        ' so only the trailing counter is replaced and earlier digits in the name are kept.
        Dim reg As New System.Text.RegularExpressions.Regex("_\d+(?=.\w+$)")

        While File.Exists(newFileFullPath)
            copyNumber += 1
            If reg.IsMatch(newFileFullPath) Then
                newFileFullPath = reg.Replace(newFileFullPath, String.Format("_{0}", copyNumber))
            Else
                newFileFullPath = newFileFullPath.Replace(extension, String.Format("_{0}{1}", copyNumber, extension))
            End If
        End While

        Return newFileFullPath
    End Function

    ''' <summary>
    ''' Opens the court document for the procedure with its associated program. It reloads the
    ''' procedure row rather than using the cache, and does nothing when the procedure has no start
    ''' date.
    ''' </summary>
    Public Sub OpenProcedureDocCopy() Implements IExternalPacketCreditorsNotification.OpenProcedureDocCopy
        Dim managerProcedureRow = ManagerProcedureBO.GetByManProcId(_procId).ManagerProcedure.FirstOrDefault()
        If IsNothing(managerProcedureRow) Then
            Log.ErrorFormat("Процедура с идентификатором: {0} не найдена", _procId.ToString())
            Throw New Exception("Процедура не найдена")
        End If
        If Not managerProcedureRow.Isprocedure_startNull Then

            Dim manProcDate As Date = managerProcedureRow.assigned_manager_date

            Dim optManProcId As Guid = managerProcedureRow.manproc_id
            Dim docInfo As GARTARO.Domain.CourtDocInfo = Nothing

            ' Prefers the court document linked explicitly to the procedure. If there is none, it
            ' looks one up by the manager assignment date.
            If Not managerProcedureRow.Isopen_proc_court_doc_idNull Then
                docInfo = CourtDocumentsBO.GetCourtDocumentsInfoById(managerProcedureRow.open_proc_court_doc_id)
            End If

            If IsNothing(docInfo) Then
                docInfo = CourtDocumentsBO.GetCourtDocByDateAndManProcId(manProcDate, optManProcId)
            End If

            Dim docFullPath As String = Nothing
            If docInfo IsNot Nothing Then
                ' Strips leading backslashes while the path is rooted at "\". Path.Combine
                ' discards the root folder when its second argument is rooted, so "\docs\a.pdf"
                ' must become "docs\a.pdf" first.
                While IO.Path.GetPathRoot(docInfo.FilePath) = "\"
                    docInfo.FilePath = docInfo.FilePath.Substring(1)
                End While
                docFullPath = Path.Combine(Settings.Instance.AConnectedFMRoot, docInfo.FilePath)
            End If

            ' A missing record and a missing file both produce the same warning, which includes
            ' the assignment date.
            If (docFullPath Is Nothing) OrElse (Not File.Exists(docFullPath))
                Alert.Warning(Me, "Файл определения суда об утверждении управляющего на дату " & manProcDate.ToShortDateString() & " не найден на диске.")
                Return
            End If
            Process.Start(docFullPath)
        End If
    End Sub

    ''' <summary>
    ''' Clearing the flag before Close makes ConfirmClose skip its prompt for this close.
    ''' </summary>
    Public Sub CloseWithoutMessage() Implements IExternalPacketCreditorsNotification.CloseWithoutMessage
        _closeWithMessage = False
        MyBase.Close()
    End Sub

    ''' <summary>
    ''' Saves debtor details sent as JSON and returns the refreshed debtor info as JSON. On any
    ''' failure it returns the exception message text instead, so the page must tell the two results
    ''' apart.
    ''' </summary>
    Public Function UpdateDebtorPropsInfo(ByVal debtorInfoJson As String) As String Implements IExternalPacketCreditorsNotification.UpdateDebtorPropsInfo
        Dim result As String
        ' The old values are captured before FillByDebtorInfo overwrites the row, so a failed
        ' folder rename can restore them.
        Dim oldName As String = _deptorRow.name
        Dim oldLastName As String = _deptorRow.last_name
        Dim oldFirstName As String = _deptorRow.first_name
        Dim oldMiddleName As String = _deptorRow.middle_name
        Dim renameHandler As New DebtorFolderRenameHandler(Me)
        Try
            Dim debtorInfo As DebtorPropsInfo = JsonConvert.DeserializeObject(Of DebtorPropsInfo)(debtorInfoJson)
            DebtorPropsUtils.FillByDebtorInfo(_deptorRow, debtorInfo)
            DeptorBO.Update(_deptorDS, DeptorBO.NeedUseNewMethod(Launcher.GenerationMode.Default2))
            ' The new name is built as "last first middle" and trimmed. Folders are renamed only
            ' when the normalized old and new names differ.
            Dim newName As String = String.Format("{0} {1} {2}", _deptorRow.last_name.Trim(), _deptorRow.first_name.Trim(), _deptorRow.middle_name.Trim())
            newName = newName.Trim()
            If Util.NormalizeFileName(oldName) <> Util.NormalizeFileName(newName) Then
                Dim oldFolderName As String = Util.NormalizeFileName(oldName)
                Dim newFolderName As String = Util.NormalizeFileName(newName)
                Try
                    FileStorageBO.RenameDebtorFolders(_deptorRow.deptor_id, oldFolderName, newFolderName, Nothing)
                Catch renameEx As Exception
                    ' Restores the previous name through the handler before rethrowing. The outer
                    ' catch then logs the error and returns its message.
                    renameHandler.UpdateDebtorName(oldLastName, oldFirstName, oldMiddleName, oldName, _deptorDS)
                    Throw
                End Try
            End If
            result = JsonConvert.SerializeObject(DeptorBO.GetDebtorInfo(_deptorRow))
        Catch ex As Exception
            Log.ErrorFormat("Произошла ошибка при сохранении данных должника: {0}", ex.Message)
            result = ex.Message
        End Try
        Return result
    End Function

    ''' <summary>
    ''' Serializes the subdivisions matching the query (and optional code) for the passport props
    ''' page. The controller authenticates with the license token from GetToken.
    ''' </summary>
    Public Function GetSubdivisionByQuery(ByVal query As String, Optional ByVal code As String = Nothing) As String Implements IExternalPassportProps.GetSubdivisionByQuery
        If controller Is Nothing Then
            controller = New PassportDocumentController(GetToken())
        End If
        Return JsonConvert.SerializeObject(controller.FindSubdivisionsByQuery(query, code))
    End Function

#End Region

#Region "Конвертация в файл(ы)"

    ''' <summary>
    ''' Deserializes the page's mail-out request and registers mail-out entries for its recipients
    ''' as creditors notifications with the requested report type.
    ''' </summary>
    Public Sub AddToMailOut(ByVal mailOutJson As String) Implements IExternalPacketCreditorsNotification.AddToMailOut
        Dim mailOutModel As PacketRequestMailOutModel = JsonConvert.DeserializeObject(Of PacketRequestMailOutModel)(mailOutJson)
        _mailOutManager.CreateMailOuts(mailOutModel.Recipients, True, False, String.Empty, PartyKind.CreditorsNotification, mailOutModel.MeasureReportType, Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' Prints the composed HTML through Word. The work runs on a BackgroundWorker while this call
    ''' pumps messages, so the method returns only after printing, cancellation or an error. It
    ''' returns False if cancellation was requested at a checkpoint or during printing, or if an
    ''' exception occurred.
    ''' </summary>
    Public Function PrintRequest(ByVal htmlContent As String, ByVal includeImages As Boolean) As Boolean Implements IExternalPacketCreditorsNotification.PrintRequest
        _backgroundWorker = New BackgroundWorker()
        _backgroundWorker.WorkerSupportsCancellation = True
        Dim isSuccess As Boolean = True
        Dim progressForm As Progress = Nothing

        AddHandler _backgroundWorker.DoWork,
            Sub()
                Try
                    Me.Cursor = Cursors.WaitCursor
                    Me.Enabled = False
                    ' First cancellation checkpoint, before any file is written.
                    If _backgroundWorker.CancellationPending Then
                        isSuccess = False
                        Return
                    End If
                    Dim docName As String = _docName
                    Dim reportPath As String = CreateAndSaveReportForWord(htmlContent, includeImages, docName)
                    ' Cancellation after the report is written deletes its temp directory and
                    ' reports failure.
                    If _backgroundWorker.CancellationPending Then
                        Try
                            Directory.Delete(Path.GetDirectoryName(reportPath), True)
                        Catch ex As Exception
                            Log.ErrorFormat("Ошибка при отмене процесса генерации: {0}", ex.Message)
                        End Try
                        isSuccess = False
                        Return
                    End If
                    ' The print routine receives a delegate that polls cancellation, so closing
                    ' the progress window can stop it midway. The result then reflects whether
                    ' cancellation was pending when printing returned.
                    ComBO.PrintHtmlWordDocument(reportPath, Me, True, Function() _backgroundWorker.CancellationPending)
                    isSuccess = Not _backgroundWorker.CancellationPending
                    Try
                        Directory.Delete(Path.GetDirectoryName(reportPath), True)
                    Catch ex As Exception
                        Log.ErrorFormat("Ошибка при удалении директории с временными файлами: {0}", ex.Message)
                    End Try
                Catch ex As Exception
                    isSuccess = False
                    Alert.ErrorMessage(Me, ex)
                    Log.Error("Возникла ошибка при попытке напечатать уведомления", ex)
                End Try
            End Sub

        ' Runs on completion whether the work succeeded or failed. It detaches the cancel handler,
        ' closes the progress window, re-enables the form and sends the print statistic.
        AddHandler _backgroundWorker.RunWorkerCompleted,
            Sub()
                RemoveHandler progressForm.FormClosing, _progressClosingHandler
                Progress.CloseP()
                Me.Cursor = Cursors.Default
                Me.Enabled = True
                CType(AMABaseController.Instance, MainController).DoSendStatisticToDatamart(Interop.Datamart.DMStatisticSections.PrCreditorsNotificationPrint, Nothing)
            End Sub

        ' The worker was just created, so it is never busy here; the progress window is always
        ' started and the handler always attached.
        If Not _backgroundWorker.IsBusy Then
            progressForm = Progress.Start(Me, "Уведомление кредиторов о введении процедуры", "Формируем название файла", True, False)
            AddHandler progressForm.FormClosing, _progressClosingHandler
            _backgroundWorker.RunWorkerAsync()
        End If

        ' Keeps the UI thread pumping messages until the worker ends, so the page's synchronous
        ' call gets the final isSuccess.
        While _backgroundWorker.IsBusy
            Application.DoEvents()
        End While

        Return isSuccess
    End Function

    ''' <summary>
    ''' Builds a Word document from the HTML and opens it. With exactly one recipient, the file is
    ''' named after that creditor; otherwise it uses _docName. Returns False on cancellation or
    ''' error.
    ''' </summary>
    Public Function OpenRequestWord(ByVal htmlContent As String, ByVal includeImages As Boolean, ByVal recipientsJson As String) As Boolean Implements IExternalPacketCreditorsNotification.OpenRequestWord
        _backgroundWorker = New BackgroundWorker()
        _backgroundWorker.WorkerSupportsCancellation = True
        Dim isSuccess As Boolean = True
        Dim progressForm As Progress = Nothing

        AddHandler _backgroundWorker.DoWork,
            Sub()
                Try
                    Me.Cursor = Cursors.WaitCursor
                    Me.Enabled = False
                    If _backgroundWorker.CancellationPending Then
                        isSuccess = False
                        Return
                    End If
                    Dim recipients As ContactSearchResult() = JsonConvert.DeserializeObject(Of ContactSearchResult())(recipientsJson)
                    Dim fileName As String = _docName
                    Dim reportPath, wordPath, targetPath, creditorName As String
                    ' A single recipient's short title is preferred, then the full title, to build
                    ' the creditor-specific file name through GetFileName.
                    If recipients.Length = 1 Then
                        creditorName = recipients(0).ShortTitle
                        If String.IsNullOrEmpty(creditorName) Then
                            creditorName = recipients(0).Title
                        End If
                        fileName = GetFileName(creditorName)
                    End If
                    reportPath = CreateAndSaveReportForWord(htmlContent, includeImages, fileName)
                    ' Converts the temp HTML report into a Word file. The returned path lives in
                    ' its own directory, which is deleted after copying.
                    wordPath = ComBO.HtmlToWord(reportPath, True, False)
                    If _backgroundWorker.CancellationPending Then
                        Try
                            Directory.Delete(Path.GetDirectoryName(reportPath), True)
                        Catch ex As Exception
                            Log.ErrorFormat("Ошибка при отмене процесса генерации: {0}", ex.Message)
                        End Try
                        isSuccess = False
                        Return
                    End If
                    ' The copy goes into a subfolder named _docName under the procedure's outgoing
                    ' mail folder. The folder is created if missing, and numbering avoids
                    ' overwriting an earlier copy.
                    Dim outgoingFolder As String = Path.Combine(App.Interop.CorrespondenceFolders.GetMailTypeFolder(ManProcRowCache.manproc_id, DBCommon.MailTypeEnum.MailOut), _docName)
                    Directory.CreateDirectory(outgoingFolder)
                    fileName = Path.ChangeExtension(fileName, ".doc")
                    targetPath = Path.Combine(outgoingFolder, fileName)
                    targetPath = GetUniqueFileName(targetPath)
                    ' Paths longer than 254 characters are not copied. The temporary Word file is
                    ' opened instead, and that path is the one logged.
                    If targetPath.Length <= 254 Then
                        File.Copy(wordPath, targetPath, True)
                        Directory.Delete(Path.GetDirectoryName(wordPath), True)
                        ComBO.OpenWordDocument(targetPath, True, False, False, False, False, "")
                        Dim userId As Guid? = WorkspaceState.CurrentUser?.Id
                        ' Records the generated document against the current procedure and user,
                        ' with the final path that was opened.
                        LogsController.AddInfoToLogAboutGenerationDocument(AMAState.ManProcId, userId.Value, fileName, targetPath, Nothing, ActionType.Generate, SectionType.PacketRequest, "Document")
                    Else
                        ComBO.OpenWordDocument(wordPath, True, False, False, False, False, "")
                        Dim userId As Guid? = WorkspaceState.CurrentUser?.Id
                        LogsController.AddInfoToLogAboutGenerationDocument(AMAState.ManProcId, userId.Value, fileName, wordPath, Nothing, ActionType.Generate, SectionType.PacketRequest, "Document")
                    End If
                Catch ex As Exception
                    isSuccess = False
                    Alert.ErrorMessage(Me, ex)
                    Log.Error("Возникла ошибка при формировании уведомлений в формате .doc", ex)
                End Try
            End Sub

        AddHandler _backgroundWorker.RunWorkerCompleted,
            Sub()
                RemoveHandler progressForm.FormClosing, _progressClosingHandler
                Progress.CloseP()
                Me.Cursor = Cursors.Default
                Me.Enabled = True
                CType(AMABaseController.Instance, MainController).DoSendStatisticToDatamart(Interop.Datamart.DMStatisticSections.PrCreditorsNotificationWord, Nothing)
            End Sub

        If Not _backgroundWorker.IsBusy Then
            progressForm = Progress.Start(Me, "Уведомление кредиторов о введении процедуры", "Формируем название файла", True, False)
            AddHandler progressForm.FormClosing, _progressClosingHandler
            _backgroundWorker.RunWorkerAsync(htmlContent)
        End If

        While _backgroundWorker.IsBusy
            Application.DoEvents()
        End While

        Return isSuccess
    End Function

    ''' <summary>
    ''' Builds one envelope per recipient from JSON objects with optional "name", "address" and
    ''' "index" keys, then shows a print preview. An empty list shows nothing, and any failure is
    ''' rethrown as a single generic exception.
    ''' </summary>
    Public Sub PrintEnvelopes(ByVal recipientsJson As String, Optional ByVal addressType As Integer = -1) Implements IExternalPacketCreditorsNotification.PrintEnvelopes
        Try
            ' The default of -1 is cast to AddressKind as-is and passed on to FillFromAddress.
            Dim addressKind As AddressKind = CType(addressType, AddressKind)
            Me.Cursor = Cursors.WaitCursor
            Dim deptorRow As DeptorDS.DeptorRow = DeptorBO.GetById(_deptorId).Deptor(0)
            Dim recipients As List(Of Dictionary(Of String, String)) = JsonConvert.DeserializeObject(Of List(Of Dictionary(Of String, String)))(recipientsJson)
            If recipients.Count > 0 Then
                Dim envelopes(recipients.Count - 1) As GALRIRIX.PrintEnvelope.Data
                Dim index As Integer = 0
                For Each recipient As Dictionary(Of String, String) In recipients
                    Dim envelope As New GALRIRIX.PrintEnvelope.Data()
                    If recipient.ContainsKey("name") Then
                        Dim recipientName As String = recipient("name")
                        envelope.ToName = recipientName
                        ' Declension is attempted only when the analyzer returns a result.
                        ' Otherwise the name stays in its original form.
                        Dim analysis As IСклоняемое = New Склонятель().Проанализировать(recipientName)
                        If analysis IsNot Nothing Then
                            Dim found As Boolean = False
                            ' The recipient is the debtor. Names that start with the ИП, ООО or
                            ' ПАО prefix go through generic dative conversion, while other debtor
                            ' names use the personal-name declension taken from the debtor row.
                            If AMAState.DebtorName = recipientName Then
                                If recipientName.StartsWith("ИП ") OrElse recipientName.StartsWith("ООО ") OrElse recipientName.StartsWith("ПАО ") Then
                                    envelope.ToName = StringUtils.GetTextToPadezh(recipientName, Padezh.Dative)
                                Else
                                    Dim declension As DeclensionFIOInfo = DebtorDeclension.GetNameDeclension(deptorRow)
                                    envelope.ToName = DeclensionUtils.GetFullName(declension, Padezh.Dative)
                                End If
                            Else
                                ' For other recipients, a name equal to, or starting with, a
                                ' nominative word from the exclusion list has that word replaced
                                ' by its dative form, and the first match wins. Names with no
                                ' match use generic dative conversion.
                                For Each exclusion As Object In CType(MorpherDeclension.ExclusionWordsName.ExclusionKONames(), List(Of Object))
                                    If recipientName.Equals(exclusion.Nominative) OrElse recipientName.StartsWith(CStr(exclusion.Nominative)) Then
                                        envelope.ToName = recipientName.Replace(exclusion.Nominative, exclusion.Dative)
                                        found = True
                                        Exit For
                                    End If
                                Next
                                If Not found Then
                                    envelope.ToName = StringUtils.GetTextToPadezh(recipientName, Padezh.Dative)
                                End If
                            End If
                        End If
                    Else
                        envelope.ToName = String.Empty
                    End If
                    If recipient.ContainsKey("address") AndAlso Not String.IsNullOrEmpty(recipient("address")) Then
                        envelope.ToAddr = recipient("address")
                        ' When the check says the address needs a lookup, the external address
                        ' service is queried. Its inverse envelope form replaces the raw address
                        ' only when a full address comes back.
                        If MimelioAddressRequest.CheckNeedRequest(recipient("address"), Settings.Instance.ANewPostAddressForm) Then
                            Dim addressRequest As New MimelioAddressRequest(Settings.Instance.ALinkAnalytics, LicenseManager2.CurrentLicense.license_id, Nothing)
                            Dim addressModel As MimelioAddress = addressRequest.RequestAddressModel(recipient("address"))
                            If Not String.IsNullOrEmpty(addressModel.FullAddress) Then
                                envelope.ToAddr = addressRequest.GetInverseAddressForEnvelope(addressModel)
                            End If
                        End If
                    Else
                        envelope.ToAddr = String.Empty
                    End If
                    If recipient.ContainsKey("index") Then
                        envelope.ToIndex = recipient("index")
                    Else
                        envelope.ToIndex = String.Empty
                    End If
                    ' Fills the sender side of the envelope from the manager, the procedure, the
                    ' requested address kind and the debtor row.
                    EnvelopeBuilder.FillFromAddress(envelope, _managerId, _procedureId, addressKind, deptorRow)
                    envelopes(index) = envelope
                    index += 1
                Next
                GALRIRIX.PrintEnvelopeAPI.PrintEnvelope.ShowPrintPreview(Me, envelopes)
            End If
            Me.Cursor = Cursors.Default
        Catch ex As Exception
            Me.Cursor = Cursors.Default
            Throw New Exception("Ошибка при печати конвертов")
        End Try
    End Sub

    ''' <summary>
    ''' Saves the HTML as a single PDF in outputFolder, named after the creditor when there is
    ''' exactly one recipient. The PDF path gets a numeric suffix if a file already exists. Returns
    ''' False on cancellation or failure.
    ''' </summary>
    Public Function SaveAsOnePDF(ByVal htmlContent As String, ByVal outputFolder As String, ByVal openFolderAfter As Boolean, ByVal includeImages As Boolean, ByVal recipientsJson As String) As Boolean Implements IExternalPacketCreditorsNotification.SaveAsOnePDF
        _backgroundWorker = New BackgroundWorker()
        _backgroundWorker.WorkerSupportsCancellation = True
        Dim isSuccess As Boolean = True
        Dim progressForm As Progress = Nothing

        AddHandler _backgroundWorker.DoWork,
            Sub()
                Try
                    Me.Cursor = Cursors.WaitCursor
                    Me.Enabled = False
                    If _backgroundWorker.CancellationPending Then
                        isSuccess = False
                        Return
                    End If
                    Dim recipients As ContactSearchResult() = JsonConvert.DeserializeObject(Of ContactSearchResult())(recipientsJson)
                    Dim fileName As String = _docName
                    Dim reportPath, pdfPath As String
                    If recipients.Length = 1 Then
                        Dim creditorName As String = recipients(0).ShortTitle
                        If String.IsNullOrEmpty(creditorName) Then
                            creditorName = recipients(0).Title
                        End If
                        fileName = GetFileName(creditorName)
                    End If
                    reportPath = CreateAndSaveReportForWord(htmlContent, includeImages, fileName)
                    If _backgroundWorker.CancellationPending Then
                        Try
                            Directory.Delete(Path.GetDirectoryName(reportPath), True)
                        Catch ex As Exception
                            Log.ErrorFormat("Ошибка при отмене процесса генерации: {0}", ex.Message)
                        End Try
                        isSuccess = False
                        Return
                    End If
                    pdfPath = Path.Combine(outputFolder, fileName)
                    pdfPath = Path.ChangeExtension(pdfPath, ".pdf")
                    pdfPath = GetUniqueFileName(pdfPath)
                    ' A failed conversion removes the temp report and throws. The outer catch then
                    ' shows the error and sets isSuccess to False.
                    If ComBO.TryConvertDocToPdf(reportPath, pdfPath) Then
                        ' A cancellation noticed after conversion deletes both the temp report and
                        ' the PDF just written, so nothing is left in the output folder.
                        If _backgroundWorker.CancellationPending Then
                            Try
                                Directory.Delete(Path.GetDirectoryName(reportPath), True)
                            Catch ex As Exception
                                Log.ErrorFormat("Ошибка при отмене процесса генерации: {0}", ex.Message)
                            End Try
                            Try
                                File.Delete(pdfPath)
                            Catch ex As Exception
                                Log.ErrorFormat("Ошибка при отмене процесса генерации: {0}", ex.Message)
                            End Try
                            isSuccess = False
                            Return
                        End If
                        Directory.Delete(Path.GetDirectoryName(reportPath), True)
                        ' OpenDirectory throws for a missing folder. That throw reaches the outer
                        ' catch, so the result turns False even though the PDF was saved.
                        If openFolderAfter Then
                            OpenDirectory(outputFolder)
                        End If
                        Dim userId As Guid? = WorkspaceState.CurrentUser?.Id
                        LogsController.AddInfoToLogAboutGenerationDocument(AMAState.ManProcId, userId.Value, fileName, pdfPath, Nothing, ActionType.Generate, SectionType.PacketRequest, "Document")
                    Else
                        Try
                            Directory.Delete(Path.GetDirectoryName(reportPath), True)
                        Catch ex As Exception
                            Log.ErrorFormat("Ошибка при удалении директории с временными файлами: {0}", ex.Message)
                        End Try
                        Throw New Exception("Не удалось сохранить уведомление в PDF")
                    End If
                Catch ex As Exception
                    isSuccess = False
                    Alert.ErrorMessage(Me, ex)
                    Log.Error("Возникла ошибка при формировании уведомлений в PDF одним файлом", ex)
                End Try
            End Sub

        AddHandler _backgroundWorker.RunWorkerCompleted,
            Sub()
                RemoveHandler progressForm.FormClosing, _progressClosingHandler
                Progress.CloseP()
                Me.Cursor = Cursors.Default
                Me.Enabled = True
                CType(AMABaseController.Instance, MainController).DoSendStatisticToDatamart(Interop.Datamart.DMStatisticSections.PrCreditorsNotificationOnePdf, Nothing)
            End Sub

        If Not _backgroundWorker.IsBusy Then
            progressForm = Progress.Start(Me, "Уведомление кредиторов о введении процедуры", "Формируем название файла", True, False)
            AddHandler progressForm.FormClosing, _progressClosingHandler
            _backgroundWorker.RunWorkerAsync()
        End If

        While _backgroundWorker.IsBusy
            Application.DoEvents()
        End While

        Return isSuccess
    End Function

    ''' <summary>
    ''' Saves one PDF per creditor into outputFolder, using the HTML content that the page rendered
    ''' for each creditor. Names are made unique first within the batch and then against files
    ''' already on disk. Returns False on cancellation or failure.
    ''' </summary>
    Public Function SaveAsManyPDF(ByVal creditorPairsJson As String, ByVal outputFolder As String, ByVal openFolderAfter As Boolean, ByVal includeImages As Boolean) As Boolean Implements IExternalPacketCreditorsNotification.SaveAsManyPDF
        _backgroundWorker = New BackgroundWorker()
        _backgroundWorker.WorkerSupportsCancellation = True
        Dim isSuccess As Boolean = True
        Dim progressForm As Progress = Nothing

        AddHandler _backgroundWorker.DoWork,
            Sub()
                Try
                    Me.Cursor = Cursors.WaitCursor
                    Me.Enabled = False
                    If _backgroundWorker.CancellationPending Then
                        isSuccess = False
                        Return
                    End If
                    Dim creditorPairs As CreditorContentPairPdf() = JsonConvert.DeserializeObject(Of CreditorContentPairPdf())(creditorPairsJson)
                    ' Creditors with the same name get "_1", "_2" and so on added to the file name.
                    Dim pairFileNames As New Dictionary(Of CreditorContentPairPdf, String)
                    ' Case-insensitive, so "Ромашка" and "РОМАШКА" collide. Example: two creditors
                    ' with the same short title get the base name and then base_1.
                    Dim usedFileNames As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
                    For Each namePair As CreditorContentPairPdf In creditorPairs
                        Dim baseCreditorName As String = namePair.CreditorInfo.ShortTitle
                        If String.IsNullOrEmpty(baseCreditorName) Then
                            baseCreditorName = namePair.CreditorInfo.Title
                        End If
                        Dim baseFileName As String = GetFileName(baseCreditorName)
                        Dim uniqueFileName As String = baseFileName
                        Dim copyNumber As Integer = 0
                        ' HashSet.Add returns False for a name already taken, which drives the
                        ' counter until a free name is found.
                        While Not usedFileNames.Add(uniqueFileName)
                            copyNumber += 1
                            uniqueFileName = String.Format("{0}_{1}", baseFileName, copyNumber)
                        End While
                        ' The dictionary is keyed by the deserialized objects themselves, so each
                        ' pair keeps its own name even when two pairs carry equal data.
                        pairFileNames(namePair) = uniqueFileName
                    Next
                    ' Keys are the paths of the temporary HTML reports, which are written while
                    ' the dictionary is built. Values are the target PDF paths. Once cancellation
                    ' is set, the remaining pairs get their file name as key and Nothing as value,
                    ' so no more files are written.
                    Dim filesMap As IDictionary(Of String, String) = creditorPairs.ToDictionary(
                        Function(pair As CreditorContentPairPdf) As String
                            If _backgroundWorker.CancellationPending Then
                                Return pairFileNames(pair)
                            Else
                                Return CreateAndSaveReportForWord(pair.Content, includeImages, pairFileNames(pair))
                            End If
                        End Function,
                        Function(pair As CreditorContentPairPdf) As String
                            If _backgroundWorker.CancellationPending Then
                                Return Nothing
                            Else
                                Dim fileName As String = pairFileNames(pair)
                                Dim pdfPath As String = Path.ChangeExtension(Path.Combine(outputFolder, fileName), ".pdf")
                                Return GetUniqueFileName(pdfPath)
                            End If
                        End Function)
                    ' Cancellation during report writing removes the directory of the first report
                    ' that still exists. The keys of skipped pairs are bare file names, which do
                    ' not exist as files.
                    If _backgroundWorker.CancellationPending Then
                        Dim reportPath As String = filesMap.Keys.FirstOrDefault(Function(f) File.Exists(f))
                        If reportPath IsNot Nothing Then
                            Try
                                Directory.Delete(Path.GetDirectoryName(reportPath), True)
                            Catch ex As Exception
                                Log.ErrorFormat("Ошибка при отмене процесса генерации: {0}", ex.Message)
                            End Try
                        End If
                        isSuccess = False
                        Return
                    End If
                    Progress.ShowMessage("Сохраняем в PDF отдельными файлами..")
                    ' Converts every report to its mapped PDF path. The delegate lets the
                    ' conversion stop when cancellation is requested.
                    ComBO.TryConvertManyDocToPdf(filesMap, Function() _backgroundWorker.CancellationPending, Nothing)
                    ' Cancellation after conversion removes the temp reports and every PDF
                    ' produced so far, so the output folder is left as it was.
                    If _backgroundWorker.CancellationPending Then
                        Dim reportPath As String = filesMap.Keys.FirstOrDefault(Function(f) File.Exists(f))
                        If reportPath IsNot Nothing Then
                            Try
                                Directory.Delete(Path.GetDirectoryName(reportPath), True)
                            Catch ex As Exception
                                Log.ErrorFormat("Ошибка при отмене процесса генерации: {0}", ex.Message)
                            End Try
                        End If
                        For Each pdfFile As String In filesMap.Values.Where(Function(f) f IsNot Nothing AndAlso File.Exists(f))
                            Try
                                File.Delete(pdfFile)
                            Catch ex As Exception
                                Log.ErrorFormat("Ошибка при отмене процесса генерации: {0}", ex.Message)
                            End Try
                        Next
                        isSuccess = False
                        Return
                    End If
                    If openFolderAfter Then
                        OpenDirectory(outputFolder)
                    End If
                    ' Only PDFs that actually exist are logged, each under its own file name.
                    For Each pdfFile As String In filesMap.Values.Where(Function(f) f IsNot Nothing AndAlso File.Exists(f))
                        Dim pdfName As String = New FileInfo(pdfFile).Name
                        Dim userId As Guid? = WorkspaceState.CurrentUser?.Id
                        LogsController.AddInfoToLogAboutGenerationDocument(AMAState.ManProcId, userId.Value, pdfName, pdfFile, Nothing, ActionType.Generate, SectionType.PacketRequest, "Document")
                    Next
                Catch ex As Exception
                    isSuccess = False
                    Alert.ErrorMessage(Me, ex)
                    Log.Error("Возникла ошибка при формировании уведомлений в PDF несколькими файлами", ex)
                End Try
            End Sub

        AddHandler _backgroundWorker.RunWorkerCompleted,
            Sub()
                RemoveHandler progressForm.FormClosing, _progressClosingHandler
                Progress.CloseP()
                Me.Cursor = Cursors.Default
                Me.Enabled = True
                CType(AMABaseController.Instance, MainController).DoSendStatisticToDatamart(Interop.Datamart.DMStatisticSections.PrCreditorsNotificationManyPdf, Nothing)
            End Sub

        If Not _backgroundWorker.IsBusy Then
            progressForm = Progress.Start(Me, "Уведомление кредиторов о введении процедуры", "Формируем название файла", True, False)
            AddHandler progressForm.FormClosing, _progressClosingHandler
            _backgroundWorker.RunWorkerAsync()
        End If

        While _backgroundWorker.IsBusy
            Application.DoEvents()
        End While

        Return isSuccess
    End Function

    ''' <summary>
    ''' Both log methods prefix the page's message with the form caption, so entries show which form
    ''' produced them.
    ''' </summary>
    Public Sub LogDebug(ByVal msg As String) Implements IExternalPacketCreditorsNotification.LogDebug
        Log.DebugFormat("Форма «{0}»: {1}", Me.Text, msg)
    End Sub

    Public Sub LogError(ByVal msg As String) Implements IExternalPacketCreditorsNotification.LogError
        Log.ErrorFormat("Форма «{0}»: {1}", Me.Text, msg)
    End Sub

    ''' <summary>
    ''' Serialized with the Russian JsonProperty keys of the view model, which the page receives as
    ''' a string.
    ''' </summary>
    Public Function GetViewContent() As String Implements IExternalPacketCreditorsNotification.GetViewContent
        Return JsonConvert.SerializeObject(GetView())
    End Function

    ''' <summary>
    ''' Returns a JSON array of three numbers: the last outgoing number (the next number minus one,
    ''' so 15 gives 14), the total mail count and this year's count. Any failure is rethrown with a
    ''' generic message.
    ''' </summary>
    Public Function GetLastMailOutNumber() As String Implements IExternalPacketCreditorsNotification.GetLastMailOutNumber
        Try
            Dim timeProvider As ITimeProvider = New SimpleTimeProvider()

            Dim lastOutNumber As Long = MailOutBO.GetNextMailNumberSimply(Me._procId) - 1
            Dim totalCount As Long = MailOutBO.GetCountMail(Me._procId)
            Dim totalInYearCount As Long = MailOutBO.GetCountMailInYear(Me._procId, timeProvider)

            Return JsonConvert.SerializeObject(New Long() {lastOutNumber, totalCount, totalInYearCount})
        Catch ex As Exception
            Throw New Exception("Ошибка при получении последнего номера исходящего")
        End Try
    End Function

#End Region

#Region "Поиск"
    ''' <summary>
    ''' Opens the contact picker with the creditor and contact filters. Returns the selected rows as
    ''' a JSON array of search results, or an empty string when the dialog is not confirmed.
    ''' </summary>
    Public Function GetDataFromLookup() As String Implements IExternalPacketCreditorsNotification.GetDataFromLookup
        Dim lookupSettings = New LookupSettings("Выбор кредитора",
                                         New LookupFilter() {
                                         LFilters.Contacts,
                                         LFilters.CreditorsRTK,
                                         LFilters.CreditorsTT,
                                         LFilters.ContactsPerson,
                                         LFilters.ContactsJudg,
                                         LFilters.ContactsCompany,
                                         LFilters.ContactsPress,
                                         LFilters.ContactsOther,
                                         LFilters.ContactsBank,
                                         LFilters.ContactsTax,
                                         LFilters.ContactsCommissioner,
                                         LFilters.ContactsSelfControl},
                                         TypeLookup.Contacts)

        Dim lookup = New FormLookup(lookupSettings)
        Dim lookupResult = lookup.ShowDialog()
        If lookupResult = DialogResult.OK Then
            Dim creditor = lookup.MyState.SelectRows(True).Cast(Of ContactDS.ContactRow)() _
                        .Select(Function(c) ToContactSearchResult(c))
            Return JsonConvert.SerializeObject(creditor.ToArray())
        End If

        Return ""
    End Function

    ''' <summary>
    ''' The default output folder: a subfolder named _docName inside the procedure's outcomes path.
    ''' OpenFolderDialog falls back to it when the suggested folder does not exist.
    ''' </summary>
    Public Function GetOutcomesFolder() As String Implements IExternalPacketCreditorsNotification.GetOutcomesFolder
        Return Path.Combine(FileStorageBO.GetOutcomesPath(ManProcRowCache.manproc_id), _docName)
    End Function

    ''' <summary>
    ''' Only sends a usage statistic; nothing else happens here.
    ''' </summary>
    Public Sub OnAttachSign() Implements IExternalPacketCreditorsNotification.OnAttachSign
        CType(AMABaseController.Instance, MainController).DoSendStatisticToDatamart(Interop.Datamart.DMStatisticSections.PrScanEgrul, Nothing)
    End Sub


    ''' <summary>
    ''' Runs an exact search first. When it returns fewer than 10 contacts, results of a
    ''' similar-match search are appended after them, so exact matches come first in the JSON.
    ''' </summary>
    Public Function SearchContacts(ByVal query As String) As String Implements IExternalPacketCreditorsNotification.SearchContacts
        Dim contacts As List(Of ContactSearchResult) = New List(Of ContactSearchResult)()

        Dim cds As ContactDS = ContactBO.FindContactByString(query, False)
        contacts.AddRange(cds.Contact.Select(Function(c) ToContactSearchResult(c)))

        If cds.Contact.Count < 10 Then
            Dim cdsSimilar As ContactDS = ContactBO.FindContactByString(query, True)
            contacts.AddRange(cdsSimilar.Contact.Select(Function(c) ToContactSearchResult(c)))
        End If

        Return JsonConvert.SerializeObject(contacts)
    End Function

    ''' <summary>
    ''' The same settings serve both implemented interfaces.
    ''' </summary>
    Public Function GetSearchOptions() As String Implements IExternalPacketCreditorsNotification.GetSearchOptions, IExternalPassportProps.GetSearchOptions
        Return JsonConvert.SerializeObject(ContactMapper.CreateSearchSettings())
    End Function
#End Region

#Region "IUserPermissionChecker"
    ''' <summary>
    ''' Outside the enterprise mode every operation is allowed. Otherwise the check uses the current
    ''' user and the project group of the workspace.
    ''' </summary>
    Public Function IsOperationAvailable(ByVal operationCode As String) As Boolean Implements IUserPermissionChecker.IsOperationAvailable
        If Not Common.g_IsEnterprise Then Return True
        Return GARTARO.UserPermission.PermissionChecker.IsOperationAvailable(WorkspaceState.CurrentUser, AMAState.ProjectGroup, operationCode)
    End Function
#End Region

#Region "IFolderDialog"
    ''' <summary>
    ''' Returns a callback id at once and shows the folder dialog in a background worker. The chosen
    ''' folder is later sent to the page's success callback together with that id.
    ''' </summary>
    Public Function OpenFolderDialog(ByVal eEfrsbSetting As String) As String Implements IPdfForm.OpenFolderDialog

        Dim callbackId As Guid = Guid.NewGuid()
        Dim bwFormArgs = New BwFormArgs(callbackId, "OpenFolderDialog", String.Empty, eEfrsbSetting)
        Dim worker = New BackgroundWorker()
        AddHandler worker.DoWork,
            Sub(sender, e)
                Dim bwFormArgsTmp = New BwFormArgs(bwFormArgs.CallbackId, bwFormArgs.FormName, bwFormArgs.FormOperation, String.Empty)
                Dim resultFolder As String = String.Empty
                Try
                    Dim bwDialog = New OBVEVO.Common.CS.UI.Dialogs.FolderBrowserDialogEx()
                    bwDialog.ShowEditbox = True
                    bwDialog.Title = "Выбор папки"
                    bwDialog.RootFolder = Environment.SpecialFolder.MyComputer

                    ' Starts the dialog at the folder the page suggested when that folder exists,
                    ' and at the outcomes folder otherwise.
                    If Directory.Exists(bwFormArgs.Data) Then
                        ' Если существующая папка
                        bwDialog.SelectedPath = bwFormArgs.Data
                    Else
                        bwDialog.SelectedPath = GetOutcomesFolder()
                    End If
                    bwDialog.StartPosition = FormStartPosition.CenterParent

                    ' Cancelling the dialog leaves an empty result. OK with an empty selection
                    ' falls back to the suggested path.
                    If bwDialog.ShowDialog(Me) = DialogResult.OK Then
                        If Not String.IsNullOrEmpty(bwDialog.SelectedPath) Then
                            resultFolder = bwDialog.SelectedPath
                        Else
                            resultFolder = bwFormArgs.Data
                        End If
                    End If

                    bwFormArgsTmp.Data = resultFolder
                    e.Result = bwFormArgsTmp
                Catch exeption As Exception
                    ' Any failure is reported to the page as the literal "error" in place of a
                    ' folder path.
                    bwFormArgsTmp.Data = "error"
                    e.Result = bwFormArgsTmp
                End Try
            End Sub

        AddHandler worker.RunWorkerCompleted, AddressOf FolderDialogCallback

        worker.RunWorkerAsync(bwFormArgs)

        Return callbackId.ToString()
    End Function

    'вызов метода при завершении асинхронной операции, пересылает полученные данные в форму браузера, которая установила обратный вызов
    Private Sub FolderDialogCallback(ByVal sender As Object, ByVal e As RunWorkerCompletedEventArgs)
        Try
            Dim bwFormArgs = CType(e.Result, BwFormArgs)
            If WebBrowser.IsHandleCreated Then BrowserExtension.InvokeScript(WebBrowser, "window.externalObj.success", bwFormArgs.CallbackId, bwFormArgs.Data)
        Catch ex As Exception
            Log.ErrorFormat("Во время завершения фоновой операции произошла ошибка: {0}", ex)
        End Try
    End Sub


    ''' <summary>
    ''' True only when the folder exists; nothing is created here.
    ''' </summary>
    Public Function ValidatePath(ByVal eEfrsbSetting As String) As Boolean Implements IPdfForm.ValidatePath
        Return IO.Directory.Exists(eEfrsbSetting)
    End Function

    Public Sub OpenFolder(ByVal eEfrsbSetting As String) Implements IPdfForm.OpenFolder
        OpenDirectory(eEfrsbSetting)
    End Sub

    ''' <summary>
    ''' Throws DirectoryNotFoundException for an empty or missing path. Otherwise it opens the full
    ''' path through the shell, which shows the folder.
    ''' </summary>
    Private Sub OpenDirectory(ByVal folderPath As String)
        If String.IsNullOrEmpty(folderPath) OrElse Not Directory.Exists(folderPath) Then
            Throw New DirectoryNotFoundException(folderPath)
        End If
        Process.Start(New ProcessStartInfo With {.FileName = Path.GetFullPath(folderPath), .UseShellExecute = True})
    End Sub

    ''' <summary>
    ''' Asks before creating the folder. The Boolean result of the final existence check is
    ''' converted to the string "True" or "False" on return. A declined prompt or a failed create
    ''' leaves "False".
    ''' </summary>
    Public Function AskAndCreateDirectory(ByVal eEfrsbSetting As String) As String Implements IPdfForm.AskAndCreateDirectory
        Dim result As String
        If Alert.OkCancel(Me, $"Папки с названием {IO.Path.GetDirectoryName(eEfrsbSetting)} не существует. Создать и продолжить?") Then
            Try
                ' Попытка создания прямо здесь
                Directory.CreateDirectory(eEfrsbSetting)
            Catch ex As Exception
                Dim msg = $"Не удалось создать путь {eEfrsbSetting}"
                Alert.ErrorMessage(Me, ex)
                Log.Error(msg, ex)
            End Try
            result = Directory.Exists(eEfrsbSetting)
        Else
            result = False
        End If

        Return result
    End Function
#End Region

#Region "BrowserSetting"
    ''' <summary>
    ''' The license id serves as the token, for example for the passport document controller.
    ''' </summary>
    Public Overrides Function GetToken() As String
        Return LicenseManager2.CurrentLicense.license_id
    End Function
#End Region

End Class
End Namespace
