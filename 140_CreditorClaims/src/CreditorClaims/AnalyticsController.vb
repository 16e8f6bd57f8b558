' Drives the analytics section of the main form. It hooks events of the shared embedded browser
' and the analytics API, fills the login and registration pages with the current manager's data,
' and opens analytics query results in the right-bottom panel. Only one controller is kept through
' the shared AnalyticsControllerInstance: building a new one disposes the previous one, which
' unhooks its handlers and disposes the request views it created. Opening a query puts a
' RequestBrowser over the panel's first control and loads a cached result file, fetching and
' caching the result on a BackgroundWorker when no file exists yet. Each view is removed again
' when it raises RequestHasBeenSent.
Imports System.ComponentModel
Imports System.Text
Imports System.Text.RegularExpressions
Imports Interop.Instruction
Imports OBVEVO.Analytics
Imports OBVEVO.Analytics.API
Imports OBVEVO.Analytics.Forms
Imports OBVEVO.Common
Imports OBVEVO.Common.CS.DataMap
Imports OBVEVO.Data
Imports OBVEVO.Data.BO
Imports OBVEVO.Reports.BO
Imports OBVEVO.UIBase

Namespace CreditorClaims
Public Class AnalyticsController
    Inherits GridViewBase
    Implements IDisposable

    ''' <summary>
    ''' One log4net logger for the whole class; HandleLogout, DoNavigate, the query workers and the
    ''' document export write to it.
    ''' </summary>
    Private ReadOnly _logger As log4net.ILog = log4net.LogManager.GetLogger(GetType(AnalyticsController))
    ''' <summary>
    ''' Every RequestBrowser made by CreateAnalyticsView is added here, so Dispose can dispose all
    ''' views this controller created.
    ''' </summary>
    Private _controls As New List(Of IDisposable)
    ''' <summary>
    ''' Holds the last "pau-action-autoinput" link that SetDataAnalytics wired to a click handler,
    ''' so RegistrationInEFRSB can detach that handler before it navigates away.
    ''' </summary>
    Private RemEvent As HtmlElement = Nothing

    ''' <summary>
    ''' A new one-element array is built on each read; RefreshAction carries the "RefreshWebBrowser"
    ''' command id that DoCommand handles.
    ''' </summary>
    Public Overrides ReadOnly Property PopupActions As OBVEVO.UIBase.Action()
        Get
            Return New OBVEVO.UIBase.Action() {BrowserActions.RefreshAction}
        End Get
    End Property

    Public Overrides ReadOnly Property PrintActions As OBVEVO.UIBase.Action()
        Get
            Return New OBVEVO.UIBase.Action() {ActionDefinitions.GridReportWordAction}
        End Get
    End Property

    ''' <summary>
    ''' Detaches every handler the constructor attached, then disposes the views collected in
    ''' _controls. The constructor calls this on the previous instance, so at that moment the shared
    ''' instance and Me are the same object.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        RemoveHandler Browser.BrowserInstance.IsPersonalPage, AddressOf AnalyticsControllerInstance.BrowserInstance_IsPersonalPage
        RemoveHandler Browser.BrowserInstance.DocumentCompleted, AddressOf AnalyticsControllerInstance.DocumentCompleted
        RemoveHandler Browser.BrowserInstance.IsMainPage, AddressOf SetDataAnalytics
        RemoveHandler Browser.BrowserInstance.IsUserRegistrationPage, AddressOf SetDataAnalytics
        RemoveHandler Browser.BrowserInstance.IsUserLoginPage, AddressOf BrowserInstance_IsUserLoginPage
        RemoveHandler AnalyticsAPI.Instance.OnError, AddressOf HandleApiError
        RemoveHandler Browser.BrowserInstance.OnLogout, AddressOf HandleLogout
        For Each item As IDisposable In AnalyticsControllerInstance._controls
            item.Dispose()
        Next
    End Sub

    ''' <summary>
    ''' Replaces any earlier controller before subscribing, so the shared browser and API events do
    ''' not end up with handlers from two controllers at once.
    ''' </summary>
    Public Sub New(view As IView)
        MyBase.New(view)
        If AnalyticsControllerInstance IsNot Nothing Then
            AnalyticsControllerInstance.Dispose()
        End If
        AnalyticsControllerInstance = Me
        AddHandler Browser.BrowserInstance.IsPersonalPage, AddressOf BrowserInstance_IsPersonalPage
        AddHandler Browser.BrowserInstance.DocumentCompleted, AddressOf DocumentCompleted
        AddHandler Browser.BrowserInstance.IsMainPage, AddressOf SetDataAnalytics
        AddHandler Browser.BrowserInstance.IsUserRegistrationPage, AddressOf SetDataAnalytics
        AddHandler Browser.BrowserInstance.IsUserLoginPage, AddressOf BrowserInstance_IsUserLoginPage
        AddHandler AnalyticsAPI.Instance.OnError, AddressOf HandleApiError
        AddHandler Browser.BrowserInstance.OnLogout, AddressOf HandleLogout
        ' Sets the saved e-mail and the ActionSimple visibility at once, without waiting for a
        ' personal page event.
        VerifyingPersonalSubdomain()
    End Sub

    ''' <summary>
    ''' Runs only when Settings.VerifyingAccessLink returns True. It stores the API's current e-mail
    ''' and shows ActionSimple only when that e-mail is non-empty, then refreshes navigation so the
    ''' menu shows the change.
    ''' </summary>
    Private Sub VerifyingPersonalSubdomain()
        If OBVEVO.Common.Settings.VerifyingAccessLink("") Then
            OBVEVO.Common.Settings.Instance.ALastUserEmail = AnalyticsAPI.Instance.GetCurrentEmail()
            OBVEVO.UI.ActionSimple.Visibility = Not String.IsNullOrEmpty(OBVEVO.Common.Settings.Instance.ALastUserEmail)
            UiCommandHelper.RefreshFormNavigation(Me.AMAState)
        End If
    End Sub

    ''' <summary>
    ''' Reverses VerifyingPersonalSubdomain: the e-mail is logged before it is cleared, then
    ''' ActionSimple is hidden and navigation refreshed.
    ''' </summary>
    Public Sub HandleLogout(sender As Object, e As EventArgs)
        _logger.InfoFormat("OnLogout. Пользователь {0} вышел", OBVEVO.Common.Settings.Instance.ALastUserEmail)
        OBVEVO.Common.Settings.Instance.ALastUserEmail = String.Empty
        OBVEVO.UI.ActionSimple.Visibility = False
        UiCommandHelper.RefreshFormNavigation(Me.AMAState)
    End Sub

    ''' <summary>
    ''' Any API error, whatever its arguments, replaces the browser content with the disconnected
    ''' page.
    ''' </summary>
    Public Sub HandleApiError(caller As BaseAPI, args As APIEventArgs)
        Browser.BrowserInstance.ShowDisconnectedHtml()
    End Sub

    ''' <summary>
    ''' Runs after each page load, and RefreshWebBrowser also calls it with both arguments Nothing;
    ''' neither argument is read. It shows the "not-print" block and wires the save control on the
    ''' new page.
    ''' </summary>
    Private Sub DocumentCompleted(sender As Object, e As WebBrowserDocumentCompletedEventArgs)
        Dim Act As HtmlElement = Browser.BrowserInstance.Document.GetElementById("not-print")
        If Act IsNot Nothing Then
            Act.Style = "display: block;"
        End If
        Dim blockPrint As HtmlElement = Browser.BrowserInstance.Document.GetElementById("pau-save-document")
        If blockPrint IsNot Nothing Then
            ' Removing before adding keeps a single click handler when the same element reports
            ' completion more than once.
            RemoveHandler blockPrint.Click, AddressOf BlockPrintClick
            AddHandler blockPrint.Click, AddressOf BlockPrintClick
        End If
    End Sub

    ''' <summary>
    ''' Saves the inner HTML of the "pau-openreq-wrapper" block, after AnalyticsFM.PrepareHtml, as
    ''' an .html file chosen by the user. Nothing happens when that block is absent or the dialog is
    ''' cancelled.
    ''' </summary>
    Private Sub BlockPrintClick(sender As Object, e As HtmlElementEventArgs)
        Dim divPrint As HtmlElement = Browser.BrowserInstance.Document.GetElementById("pau-openreq-wrapper")
        If divPrint IsNot Nothing Then
            Dim html As String = AnalyticsFM.PrepareHtml(divPrint.InnerHtml)
            Dim dlg As New SaveFileDialog
            With dlg
                .FileName = "Бизнес-справка"
                .Filter = "Веб-страница (*.html) | *.html"
                .InitialDirectory = AnalyticsFM.CacheFolder
                If .ShowDialog() = DialogResult.OK Then
                    ' Append is False, so an existing file at the chosen path is overwritten.
                    My.Computer.FileSystem.WriteAllText(.FileName, html, False)
                End If
            End With
        End If
    End Sub

    Private Sub BrowserInstance_IsPersonalPage(sender As Object, e As EventArgs)
        VerifyingPersonalSubdomain()
    End Sub

    ''' <summary>
    ''' Starts the file named by the second argument, resolved against the application base
    ''' directory; a failure is shown as a warning and logged rather than thrown.
    ''' </summary>
    Private Sub DoNavigate(ueEfrsbSetting As String, eventArgsUeEfrsb As String)
        Try
            System.Diagnostics.Process.Start(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, eventArgsUeEfrsb))
        Catch ex As Exception
            Alert.Warning(Nothing, ex.Message)
            _logger.[Error](ex)
        End Try
    End Sub

    ''' <summary>
    ''' The constructor already stores itself as the shared instance; this assignment stores the
    ''' same object again.
    ''' </summary>
    Public Shared Sub CreateInstance(view As IView)
        AnalyticsControllerInstance = New AnalyticsController(view)
    End Sub

    ''' <summary>
    ''' Commands disabled by EnabledCommand are ignored. The wait cursor is reset in Finally, and
    ''' any exception from a command is shown in an error box instead of propagating.
    ''' </summary>
    Public Overrides Sub DoCommand(check As String)
        If Not EnabledCommand(check) Then
            Return
        End If
        GAppContext.Instance.MainForm.Cursor = Cursors.WaitCursor
        Try
            Select Case check
                Case "ServiceInstruction"
                    Dim helpUrl As String = InstructionUrlHelper.GetUrl(InstructionUrlIds.AnalyticsHelp)
                    Process.Start(helpUrl)
                Case "Refresh"
                    MyBase.DoCommand("Refresh")
                    ' On a login page, Refresh reloads the same URL; on any other page it checks
                    ' for the registration page or the bare root address.
                    If Browser.BrowserInstance.Url.ToString().IndexOf("/user/login/", StringComparison.OrdinalIgnoreCase) >= 0 Then
                        Browser.BrowserInstance.Navigate(Browser.BrowserInstance.Url)
                    Else
                        BrowserInstance_IsUserLoggedIn()
                    End If
                Case "RefreshWebBrowser"
                    RefreshWebBrowser()
                Case "SendRegistrationData"
                    SendRegistrationData()
                Case "DClick", "BEnter"
                    OpenAnalyticsQuery(AMAState.CurrentRow)
                Case Else
                    ' Scans the public static fields of AMASectionCommands. If check matches one
                    ' of their values and is not the current section, ActionSimple is made visible
                    ' before the base class handles the command.
                    For Each fieldInfo As Reflection.FieldInfo In GetType(AMASectionCommands).GetFields(Reflection.BindingFlags.Public Or Reflection.BindingFlags.Static)
                        If fieldInfo.GetValue(Nothing).ToString = check AndAlso check <> OBVEVO.Common.Settings.Instance.ASection Then
                            OBVEVO.UI.ActionSimple.Visibility = True
                            Exit For
                        End If
                    Next
                    MyBase.DoCommand(check)
            End Select
        Catch ex As Exception
            Alert.ShowErrorBox(ex)
        Finally
            GAppContext.Instance.MainForm.Cursor = Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' Does nothing when the browser has no URL. The root check is an exact string match on LinkUrl
    ''' plus "/", so any path or query after the slash skips it.
    ''' </summary>
    Private Sub BrowserInstance_IsUserLoggedIn()
        If Not Browser.BrowserInstance.Url Is Nothing Then
            If Browser.BrowserInstance.Url.ToString().IndexOf("/user/registration/", StringComparison.OrdinalIgnoreCase) >= 0 Then
                RegistrationInEFRSB()
            ElseIf Browser.BrowserInstance.Url.ToString() = APIStorageLinks.LinkUrl + "/" Then
                ' Attaches a one-shot DocumentCompleted handler before navigating, so
                ' SetDataAnalytics runs once the page at LinkUrl has loaded.
                DoCommand("SendRegistrationData")
                Browser.BrowserInstance.Navigate(APIStorageLinks.LinkUrl)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Hides the panel's first control and inserts the view at index 1, leaving that original
    ''' control at index 0 so View_RequestHasBeenSent can show it again.
    ''' </summary>
    Private Sub AddControls(uc As Control)
        AMAState.MainForm.pnlRightBottom.Controls(0).Hide()
        AMAState.MainForm.pnlRightBottom.Controls.Add(uc)
        AMAState.MainForm.pnlRightBottom.Controls.SetChildIndex(uc, 1)
    End Sub

    ''' <summary>
    ''' Docked to fill the panel; the view is tracked in _controls so it is disposed with the
    ''' controller.
    ''' </summary>
    Private Function CreateAnalyticsView(urlAnalytics As String) As RequestBrowser
        Dim queryView As New RequestBrowser(urlAnalytics)
        queryView.Dock = DockStyle.Fill
        _controls.Add(queryView)
        Return queryView
    End Function

    ''' <summary>
    ''' Returns False for a Nothing row; otherwise checks the cache folder picked by the row's
    ''' access and user e-mail, combined with its cache_file name.
    ''' </summary>
    Public Function HasCachedFile(query As AnalyticsQueryDS.AnalyticsQueryRow) As Boolean
        If query IsNot Nothing Then
            Return IO.File.Exists(IO.Path.Combine(AnalyticsFM.GetCacheFolder(query.access, query.user_email), query.cache_file))
        End If
        Return False
    End Function

    ''' <summary>
    ''' The row must be an AnalyticsQueryRow. Status 2 and status 3 stop with a warning, and so does
    ''' a missing cache file while the access link check fails or the API is not authenticated.
    ''' Otherwise a view with a progress bar is shown and a worker supplies the file to load.
    ''' </summary>
    Public Sub OpenAnalyticsQuery(selectedRow As DataRow)
        Dim queryRow As AnalyticsQueryDS.AnalyticsQueryRow = DirectCast(selectedRow, AnalyticsQueryDS.AnalyticsQueryRow)
        If queryRow.status = 2 Then
            Alert.Warning(Nothing, "Запрос ещё не готов!")
            Return
        ElseIf queryRow.status = 3 Then
            Alert.Warning(Nothing, "Не найдено!")
            Return
        End If

        Dim title As String = CodeAndDescriptionAttribute.GetDescriptionByCode(queryRow.type, GetType(TypeRequest))
        Dim cacheFile As String = String.Empty
        ' With a null cache_file the path stays empty, so the File.Exists checks below return
        ' False and the result is fetched.
        If Not queryRow.Iscache_fileNull Then _
            cacheFile = IO.Path.Combine(AnalyticsFM.GetCacheFolder(queryRow.access, queryRow.user_email), queryRow.cache_file)

        If Not OBVEVO.Common.Settings.VerifyingAccessLink("") AndAlso Not IO.File.Exists(cacheFile) Then
            Alert.Warning(Nothing, "Нет соединения с сервером")
            Return
        End If

        If Not AnalyticsAPI.Instance.CheckAuth() And Not IO.File.Exists(cacheFile) Then
            Alert.Warning(Nothing, "Чтобы открыть документ вы должны авторизироваться")
            Return
        End If
        Dim resultView As RequestBrowser = CreateAnalyticsView(String.Empty)
        AddHandler resultView.RequestHasBeenSent, AddressOf View_RequestHasBeenSent
        AddHandler resultView.OpenDocument, New NotifyHandler(AddressOf AnalyticsQueryView_OpenDocument)
        AddControls(resultView)
        resultView.SetProgressVisible(True)
        resultView.CenterProgressBar()

        ' DoWork runs off the UI thread and touches no controls; ProgressChanged, raised through
        ' ReportProgress, updates the view. cacheFile is shared by both lambdas, so the path set
        ' in DoWork is the one loaded afterwards.
        Dim worker As New BackgroundWorker()
        worker.WorkerReportsProgress = True

        AddHandler worker.DoWork,
            Sub(workSender As Object, workArgs As DoWorkEventArgs)
                If Not IO.File.Exists(cacheFile) Then
                    Try
                        Dim currentId As String = AnalyticsAPI.Instance.GetCurrentId()
                        ' Gets the result text for the row's code and type, using the id of the
                        ' current API user.
                        Dim result As OBVEVO.Analytics.Serialization.SimpleRequest(Of OBVEVO.Analytics.Serialization.Message) = AnalyticsAPI.Instance.GetRequestResult(queryRow.code.ToString(), currentId, queryRow.type, "text")
                        Dim queryBO As New AnalyticsQueryBO()
                        Dim queryDS As AnalyticsQueryDS = AnalyticsQueryBO.GetById(queryRow.analytics_query_id)
                        Dim completeDate As DateTime = DateTime.Now
                        Dim name As String = String.Empty
                        If Not queryRow.IsnameNull() Then
                            name = queryRow.name
                        End If
                        ' Only the first 100 characters of the name are passed on; for example, a
                        ' 130-character name keeps characters 0 to 99.
                        If name.Length > 100 Then
                            name = name.Substring(0, 100)
                        End If
                        Dim email As String = String.Empty
                        If Not queryRow.Isuser_emailNull() Then
                            email = queryRow.user_email
                        End If
                        Dim code As String = String.Empty
                        If Not queryRow.IscodeNull() Then
                            code = queryRow.code.ToString()
                        End If
                        Dim access As Integer = queryRow.access
                        queryDS.AnalyticsQuery(0).date_complete = completeDate
                        ' The decoded message is written to the cache by SaveRequestResult, and
                        ' the returned file name is stored on the first row of the reloaded
                        ' dataset together with the completion time.
                        queryDS.AnalyticsQuery(0).cache_file = AnalyticsFM.SaveRequestResult(name, access, title, Browser.HtmlDecode(result.data.message), email, code, queryRow.type, completeDate.ToString())
                        ' Rebuilt from the reloaded row's access and e-mail, so the path matches
                        ' the folder that HasCachedFile checks.
                        cacheFile = IO.Path.Combine(AnalyticsFM.GetCacheFolder(queryDS.AnalyticsQuery(0).access, queryDS.AnalyticsQuery(0).user_email), queryDS.AnalyticsQuery(0).cache_file)
                        queryBO.Update(queryDS, Nothing)
                        worker.ReportProgress(0, True)
                    Catch ex As Exception
                        worker.ReportProgress(0, False)
                    End Try
                Else
                    worker.ReportProgress(0, True)
                End If
            End Sub
        AddHandler worker.ProgressChanged,
            Sub(progressSender As Object, progressArgs As ProgressChangedEventArgs)
                ' UserState carries the Boolean passed to ReportProgress: True loads cacheFile
                ' into the view, False stops the browser and shows the reconnect page.
                If Not Convert.ToBoolean(progressArgs.UserState) Then
                    resultView.Browser.Stop()
                    resultView.Browser.SetEventHtmlErrorReconnect()
                Else
                    _logger.InfoFormat("DoShowResultRequest. Открываем результат запроса. URL = {0}", cacheFile)
                    resultView.URL = cacheFile
                    resultView.LoadData()
                End If
            End Sub

        worker.RunWorkerAsync()
    End Sub

    ''' <summary>
    ''' Raised by a result view. It exports the view's "pau-openreq-wrapper" content to a uniquely
    ''' named temp HTML file, and a worker hands that file to ComBO for conversion and opening.
    ''' Errors from either stage end in the same warning and a log entry.
    ''' </summary>
    Private Sub AnalyticsQueryView_OpenDocument(sender As Object)
        Try
            Dim view As RequestBrowser = DirectCast(sender, RequestBrowser)

            ' Centres the progress image: for a view 800 wide and an image 64 wide, X = 400 - 32 =
            ' 368.
            view.ProgressBar.Location = New Point(CInt(view.Width / 2 - view.ProgressBar.Image.Width / 2),
                                                  CInt(view.Height / 2 - view.ProgressBar.Image.Height / 2))
            view.SetProgressVisible(True)

            Dim openReqElement As HtmlElement = view.Browser.Document.GetElementById("pau-openreq-wrapper")

            Dim row = DirectCast(AMAState.CurrentRow, AnalyticsQueryDS.AnalyticsQueryRow)
            ' The name has the form "type description (row name)", with characters invalid in file
            ' names replaced by spaces and the ends trimmed.
            Dim Id As String = String.Format("{0} ({1})",
                                             PathHelper2.ReplaceInvalidFileNameChars(CodeAndDescriptionAttribute.GetDescriptionByCode(row.type, GetType(TypeRequest)), " "c).Trim, PathHelper2.ReplaceInvalidFileNameChars(row.name, " "c).Trim)
            Dim htmlPath As String = IO.Path.Combine(IO.Path.GetTempPath(), String.Format("{0}.html", Id))
            ' Picks a free name: if "X.html" exists it tries "X_1.html"; if that exists the regex
            ' reads 1 from "_1.html" and tries "X_2.html", and so on.
            While IO.File.Exists(htmlPath)
                Dim FinMatches As Match = Regex.Match(htmlPath, "_(\d+).html$")
                If FinMatches.Success Then
                    Dim fin As Int32 = Convert.ToInt32(FinMatches.Value.Replace("_", String.Empty).Replace(".html", String.Empty))
                    htmlPath = htmlPath.Replace(FinMatches.Value, String.Format("_{0}.html", fin + 1))
                Else
                    htmlPath = htmlPath.Replace(".html", "_1.html")
                End If
            End While
            ' The HTML is read here, before the worker starts, so the background code only uses
            ' this string and never touches the browser element.
            Dim openReqHtml As String = openReqElement.InnerHtml
            Dim backgroundWork As New System.ComponentModel.BackgroundWorker()

            AddHandler backgroundWork.DoWork,
                Sub(workSender As Object, workArgs As DoWorkEventArgs)
                    Using writer As New IO.StreamWriter(htmlPath, False, Encoding.UTF8)
                        writer.Write("<html>")
                        writer.Write(openReqHtml)
                        writer.Write("</html>")
                    End Using
                    ' Runs entirely on the worker thread; an exception here reaches
                    ' RunWorkerCompleted through doneArgs.Error.
                    Dim wordFile As String = ComBO.HtmlToWord(htmlPath, False, False)
                    ComBO.OpenWordDocument(wordFile, False, False, False, False, False, "")
                End Sub

            AddHandler backgroundWork.RunWorkerCompleted,
                Sub(doneSender As Object, doneArgs As RunWorkerCompletedEventArgs)
                    ' The progress bar is hidden whether or not the export succeeded.
                    view.SetProgressVisible(False)
                    If doneArgs.Error IsNot Nothing Then
                        Alert.Warning(Nothing, "Не удалось открыть документ")
                        _logger.Error(doneArgs.Error)
                    End If
                End Sub

            backgroundWork.RunWorkerAsync()

        Catch ex As Exception
            Alert.Warning(Nothing, "Не удалось открыть документ")
            _logger.Error(ex)
        End Try
    End Sub

    ''' <summary>
    ''' With eventArgsUeEfrsb False, the URL is the request page only in the
    ''' "AnalyticsRequestHistoryWEB" section, with "&amp;inn=" or, when INN is empty, "&amp;ogrn="
    ''' appended. In any other section the URL starts empty, so it becomes just "&amp;inn=…". With
    ''' eventArgsUeEfrsb True, the card-index link is built from the contact's INN, name, director
    ''' and full address.
    ''' </summary>
    Public Sub ShowContactCard(contactRow As ContactDS.ContactRow, eventArgsUeEfrsb As Boolean)
        Dim urlResult As String = String.Empty
        If Not eventArgsUeEfrsb Then
            Dim currentSection As String = AMAState.CurrentSection
            If currentSection = "AnalyticsRequestHistoryWEB" Then
                urlResult = APIStorageLinks.ServerAddressPlusCustomPath("/request/?request_ac=1")
            End If

            If Not contactRow Is Nothing Then
                If Not String.IsNullOrEmpty(contactRow.inn) Then
                    urlResult = urlResult & "&inn=" & contactRow.inn
                Else
                    urlResult = urlResult & "&ogrn=" & contactRow.ogrn
                End If
            End If
        Else
            ' This branch uses contactRow without a Nothing check, so a contact row is required.
            urlResult = APIStorageLinks.GetLinkToLinkCardIndex(Browser.GetInHtmlSpecial(contactRow.inn), Browser.GetInHtmlSpecial(contactRow.ContactFullName), Browser.GetInHtmlSpecial(contactRow.director), Browser.GetInHtmlSpecial(
                                                      StringUtils.Address(contactRow.post_index, contactRow.region1, contactRow.city, contactRow.a_address, StringUtils.AddressForm.Full)))

        End If
        ' Loads the URL first, then hooks RequestHasBeenSent so the view takes itself down once it
        ' has sent a request.
        Dim AQ As RequestBrowser = CreateAnalyticsView(urlResult)
        AQ.LoadData()
        AddHandler AQ.RequestHasBeenSent, AddressOf View_RequestHasBeenSent
        AddControls(AQ)
    End Sub

    ''' <summary>
    ''' Triggers the query check task right away, then removes the sending view, shows the control
    ''' that AddControls hid, and disposes the view.
    ''' </summary>
    Private Sub View_RequestHasBeenSent(sender As Object, code As Integer)
        TaskScheduler.Instance.TaskCheckQueries.RunNow()
        Dim AQ As RequestBrowser = DirectCast(sender, RequestBrowser)
        AMAState.MainForm.pnlRightBottom.Controls.Remove(AQ)
        AMAState.MainForm.pnlRightBottom.Controls(0).Show()
        AMAState.MainForm.Refresh()
        AQ.Dispose()
    End Sub

    ''' <summary>
    ''' Only refreshes when the content view is an ExtBrowserControl; DocumentCompleted is called
    ''' either way to re-apply the page setup.
    ''' </summary>
    Private Sub RefreshWebBrowser()
        Dim view As ExtBrowserControl = TryCast(AMAState.ContentView, ExtBrowserControl)
        If view IsNot Nothing Then
            view.Browser.Refresh()
        End If
        DocumentCompleted(Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' Prints the rows currently selected in the grid.
    ''' </summary>
    Protected Overrides Sub DoPrint()
        ReportBO.PrintAnalyticsList(AMAState.SelectedRows)
    End Sub

    ''' <summary>
    ''' The single live controller. The constructor sets it and disposes any previous value, and
    ''' Dispose reads its handlers and _controls through it.
    ''' </summary>
    Public Shared Property AnalyticsControllerInstance As AnalyticsController

    ''' <summary>
    ''' The three analytics profile commands show as checked only when AnalyticsProfileKey equals
    ''' their own id; every other command is decided by the base class.
    ''' </summary>
    Public Overrides Function CheckedCommand(commandId As String) As Boolean
        Select Case commandId
            Case "AnalyticsCardIndex"
                Return AMAState.AnalyticsProfileKey = "AnalyticsCardIndex"
            Case "AnalyticsRequestHistoryWEB"
                Return AMAState.AnalyticsProfileKey = "AnalyticsRequestHistoryWEB"
            Case "AnalyticsProfile"
                Return AMAState.AnalyticsProfileKey = "AnalyticsProfile"
        End Select
        Return MyBase.CheckedCommand(commandId)
    End Function

#Region "EFRSB and Analytics"
    ''' <summary>
    ''' Copies the visible grid into a new all-string Xceed grid, skipping the "image_status"
    ''' column, and exports it through ExportGridReport.
    ''' </summary>
    Private Sub PlaceRowsToAnalyticsGrid()
        Dim GridControl As New Xceed.Grid.GridControl
        For Each col As Xceed.Grid.Column In AMAState.GridContentView.ContentViewGrid.Grid.Columns
            Dim NewCol As New Xceed.Grid.Column(col.FieldName, GetType(String))
            If col.FieldName = "image_status" Then Continue For
            NewCol.Title = col.Title
            GridControl.Columns.Add(NewCol)
        Next
        For Each gridRow As Xceed.Grid.DataRow In AMAState.GridContentView.ContentViewGrid.Grid.DataRows
            Dim EFRSBRow As Xceed.Grid.DataRow = GridControl.DataRows.AddNew
            ' ci is the target column index, kept apart from i because skipped columns shift
            ' positions; with source columns image_status, status, name, source 1 maps to target
            ' 0.
            Dim ci As Int32 = 0
            For i As Integer = 0 To gridRow.Cells.Count - 1
                If gridRow.Cells(i).FieldName = "image_status" Then Continue For
                If gridRow.Cells(i).FieldName = "status" Then
                    ' Status and type codes are replaced by their descriptions from StatusRequest
                    ' and TypeRequest; other cells are copied as text.
                    EFRSBRow.Cells(ci).Value = CodeAndDescriptionAttribute.GetDescriptionByCode(gridRow.Cells(i).Value.ToString, GetType(StatusRequest))
                ElseIf gridRow.Cells(i).FieldName = "type" Then
                    EFRSBRow.Cells(ci).Value = CodeAndDescriptionAttribute.GetDescriptionByCode(gridRow.Cells(i).Value.ToString, GetType(TypeRequest))
                Else
                    EFRSBRow.Cells(ci).Value = gridRow.Cells(i).Value.ToString
                End If
                ci += 1
            Next
        Next
        UiCommandHelper.ExportGridReport(GridControl, False)
    End Sub

    ''' <summary>
    ''' Defers the work: it only subscribes a handler that runs SetDataAnalytics after the next page
    ''' load.
    ''' </summary>
    Private Sub SendRegistrationData()
        AddHandler Browser.BrowserInstance.DocumentCompleted, AddressOf BrowserInstance_DocumentCompleted_SendData
    End Sub

    ''' <summary>
    ''' Unsubscribes itself after running once, so later page loads do not call SetDataAnalytics
    ''' again.
    ''' </summary>
    Private Sub BrowserInstance_DocumentCompleted_SendData(sender As Object, e As WebBrowserDocumentCompletedEventArgs)
        SetDataAnalytics(Nothing, Nothing)
        RemoveHandler Browser.BrowserInstance.DocumentCompleted, AddressOf BrowserInstance_DocumentCompleted_SendData
    End Sub

    ''' <summary>
    ''' Also bound to the main page and registration page events. Each "pau-action-autoinput" link
    ''' gets a click handler that starts RegistrationInEFRSB, and RemEvent keeps the last such link.
    ''' </summary>
    Private Sub SetDataAnalytics(sender As Object, e As EventArgs)
        Dim divLinks As New List(Of HtmlElement)
        Dim res = New List(Of String)
        For Each link As HtmlElement In Browser.BrowserInstance.Document.Links
            If link.Id = "pau-action-autoinput" Then
                divLinks.Add(link)
            End If
            If link.Id IsNot Nothing Then
                res.Add(link.Id.ToString)
            End If
        Next
        For Each item As HtmlElement In Browser.BrowserInstance.Document.Links
            If item.Id = "pau-action-autoinput" Then
                RemEvent = item
                AddHandler item.Click, AddressOf BrowserInstance_DocumentCompleted
            End If
        Next
    End Sub

    Private Sub BrowserInstance_IsUserLoginPage(sender As Object, e As EventArgs)
        SetDataEFRSB()
    End Sub

    ''' <summary>
    ''' Fills the login form's e-mail and password fields from the current manager. Both are set
    ''' only when a stored password is non-empty, and otherwise both are cleared; the password is
    ''' decrypted with Util.DecriptString. Nothing happens when no manager row is found.
    ''' </summary>
    Private Sub SetDataEFRSB()
        Dim db As ManagerDS = ManagerBO.GetById(WorkspaceState.CurrentManagerId)
        If db.Manager.Count > 0 Then
            Dim managerRow As ManagerDS.ManagerRow = db.Manager(0)
            Dim EmailString As HtmlElement = Browser.BrowserInstance.Document.GetElementById("LoginForm_email")
            Dim pass As HtmlElement = Browser.BrowserInstance.Document.GetElementById("LoginForm_pass")
            If managerRow.Isanalitics_pswdNull OrElse String.IsNullOrEmpty(managerRow.analitics_pswd) Then
                EmailString.SetAttribute("value", String.Empty)
            Else
                EmailString.SetAttribute("value", managerRow.analitics_login)
            End If

            If managerRow.Isanalitics_pswdNull OrElse String.IsNullOrEmpty(managerRow.analitics_pswd) Then
                pass.SetAttribute("value", String.Empty)
            Else
                pass.SetAttribute("value", Util.DecriptString(managerRow.analitics_pswd))
            End If
        End If
    End Sub

    Private Sub BrowserInstance_DocumentCompleted(sender As Object, e As HtmlElementEventArgs)
        RegistrationInEFRSB()
    End Sub

    ''' <summary>
    ''' Builds the registration URL from the current manager's row, with each null field turned into
    ''' an empty string, and navigates the shared browser to it. Nothing happens without a manager
    ''' row.
    ''' </summary>
    Private Sub RegistrationInEFRSB()
        Dim dbm As ManagerDS = ManagerBO.GetById(WorkspaceState.CurrentManagerId)
        If dbm.Manager.Count > 0 Then
            Dim managerRow As ManagerDS.ManagerRow = dbm.Manager(0)
            Dim emailUser As String = If(managerRow.IsemailNull, String.Empty, managerRow.email)
            Dim Phone As String = If(managerRow.IscelphoneNull, String.Empty, managerRow.celphone)
            Dim lastname As String = If(managerRow.IslastnameNull, String.Empty, managerRow.lastname)
            Dim firstname As String = If(managerRow.IsfirstnameNull, String.Empty, managerRow.firstname)
            Dim middlename As String = If(managerRow.IsmiddlenameNull, String.Empty, managerRow.middlename)

            ' Each name part is passed through GetInHtmlSpecial and followed by a space, so the
            ' name ends with a trailing space, as in "A B C ". Email and phone are URL-encoded.
            Dim Url As String = APIStorageLinks.ServerAddressPlusCustomPath(String.Format("/user/registration/?USER_NAME={0}&USER_EMAIL={1}&USER_PHONE={2}", Browser.GetInHtmlSpecial(lastname) & " " & Browser.GetInHtmlSpecial(firstname) & " " & Browser.GetInHtmlSpecial(middlename) & " ", Uri.EscapeDataString(emailUser), Uri.EscapeDataString(Phone)))
            ' Detaches the autoinput click handler first, so that link no longer starts another
            ' registration.
            If RemEvent IsNot Nothing Then
                RemoveHandler RemEvent.Click, AddressOf BrowserInstance_DocumentCompleted
            End If
            Browser.BrowserInstance.Navigate(Url)
        End If
    End Sub
#End Region

    ''' <summary>
    ''' Shared action definitions whose first argument is the command id. "RefreshWebBrowser" is run
    ''' by DoCommand, and the other three ids are the ones CheckedCommand reports on.
    ''' </summary>
    Public Class BrowserActions
        Public Shared ReadOnly RefreshAction As New OBVEVO.UIBase.Action("RefreshWebBrowser", "Обновить", "TExportExcel.png")
        Public Shared ReadOnly HistoryAction As New OBVEVO.UIBase.Action("AnalyticsRequestHistoryWEB", "История запросов", String.Empty)
        Public Shared ReadOnly ProfileAction As New OBVEVO.UIBase.Action("AnalyticsProfile", "Профиль", String.Empty)
        Public Shared ReadOnly CardIndexAction As New OBVEVO.UIBase.Action("AnalyticsCardIndex", "Картотека", String.Empty)
    End Class

End Class
End Namespace
