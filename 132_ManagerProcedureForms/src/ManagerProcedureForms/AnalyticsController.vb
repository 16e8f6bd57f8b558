' Runs the analytics section: a grid of analytics query rows plus an embedded web browser showing
' the analytics site. The constructor makes the new object the shared AnalyticsControllerInstance
' and subscribes it to browser page events and API errors, and Dispose detaches them again. Menu
' commands arrive through DoCommand, which gates each one with EnabledCommand and dispatches
' refresh, registration and result-opening work. Opening a row hides the list in the bottom-right
' panel behind a RequestBrowser preview. When no cached HTML exists, the preview first fetches the
' result and caches it in a background worker, and the preview's RequestHasBeenSent event puts the
' list back. Login and registration pages on the site are prefilled from the current manager's
' database record.
Imports System.ComponentModel
Imports System.IO
Imports System.Reflection
Imports System.Text
Imports System.Text.RegularExpressions
Imports OBVEVO.Common
Imports OBVEVO.Common.CS.DataMap
Imports OBVEVO.Data
Imports OBVEVO.Data.BO
Imports OBVEVO.UIBase
Imports OBVEVO.UI
Imports OBVEVO.Analytics
Imports OBVEVO.Analytics.API
Imports OBVEVO.Analytics.Forms
Imports OBVEVO.Analytics.Serialization
Imports OBVEVO.Reports.BO
Imports Interop.Instruction
Imports Action = OBVEVO.UIBase.Action
Imports log4net

Namespace ManagerProcedureForms
''' <summary>
''' Контролер Аналитики
''' </summary>
Public Class AnalyticsController


    Inherits GridViewBase

    Implements IDisposable

    ''' <summary>
    ''' Logger shared by all handlers below; errors from the search and Word export paths are
    ''' written here as well as shown to the user.
    ''' </summary>
    Private ReadOnly log As ILog = LogManager.GetLogger(GetType(AnalyticsController))

    ''' <summary>
    ''' Preview controls made by CreatePreviewControl are collected here so that Dispose can release
    ''' them together with the event subscriptions.
    ''' </summary>
    Private _disposables As List(Of IDisposable) = New List(Of IDisposable)

    ''' <summary>
    ''' Last "pau-action-autoinput" link found by AuthorizationHandlerCheckReady;
    ''' UpdateContactDataFromManager detaches its Click handler before navigating away.
    ''' </summary>
    Private current_link_authorization As HtmlElement = Nothing

    ''' <summary>
    ''' The personal-page and DocumentCompleted handlers and the disposables list are taken from the
    ''' shared AnalyticsControllerInstance, not from Me. So when the constructor calls this before
    ''' reassigning the shared property, those parts of the previous controller are torn down.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        RemoveHandler Browser.BrowserInstance.IsPersonalPage, AddressOf AnalyticsControllerInstance.IsPersonalPageHandler
        RemoveHandler DirectCast(Browser.BrowserInstance, WebBrowser).DocumentCompleted, AddressOf AnalyticsControllerInstance.DocumentCompletedHandler
        RemoveHandler Browser.BrowserInstance.IsMainPage, AddressOf AuthorizationHandlerCheckReady
        RemoveHandler Browser.BrowserInstance.IsUserRegistrationPage, AddressOf AuthorizationHandlerCheckReady
        RemoveHandler Browser.BrowserInstance.IsUserLoginPage, AddressOf IsUserLoginPageHandler
        RemoveHandler AnalyticsAPI.Instance.OnError, AddressOf OnApiError
        RemoveHandler Browser.BrowserInstance.OnLogout, AddressOf OnLogout
        ' Each RequestBrowser created for previews is disposed here, including ones already closed
        ' by PreviewView_RequestHasBeenSent.
        For Each oDisposable In AnalyticsControllerInstance._disposables
            oDisposable.Dispose()
        Next
    End Sub

    ''' <summary>
    ''' Shared action definitions; their names are the command strings matched in CheckedCommand and
    ''' DoCommand.
    ''' </summary>
    Public Class NavigationActions
        ''' <summary>
        ''' "RefreshWebBrowser" is routed by DoCommand to RefreshWebBrowser, which reloads the
        ''' embedded page.
        ''' </summary>
        Public Shared ReadOnly RefreshAction As New Action("RefreshWebBrowser", "Обновить", "TExportExcel.png")
        Public Shared ReadOnly HistoryAction As New Action("AnalyticsRequestHistoryWEB", "История запросов", String.Empty)
        Public Shared ReadOnly ProfileAction As New Action("AnalyticsProfile", "Профиль", String.Empty)
        Public Shared ReadOnly CardIndexAction As New Action("AnalyticsCardIndex", "Картотека", String.Empty)
    End Class

    ''' <summary>
    ''' Only one controller is meant to be live: an existing instance is torn down first, then Me
    ''' becomes the shared instance and takes over the browser and API events.
    ''' </summary>
    Public Sub New(ByVal view As IView)
        MyBase.New(view)
        If AnalyticsControllerInstance IsNot Nothing Then
            Dispose()
        End If
        AnalyticsControllerInstance = Me
        AddHandler Browser.BrowserInstance.IsPersonalPage, AddressOf IsPersonalPageHandler
        AddHandler DirectCast(Browser.BrowserInstance, WebBrowser).DocumentCompleted, AddressOf DocumentCompletedHandler
        AddHandler Browser.BrowserInstance.IsMainPage, AddressOf AuthorizationHandlerCheckReady
        AddHandler Browser.BrowserInstance.IsUserRegistrationPage, AddressOf AuthorizationHandlerCheckReady
        AddHandler Browser.BrowserInstance.IsUserLoginPage, AddressOf IsUserLoginPageHandler
        AddHandler AnalyticsAPI.Instance.OnError, AddressOf OnApiError
        AddHandler Browser.BrowserInstance.OnLogout, AddressOf OnLogout
        ' Runs once at construction so the navigation panel reflects a user who is already logged
        ' in on the site.
        CheckLastUser()
    End Sub

    ''' <summary>
    ''' The grid context menu offers only the browser refresh action.
    ''' </summary>
    Public Overrides ReadOnly Property PopupActions As Action()
        Get

            Return New Action() _
            {NavigationActions.RefreshAction}

        End Get
    End Property
    Public Overrides ReadOnly Property PrintActions As Action()
        Get

            Return New Action() _
               {ActionDefinitions.PrintAction}

        End Get


    End Property


    ''' <summary>
    '''  Печать списка аналитики
    ''' </summary>
    ''' <remarks></remarks>
    Protected Overrides Sub DoPrint()
        ' Prints only the rows currently selected in the section grid.
        ReportBO.PrintAnalyticsList(AMAState.SelectedRows)
    End Sub

    ''' <summary>
    ''' Возвращает текущий сущесвующий контролер для раздела Аналитики
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Property AnalyticsControllerInstance As AnalyticsController = Nothing

    ''' <summary>
    ''' Переопределяем доступность определенных действий
    ''' </summary>
    ''' <param name="strActionName"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overrides Function CheckedCommand(ByVal strActionName As String) As Boolean

        Select Case strActionName

            Case "AnalyticsCardIndex"

                Return AMAState.CurrentSection = "AnalyticsCardIndex"

            Case "AnalyticsRequestHistoryWEB"

                Return AMAState.CurrentSection = "AnalyticsRequestHistoryWEB"

            Case "AnalyticsProfile"

                Return AMAState.CurrentSection = "AnalyticsProfile"

            Case Else
                Return MyBase.CheckedCommand(strActionName)

        End Select
    End Function

    ''' <summary>
    ''' Запоминаем последнего зарегистрированного пользователя
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub CheckLastUser()
        If Settings.VerifyingAccessLink("") = True Then
            Settings.Instance.ALastUserEmail = AnalyticsAPI.Instance.GetCurrentEmail()
            ActionSimple.Visibility = Not String.IsNullOrEmpty(Settings.Instance.ALastUserEmail)
            MenuDialogHelpers.ToggleNavigationPanel(AMAState)
        End If
    End Sub

    ''' <summary>
    ''' Reverse of CheckLastUser: clears the remembered e-mail, hides ActionSimple and refreshes the
    ''' navigation panel.
    ''' </summary>
    Public Sub OnLogout(sender As Object, e As EventArgs)
        log.InfoFormat("OnLogout. Пользователь {0} вышел", Settings.Instance.ALastUserEmail)
        Settings.Instance.ALastUserEmail = String.Empty
        ActionSimple.Visibility = False
        MenuDialogHelpers.ToggleNavigationPanel(AMAState)
    End Sub

#Region "События"

    ''' <summary>
    ''' Any error reported by the analytics API replaces the browser content with the disconnected
    ''' page.
    ''' </summary>
    Public Sub OnApiError(ByVal sender As BaseAPI, ByVal e As APIEventArgs)
        Browser.BrowserInstance.ShowDisconnectedHtml()
    End Sub


    ''' <summary>
    ''' По событию DocumentCompleted текущего класса
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub DocumentCompletedHandler(ByVal sender As Object, ByVal e As WebBrowserDocumentCompletedEventArgs)

        Dim element = DirectCast(Browser.BrowserInstance, WebBrowser).Document.GetElementById("not-print")

        If element IsNot Nothing Then
            element.Style = "display: block;"
        End If

        Dim censorElement = DirectCast(Browser.BrowserInstance, WebBrowser).Document.GetElementById("pau-save-document")
        If censorElement IsNot Nothing Then
            ' Removing before adding keeps exactly one subscription when the same document raises
            ' DocumentCompleted more than once, and also when RefreshWebBrowser calls this handler
            ' directly.
            RemoveHandler censorElement.Click, AddressOf censorElementClick
            AddHandler censorElement.Click, AddressOf censorElementClick
        End If
    End Sub

    ''' <summary>
    ''' Saves the inner HTML of the "pau-openreq-wrapper" element, after AnalyticsFM.PrepareHtml, to
    ''' a file the user picks, starting in the analytics cache folder. The third argument of
    ''' WriteAllText is True, so choosing an existing file appends to it instead of overwriting it.
    ''' </summary>
    Private Sub censorElementClick(ByVal Sender As Object, ByVal e As HtmlElementEventArgs)
        Dim Docs = DirectCast(Browser.BrowserInstance, WebBrowser).Document.GetElementById("pau-openreq-wrapper")
        If Docs IsNot Nothing Then
            Dim HtmlText = AnalyticsFM.PrepareHtml(Docs.InnerHtml)
            Dim sfd = New SaveFileDialog
            sfd.FileName = "Бизнес-справка"
            sfd.Filter = "Веб-страница (*.html) | *.html"
            sfd.InitialDirectory = AnalyticsFM.CacheFolder
            If sfd.ShowDialog = DialogResult.OK Then
                My.Computer.FileSystem.WriteAllText(sfd.FileName, HtmlText, True)
            End If
        End If
    End Sub

    Private Sub IsPersonalPageHandler(ByVal sender As Object, ByVal e As EventArgs)
        CheckLastUser()
    End Sub


    ''' <summary>
    ''' Starts the file whose name is given in lastname, relative to the application's base
    ''' directory. Any launch failure is shown as a warning and logged instead of propagating.
    ''' </summary>
    Private Sub SearchInspectorHandler(ByVal firstname As String, ByVal lastname As String)
        Try
            Process.Start(Path.Combine((AppDomain.CurrentDomain.BaseDirectory), lastname))
        Catch ex As Exception
            Alert.Warning(Nothing, ex.Message)
            log.Error(ex)
        End Try
    End Sub

#End Region


    ''' <summary>
    ''' Создает view для раздела и регистриует его
    ''' </summary>
    ''' <param name="view"></param>
    ''' <remarks></remarks>
    Public Shared Sub CreateInstance(ByVal view As IView)

        ' The constructor has already set the shared property to the new object, so this
        ' assignment stores the same reference again.
        AnalyticsControllerInstance = New AnalyticsController(view)

    End Sub

    ''' <summary>
    ''' Обрабатываем определенную команду
    ''' </summary>
    ''' <param name="strCommand"></param>
    ''' <remarks></remarks>
    Public Overrides Sub DoCommand(ByVal strCommand As String)

        ' Commands that EnabledCommand rejects are ignored silently, before the cursor is changed.
        If EnabledCommand(strCommand) = False Then Return

        ' The wait cursor is restored in the Finally block, so it is reset even when a command
        ' throws and the error box is shown.
        GAppContext.Instance.MainForm.Cursor = Cursors.WaitCursor

        Try

            Select Case strCommand

                Case "ServiceInstruction"
                    Process.Start(InstructionUrlHelper.GetUrl(InstructionUrlIds.Analytics))

                Case "Refresh"
                    MyBase.DoCommand("Refresh")
                    'проверяем по урлу - если открыт LOGIN - обновлять страничку
                    If DirectCast(Browser.BrowserInstance, WebBrowser).Url.ToString.IndexOf("/user/login/", StringComparison.OrdinalIgnoreCase) >= 0 Then
                        Browser.BrowserInstance.Navigate(DirectCast(Browser.BrowserInstance, WebBrowser).Url)
                    Else
                        CheckRegistrationState()
                    End If

                Case "RefreshWebBrowser"
                    RefreshWebBrowser()

                Case "SendRegistrationData"
                    SendRegistrationData()

                Case "DClick", "BEnter"
                    OpenRequestResult(AMAState.CurrentRow)

                Case Else

                    ' Reflection over the public static fields of AMASectionCommands. If
                    ' strCommand equals one of their values and differs from the section recorded
                    ' in Settings, ActionSimple is shown before the base class switches section.
                    ' Switching to the section that is already recorded leaves the visibility
                    ' unchanged.
                    Dim commandIds = GetType(AMASectionCommands).GetFields(BindingFlags.Static Or BindingFlags.Public)
                    For Each field In commandIds
                        If field.GetValue(Nothing).ToString() = strCommand AndAlso strCommand <> Settings.Instance.ASection Then
                            ActionSimple.Visibility = True
                            Exit For
                        End If
                    Next
                    MyBase.DoCommand(strCommand)
            End Select

        Catch ex As Exception
            'Делаем фикс, чтобы если ексепшен выводить сообщение и останавливаться
            Alert.ShowErrorBox(ex, Nothing)
        Finally
            GAppContext.Instance.MainForm.Cursor = Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' Проверяем текущий адрес в браузере и выполняем в зависимомти от этого действия
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub CheckRegistrationState()
        If DirectCast(Browser.BrowserInstance, WebBrowser).Url Is Nothing Then Return
        If DirectCast(Browser.BrowserInstance, WebBrowser).Url.ToString.IndexOf("/user/registration/", StringComparison.OrdinalIgnoreCase) >= 0 Then
            UpdateContactDataFromManager()
        ElseIf DirectCast(Browser.BrowserInstance, WebBrowser).Url.ToString = String.Concat(APIStorageLinks.LinkUrl, "/") Then
            ' Goes through DoCommand rather than calling SendRegistrationData directly, so the
            ' EnabledCommand gate and cursor handling also apply.
            DoCommand("SendRegistrationData")
            Browser.BrowserInstance.Navigate(APIStorageLinks.LinkUrl)
        End If
    End Sub

    ''' <summary>
    ''' отображаем списки эксслер или аналитики
    ''' </summary>
    ''' <param name="control"></param>
    ''' <remarks></remarks>
    Private Sub ShowList(ByVal control As Control)
        AMAState.MainForm.pnlRightBottom.Controls(0).Hide()
        AMAState.MainForm.pnlRightBottom.Controls.Add(control)
    End Sub

    ''' <summary>
    ''' Every preview is docked to fill the panel and registered for disposal with the controller.
    ''' </summary>
    Private Function CreatePreviewControl(ByVal url As String) As RequestBrowser
        Dim viewPreview As New RequestBrowser(url)
        viewPreview.Dock = DockStyle.Fill
        _disposables.Add(viewPreview)
        Return viewPreview
    End Function

    ''' <summary>
    ''' Returns False for a Nothing row; otherwise it checks the cache file under the folder chosen
    ''' by the row's access and user e-mail.
    ''' </summary>
    Public Function CacheFileExists(ByVal query As AnalyticsQueryDS.AnalyticsQueryRow) As Boolean
        If (query IsNot Nothing) Then
            Dim path = IO.Path.Combine(AnalyticsFM.GetCacheFolder(query.access, query.user_email), query.cache_file)
            Return File.Exists(path)
        End If
        Return False
    End Function

    ''' <summary>
    ''' Выполняем запрос на получение результата запроса. Если к этому моменты кэш файл уже присутствует то и обращаться в Интернет не будем.
    ''' </summary>
    Public Sub OpenRequestResult(ByVal item As DataRow)


        Dim AnalyticsRow = DirectCast(item, AnalyticsQueryDS.AnalyticsQueryRow)

        If AnalyticsRow.status = 2 Then
            Alert.Warning(Nothing, "Запрос ещё не готов!")
            Return
        ElseIf AnalyticsRow.status = 3 Then
            Alert.Warning(Nothing, "Не найдено!")
            Return
        End If

        Dim refHtml = CodeAndDescriptionAttribute.GetDescriptionByCode(AnalyticsRow.type, GetType(TypeRequest))

        Dim cacheFile = String.Empty

        ' A row with no cache_file leaves cacheFile empty, and File.Exists returns False for an
        ' empty path, so such a row is treated as not cached.
        If Not AnalyticsRow.Iscache_fileNull Then
            cacheFile = Path.Combine(AnalyticsFM.GetCacheFolder(AnalyticsRow.access, AnalyticsRow.user_email), AnalyticsRow.cache_file)
        End If

        If Settings.VerifyingAccessLink("") = False AndAlso File.Exists(cacheFile) = False Then
            Alert.Warning(Nothing, "Нет соединения с сервером")
            Return
        End If

        ' And does not short-circuit, so CheckAuth is called even when the cache file exists.
        If AnalyticsAPI.Instance.CheckAuth() = False And File.Exists(cacheFile) = False Then
            Alert.Warning(Nothing, "Чтобы открыть документ вы должны авторизироваться")
            Return
        End If

        ' The preview starts with an empty URL and a visible progress bar; the URL is assigned in
        ' ProgressChanged once the file is known.
        Dim previewView = CreatePreviewControl(String.Empty)

        AddHandler previewView.RequestHasBeenSent, AddressOf PreviewView_RequestHasBeenSent
        AddHandler previewView.OpenDocument, AddressOf PreviewView_OpenDocument
        ShowList(previewView)
        previewView.SetProgressVisible(True)
        previewView.CenterProgressBar()

        Dim bw = New BackgroundWorker()
        ' Must be True before ReportProgress is called in DoWork, otherwise BackgroundWorker
        ' throws InvalidOperationException.
        bw.WorkerReportsProgress = True

        ' Runs off the UI thread. It fetches the result text for the row's code and type with the
        ' current user id, writes it to the cache through AnalyticsFM.SaveRequestResult, and
        ' stores the completion time and file name back into the database row. The captured
        ' cacheFile variable is overwritten here and read by the ProgressChanged handler.
        AddHandler bw.DoWork, Sub(sender As Object, args As DoWorkEventArgs)

                                  If Not File.Exists(cacheFile) Then
                                      Try
                                          Dim currentId = AnalyticsAPI.Instance.GetCurrentId
                                          Dim request As SimpleRequest(Of OBVEVO.Analytics.Serialization.Message) = AnalyticsAPI.Instance.GetRequestResult(AnalyticsRow.code.ToString, currentId, AnalyticsRow.type, "text")

                                          Dim BO As New AnalyticsQueryBO
                                          ' The row is reloaded by id so that the update is
                                          ' applied to a fresh dataset rather than to the grid's
                                          ' row.
                                          Dim DS As AnalyticsQueryDS = AnalyticsQueryBO.GetById(AnalyticsRow.analytics_query_id)
                                          Dim now = DateTime.Now
                                          Dim name As String = String.Empty
                                          If Not AnalyticsRow.IsnameNull Then
                                              name = AnalyticsRow.name
                                          End If
                                          ' Names are cut to their first 100 characters before
                                          ' saving; a 130-character name keeps characters 0 to 99.
                                          If name.Length > 100 Then
                                              name = name.Substring(0, 100)
                                          End If
                                          Dim userEmail As String = String.Empty
                                          If Not AnalyticsRow.Isuser_emailNull Then
                                              userEmail = AnalyticsRow.user_email
                                          End If

                                          Dim code As String = String.Empty
                                          If Not AnalyticsRow.IscodeNull Then
                                              code = AnalyticsRow.code.ToString
                                          End If
                                          Dim access As Integer = AnalyticsRow.access
                                          DS.AnalyticsQuery(0).date_complete = now
                                          DS.AnalyticsQuery(0).cache_file = AnalyticsFM.SaveRequestResult(name, access, refHtml, Browser.HtmlDecode(request.Data.message), userEmail, code, AnalyticsRow.type, now.ToString)
                                          ' The path is rebuilt from the stored row's access,
                                          ' e-mail and new cache_file, so the viewer opens the
                                          ' same file that SaveRequestResult wrote.
                                          cacheFile = IO.Path.Combine(AnalyticsFM.GetCacheFolder(DS.AnalyticsQuery(0).access, DS.AnalyticsQuery(0).user_email), DS.AnalyticsQuery(0).cache_file)
                                          BO.Update(DS, Nothing)

                                          ' The UserState carries success; progress value 0 is not
                                          ' used by the handler.
                                          bw.ReportProgress(0, True)
                                      Catch
                                          bw.ReportProgress(0, False)
                                      End Try
                                  Else
                                      bw.ReportProgress(0, True)
                                  End If
                              End Sub

        ' Raised on the thread that started the worker. False stops the preview browser and shows
        ' the reconnect page; True points the preview at the cache file and loads it.
        AddHandler bw.ProgressChanged, Sub(o As Object, e As ProgressChangedEventArgs)
                                           If Not Convert.ToBoolean(e.UserState) Then
                                               DirectCast(previewView.Browser, WebBrowser).Stop()
                                               previewView.Browser.SetEventHtmlErrorReconnect()
                                           Else
                                               log.InfoFormat("DoShowResultRequest. Открываем результат запроса. URL = {0}", cacheFile)
                                               previewView.URL = cacheFile
                                               previewView.LoadData()
                                           End If
                                       End Sub

        bw.RunWorkerAsync()
    End Sub

    ''' <summary>
    ''' Открывает результат запроса в Word
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <remarks></remarks>
    Private Sub PreviewView_OpenDocument(ByVal sender As Object)
        Try
            Dim view = DirectCast(sender, RequestBrowser)
            view.ProgressBar.Location = New Point(CInt(view.Width / 2 - view.ProgressBar.Image.Width / 2), CInt(view.Height / 2 - view.ProgressBar.Image.Height / 2))
            view.SetProgressVisible(True)
            Dim wrapper = DirectCast(view.Browser, WebBrowser).Document.GetElementById("pau-openreq-wrapper")
            Dim row = DirectCast(AMAState.CurrentRow, AnalyticsQueryDS.AnalyticsQueryRow)
            ' The file name is "<type description> (<row name>)", with invalid path characters
            ' replaced by spaces and both parts trimmed. The row comes from AMAState.CurrentRow,
            ' not from the preview itself.
            Dim fileName = String.Format("{0} ({1})", PathHelper2.ReplaceInvalidChars(CodeAndDescriptionAttribute.GetDescriptionByCode(row.type, GetType(TypeRequest)), " "c).Trim(), PathHelper2.ReplaceInvalidChars(row.name, " "c).Trim())
            Dim filePath = Path.Combine(Path.GetTempPath(), String.Format("{0}.html", fileName))
            ' Finds a free name by numbering: if "X.html" exists it tries "X_1.html". If that
            ' exists, the regex captures "_1.html", so the next try is "X_2.html", and so on until
            ' no file exists.
            While File.Exists(filePath)
                Dim match = Regex.Match(filePath, "_(\d+).html$")
                If match.Success Then
                    Dim number = Convert.ToInt32(match.Value.Replace("_", String.Empty).Replace(".html", String.Empty))
                    filePath = filePath.Replace(match.Value, String.Format("_{0}.html", number + 1))
                Else
                    filePath = filePath.Replace(".html", "_1.html")
                End If
            End While
            Dim worker = New BackgroundWorker()
            AddHandler worker.DoWork, Sub(o As Object, args As DoWorkEventArgs)
                                          ' The fragment is wrapped in html tags and written as
                                          ' UTF-8, replacing any file with the same name.
                                          Using writer As New StreamWriter(filePath, False, Encoding.UTF8)
                                              writer.Write("<html>")
                                              writer.Write(wrapper.InnerHtml)
                                              writer.Write("</html>")
                                          End Using
                                          Dim wordFile = ComBO.HtmlToWord(filePath, False, False)
                                          view.SetProgressVisible(False)
                                          ComBO.OpenWordDocument(wordFile, False, False, False, False, False, "")
                                      End Sub
            worker.RunWorkerAsync()
        Catch ex As Exception
            Alert.Warning(Nothing, "Не удалось открыть документ")
            log.Error(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Opens a preview of a company. Without ShowLinkCard, only the request-history section gets
    ''' the request page base URL, to which inn is appended, or ogrn when inn is empty, provided a
    ''' record is given. With ShowLinkCard, the card-index link is built from the HTML-escaped inn,
    ''' full name, director and full address, so SelectedRecord must not be Nothing.
    ''' </summary>
    Public Sub ShowContactCard(
        ByVal SelectedRecord As ContactDS.ContactRow,
        ByVal ShowLinkCard As Boolean)

        Dim CodingLinkToBusinessReference As String = String.Empty

        If ShowLinkCard = False Then
            Select Case AMAState.CurrentSection
                Case "AnalyticsRequestHistoryWEB"
                    CodingLinkToBusinessReference = APIStorageLinks.ServerAddressPlusCustomPath("/request/?request_ac=1")
            End Select
            If SelectedRecord IsNot Nothing Then
                If (Not String.IsNullOrEmpty(SelectedRecord.inn)) Then
                    CodingLinkToBusinessReference &= "&inn=" + SelectedRecord.inn
                Else
                    CodingLinkToBusinessReference &= "&ogrn=" + SelectedRecord.ogrn
                End If
            End If
        Else
            CodingLinkToBusinessReference = APIStorageLinks.GetLinkToLinkCardIndex(Browser.GetInHtmlSpecial(SelectedRecord.inn), Browser.GetInHtmlSpecial(SelectedRecord.ContactFullName), Browser.GetInHtmlSpecial(SelectedRecord.director), Browser.GetInHtmlSpecial(StringUtils.Address(SelectedRecord.post_index, SelectedRecord.region1, SelectedRecord.city, SelectedRecord.a_address, StringUtils.AddressForm.Full)))
        End If

        Dim previewView = CreatePreviewControl(CodingLinkToBusinessReference)

        ' Unlike OpenRequestResult, the URL is known up front, so loading starts immediately and
        ' no OpenDocument handler is attached.
        previewView.LoadData()
        AddHandler previewView.RequestHasBeenSent, AddressOf PreviewView_RequestHasBeenSent
        ShowList(previewView)
    End Sub


    ''' <summary>
    ''' Обработчик. При отправке запроса на показ анализ возвращаем в дерево
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="arg"></param>
    ''' <remarks></remarks>
    Private Sub PreviewView_RequestHasBeenSent(ByVal sender As Object, ByVal arg As Integer)
        Global.CreditorClaims.TaskScheduler.Instance.TaskCheckQueries.RunNow()

        Dim view = CType(sender, RequestBrowser)
        AMAState.MainForm.pnlRightBottom.Controls.Remove(view)
        AMAState.MainForm.pnlRightBottom.Controls(0).Show()
        AMAState.MainForm.Refresh()
        view.Dispose()
    End Sub

    ''' <summary>
    ''' Обновляет страницу
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub RefreshWebBrowser()
        Dim view = TryCast(AMAState.ContentView, AnalyticsBrowserPage)
        If view IsNot Nothing Then
            DirectCast(view.Browser, WebBrowser).Refresh()
        End If
        DocumentCompletedHandler(Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' Выгрузка списка запросов в отчет
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub ExportToExcel()
        Dim grid As New Xceed.Grid.GridControl()
        For Each column As Xceed.Grid.Column In AMAState.GridContentView.ContentViewGrid.Grid.Columns
            Dim newColumn As New Xceed.Grid.Column(column.FieldName, GetType(String))
            If column.FieldName <> "image_status" Then
                newColumn.Title = column.Title
                grid.Columns.Add(newColumn)
            End If
        Next
        For Each sourceRow As Xceed.Grid.DataRow In AMAState.GridContentView.ContentViewGrid.Grid.DataRows
            Dim targetRow As Xceed.Grid.DataRow = grid.DataRows.AddNew()
            ' index tracks target columns separately from i because skipping image_status shifts
            ' positions. Source cells [image_status, status, name] fill target cells 0 and 1 with
            ' the status description and the name.
            Dim index As Integer = 0
            For i As Integer = 0 To sourceRow.Cells.Count - 1
                If sourceRow.Cells(i).FieldName <> "image_status" Then
                    If sourceRow.Cells(i).FieldName = "status" Then
                        ' Status and type codes are exported as their descriptions from the
                        ' StatusRequest and TypeRequest enums rather than as raw codes.
                        targetRow.Cells(index).Value = CodeAndDescriptionAttribute.GetDescriptionByCode(sourceRow.Cells(i).Value.ToString(), GetType(StatusRequest))
                    ElseIf sourceRow.Cells(i).FieldName = "type" Then
                        targetRow.Cells(index).Value = CodeAndDescriptionAttribute.GetDescriptionByCode(sourceRow.Cells(i).Value.ToString(), GetType(TypeRequest))
                    Else
                        targetRow.Cells(index).Value = sourceRow.Cells(i).Value.ToString()
                    End If
                    index += 1
                End If
            Next
        Next
        MenuDialogHelpers.ExportGridReport(grid, False)
    End Sub

    ''' <summary>
    ''' показываем сообщение о регистрации и кнопку перехода в личный кабинет
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub SendRegistrationData()
        AddHandler DirectCast(Browser.BrowserInstance, WebBrowser).DocumentCompleted, AddressOf DocumentCompletedHandlerLinkCard
    End Sub


    ''' <summary>
    ''' отображаем карточку компании в аналитики
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub DocumentCompletedHandlerLinkCard(ByVal sender As Object, ByVal e As WebBrowserDocumentCompletedEventArgs)
        AuthorizationHandlerCheckReady(Nothing, Nothing)
        RemoveHandler DirectCast(Browser.BrowserInstance, WebBrowser).DocumentCompleted, AddressOf DocumentCompletedHandlerLinkCard
    End Sub

    ''' <summary>
    ''' Also subscribed directly to the main-page and registration-page events. Each link with id
    ''' "pau-action-autoinput" gets a Click handler that reloads the registration form from the
    ''' manager record. If several such links exist, the field keeps the last one.
    ''' </summary>
    Private Sub AuthorizationHandlerCheckReady(ByVal sender As Object, ByVal e As EventArgs)
        Dim linkAutoinput As HtmlElementCollection = DirectCast(Browser.BrowserInstance, WebBrowser).Document.Links()
        Dim collLinksFind As New List(Of HtmlElement)
        Dim collLinksAll As New List(Of String)
        For Each link As HtmlElement In linkAutoinput
            If link.Id = "pau-action-autoinput" Then
                collLinksFind.Add(link)
            End If
            If link.Id IsNot Nothing Then
                collLinksAll.Add(link.Id.ToString)
            End If
        Next

        For Each link As HtmlElement In DirectCast(Browser.BrowserInstance, WebBrowser).Document.Links()
            If link.Id = "pau-action-autoinput" Then
                current_link_authorization = link
                AddHandler link.Click, AddressOf linkAuthorization_click_fromLinkCard
            End If
        Next
    End Sub


    Private Sub IsUserLoginPageHandler(ByVal sender As Object, ByVal e As EventArgs)
        ' Each time the login page is detected, its form fields are filled from the current
        ' manager.
        btnAnalyticsAut_click()
    End Sub

    ''' <summary>
    ''' Событие: автоматически заполняет поля авторизации
    ''' </summary>
    Private Sub btnAnalyticsAut_click()

        Dim ds As ManagerDS = ManagerBO.GetById(Global.CreditorClaims.WorkspaceState.CurrentManagerId)
        If ds.Manager.Count > 0 Then
            Dim managerRow As ManagerDS.ManagerRow = ds.Manager(0)
            'email заполняется из Содержания менеджера этим уже занимается модуль аналитики

            Dim login_analytics As HtmlElement = DirectCast(Browser.BrowserInstance, WebBrowser).Document.GetElementById("LoginForm_email")
            Dim pass_analytics As HtmlElement = DirectCast(Browser.BrowserInstance, WebBrowser).Document.GetElementById("LoginForm_pass")

            If managerRow.Isanalitics_pswdNull = True OrElse String.IsNullOrEmpty(managerRow.analitics_pswd) Then
                login_analytics.SetAttribute("value", String.Empty)
            Else
                login_analytics.SetAttribute("value", managerRow.analitics_login)
            End If

            If managerRow.Isanalitics_pswdNull = True OrElse String.IsNullOrEmpty(managerRow.analitics_pswd) Then
                pass_analytics.SetAttribute("value", String.Empty)
            Else
                pass_analytics.SetAttribute("value", Util.DecriptString(managerRow.analitics_pswd))
            End If

        End If

    End Sub

    ''' <summary>
    ''' ссылка авторизации в аналитики из личного кабинета
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub linkAuthorization_click_fromLinkCard(ByVal sender As Object, ByVal e As HtmlElementEventArgs)
        UpdateContactDataFromManager()
    End Sub

    '''<summary>
    ''' метод ссылки авторизации в аналитики из личного кабинета
    ''' </summary>
    Private Sub UpdateContactDataFromManager()

        Dim ds As ManagerDS = ManagerBO.GetById(Global.CreditorClaims.WorkspaceState.CurrentManagerId)
        If ds.Manager.Count > 0 Then
            Dim managerRow As ManagerDS.ManagerRow = ds.Manager(0)

            'так же формирование логина при регистрации
            Dim Email = If(managerRow.IsemailNull, String.Empty, managerRow.email)
            Dim Phone = If(managerRow.IscelphoneNull, String.Empty, managerRow.celphone)
            Dim lastname = If(managerRow.IslastnameNull, String.Empty, managerRow.lastname)
            Dim firstname = If(managerRow.IsfirstnameNull, String.Empty, managerRow.firstname)
            Dim middlename = If(managerRow.IsmiddlenameNull, String.Empty, managerRow.middlename)
            Dim ShowRegistrationFormURL = APIStorageLinks.ServerAddressPlusCustomPath(
               String.Format("/user/registration/?USER_NAME={0}&USER_EMAIL={1}&USER_PHONE={2}",
               Browser.GetInHtmlSpecial(lastname) + " " + Browser.GetInHtmlSpecial(firstname) + " " + Browser.GetInHtmlSpecial(middlename) + " ",
                Email,
                Phone))

            ' The link handler is detached before navigating, so the old page's link no longer
            ' triggers this method; the new page's link is hooked again by
            ' AuthorizationHandlerCheckReady.
            RemoveHandler current_link_authorization.Click, AddressOf linkAuthorization_click_fromLinkCard
            Browser.BrowserInstance.Navigate(ShowRegistrationFormURL)


        End If
    End Sub


End Class
End Namespace
