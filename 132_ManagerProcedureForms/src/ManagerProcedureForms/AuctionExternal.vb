' AuctionView is a browser view that loads the bidding HTML page and exposes its public methods to
' the page's script. Each script call is passed on to AuctionWorkflowController. The controller
' reads and writes the biddings JSON of the current manager procedure and keeps the current
' AuctionAdapter in the AuctionViewState cache. The view always uses the shared
' AuctionControllerInstance. The controller reaches its state through AMAState.ContentView, so an
' auction view must be the current content view. Saving a proposal writes HTML into the
' procedure's storage folder, turns it into a .doc, and opens that file.
Option Strict On
Option Explicit On
Imports System.Runtime.InteropServices
Imports System.Windows.Forms
Imports System.Web.Script.Serialization
Imports log4net
Imports GARTARO.Data.CS.Auction
Imports GARTARO.Settings
Imports OBVEVO.Common
Imports OBVEVO.DBHelpers
Imports OBVEVO.Data
Imports OBVEVO.UIBase
Imports OBVEVO.WebForms.Helpers
Imports OBVEVO.WebForms.LayoutManagement
Imports OBVEVO.WebForms.Interfaces.BrowsersExternal.Auction

Namespace ManagerProcedureForms
    ''' <summary>
    ''' ComVisible is required so that the WebBrowser script can call this object's members through
    ''' ObjectForScripting.
    ''' </summary>
    <System.Runtime.InteropServices.ComVisible(True)>
    Public Class AuctionView
        Inherits BrowserContentView
        Implements IAuctionExternal, OBVEVO.WebForms.IUserPermissionChecker

        Protected Overrides Property Logger As ILog = LogManager.GetLogger(GetType(AuctionView))
        Private _IEExtract As WebBrowser = New WebBrowser()

        Public Sub New()
            IsShowInstruction = True
        End Sub

        Public Overrides Sub LoadView(ByVal reload As Boolean)
            ' ObjectForScripting is set before Navigate, so the page's script can reach
            ' AskAboutNewAuction, the global_external_AMA_* methods and the others as soon as the
            ' page loads.
            _browser.ObjectForScripting = Me
            _IEExtract.ObjectForScripting = Me
            ' The page is loaded only when the debtor, manager-procedure and procedure ids are all
            ' non-empty; otherwise the browser is hidden.
            If AMAState.DebtorID <> Guid.Empty AndAlso AMAState.ManProcId <> Guid.Empty AndAlso AMAState.ProcedureID <> Guid.Empty Then
                _browser.Visible = True
                _browser.Navigate(PathHelper.BiddingHtmlPath)
                ' Each load also sends an OpenOldAuction statistic through the main controller;
                ' the cast requires AMABaseController.Instance to be a MainController.
                CType(AMABaseController.Instance, MainController).DoSendStatisticToDatamart(Interop.Datamart.DMStatisticSections.OpenOldAuction, Nothing)
                InitToolbar()
            Else
                _browser.Visible = False
            End If
        End Sub

        ''' <summary>
        ''' The getter ignores the stored value and returns the shared AuctionControllerInstance, so
        ''' the view talks to whichever AuctionWorkflowController was constructed last. The setter
        ''' still stores the value in the base class.
        ''' </summary>
        Public Overrides Property Controller As IController
            Get
                Return AuctionWorkflowController.AuctionControllerInstance
            End Get
            Set(ByVal Value As IController)
                MyBase.Controller = Value
            End Set
        End Property

        Private ReadOnly Property AuctionController As AuctionWorkflowController
            Get
                Return CType(Controller, AuctionWorkflowController)
            End Get
        End Property

        ''' <summary>
        ''' Each read builds a new AuctionViewState for this view.
        ''' </summary>
        Protected Overrides ReadOnly Property CurrentState As GridViewState
            Get
                Return New AuctionViewState(Me)
            End Get
        End Property

        ''' <summary>
        ''' Casts the base State to AuctionViewState; the controller's CurrentState relies on this
        ''' cast.
        ''' </summary>
        Public Overrides ReadOnly Property ContentViewState As GridViewState
            Get
                Return CType(State, AuctionViewState)
            End Get
        End Property

        Public Overrides Function GetViewName() As String
            Return "SAuction"
        End Function

        ''' <summary>
        ''' SaveToAMA and global_external_AMA_SaveBiddings both lead to the same SaveBiddings call.
        ''' </summary>
        Public Overrides Sub SaveToAMA(ByVal sjson As String)
            AuctionController.SaveBiddings(sjson)
        End Sub

        Public Overrides Function GetViewContent() As String
            AuctionController.GetAuctionJson()
            Return ""
        End Function

        ''' <summary>
        ''' Shows the outdated-section dialog. True (first button) also opens the second auction
        ''' section through the main controller. False and Nothing are returned to the script
        ''' unchanged.
        ''' </summary>
        Public Function AskAboutNewAuction() As Boolean? Implements IAuctionExternal.AskAboutNewAuction
            Dim result = AuctionWorkflowController.ShowOldSectionDialog()
            Select Case result
                Case True
                    CType(AMABaseController.Instance, MainController).ShowAuction2Section()
            End Select
            Return result
        End Function

        ''' <summary>
        ''' The same setting also empties the dialog's second button caption in GetAssignToCaption.
        ''' </summary>
        Public Function GetBiddingOldDisable() As Boolean Implements IAuctionExternal.GetBiddingOldDisable
            Return CommonSettings.AMASettings.BiddingOldDisable
        End Function

        Public Sub global_external_AMA_SaveBiddings(ByVal sjson As String) Implements IAuctionExternal.global_external_AMA_SaveBiddings
            AuctionController.SaveBiddings(sjson)
        End Sub

        ''' <summary>
        ''' Passes the manager-procedure id as a string. LoadBiddingsJson parses it back into a
        ''' Guid, replaces the cache, and returns its JSON.
        ''' </summary>
        Public Function global_external_AMA_LoadBiddings() As String Implements IAuctionExternal.global_external_AMA_LoadBiddings
            Return AuctionController.LoadBiddingsJson(AMAState.ManProcId.ToString())
        End Function

        ''' <summary>
        ''' This method and GetProcedureData read from the cached adapter, so the cache must already
        ''' be filled by LoadBiddingsJson, SaveBiddings or DeleteLot.
        ''' </summary>
        Public Function global_external_AMA_GetKMObjects() As String Implements IAuctionExternal.global_external_AMA_GetKMObjects
            Return AuctionController.GetKMObjects(AMAState.ManProcId)
        End Function

        Public Function global_external_AMA_GetProcedureData() As String Implements IAuctionExternal.global_external_AMA_GetProcedureData
            Return AuctionController.GetProcedureData(AMAState.ManProcId)
        End Function

        ''' <summary>
        ''' Passes the current manager-procedure and debtor ids along with the HTML and name from
        ''' the page.
        ''' </summary>
        Public Sub openBiddingProposalToWord(ByVal html As String, documentName As String) Implements IAuctionExternal.openBiddingProposalToWord
            AuctionController.SaveProposalToWord(html, documentName, AMAState.ManProcId, AMAState.DebtorID)
        End Sub

        Public Sub ajax(ByVal data As Object) Implements IAuctionExternal.ajax
            Dim Auction = New OBVEVO.SharpUtils.AuctionAjaxHelper(_browser, data)
        End Sub

        Public Sub messageToEfrsb(ByVal message As String) Implements IAuctionExternal.messageToEfrsb
            AuctionController.SendMessageToEfrsb(message)
        End Sub

        Public Sub deleteLot(ByVal lots As String) Implements IAuctionExternal.deleteLot
            AuctionController.DeleteLot(lots)
        End Sub

        Public Sub OnCreateNewAuction() Implements IAuctionExternal.OnCreateNewAuction
            CType(AMABaseController.Instance, MainController).DoSendStatisticToDatamart(Interop.Datamart.DMStatisticSections.SMS_Create_Auction, Nothing)
        End Sub

        Public Sub OpenUrl(url As String) Implements IAuctionExternal.OpenUrl

            If (Not String.IsNullOrEmpty(url)) Then
                If (url.StartsWith("https://") OrElse url.StartsWith("http://")) Then
                    System.Diagnostics.Process.Start(url)
                End If
            End If

        End Sub

        Public Function IsOperationAvailable(operation As String) As Boolean Implements OBVEVO.WebForms.IUserPermissionChecker.IsOperationAvailable
            ' When g_IsProPlus is False, every operation is allowed. Otherwise the permission
            ' checker decides, based on the current user and project group.
            If OBVEVO.Common.Common.g_IsProPlus = False Then Return True
            Return GARTARO.UserPermission.PermissionChecker.IsOperationAvailable(Global.CreditorClaims.WorkspaceState.CurrentUser, AMAState.ProjectGroup, operation)
        End Function
    End Class

    Public NotInheritable Class AuctionCommandNames
        ''' <summary>
        ''' DoCommand returns at once for any command id that starts with this value.
        ''' </summary>
        Public Const FillFromOld As String = "FillFromOld"
    End Class

    Public Class AuctionWorkflowController
        Inherits GridViewBase

        Private _log As ILog = LogManager.GetLogger(GetType(AuctionWorkflowController))

        ''' <summary>
        ''' CreateInstance and the constructor both set the shared instance; the last controller
        ''' constructed replaces any earlier one.
        ''' </summary>
        Public Shared Sub CreateInstance(ByVal aview As IView)
            AuctionControllerInstance = New AuctionWorkflowController(aview)
        End Sub

        Public Sub New(ByVal aview As IView)
            MyBase.New(aview)
            AuctionControllerInstance = Me
        End Sub

        Public Shared Property AuctionControllerInstance As AuctionWorkflowController

        Public Overrides Function EnabledCommand(ByVal commandid As String) As Boolean
            Dim cmd = commandid
            Return MyBase.EnabledCommand(commandid)
        End Function

        ''' <summary>
        ''' The wait cursor is set before the Try block and reset in Finally. It is restored even
        ''' after the early return for FillFromOld or after an exception. Exceptions are shown in an
        ''' error box and are not rethrown.
        ''' </summary>
        Public Overrides Sub DoCommand(ByVal commandid As String)
            If EnabledCommand(commandid) Then
                GAppContext.Instance.MainForm.Cursor = Cursors.WaitCursor
                Try
                    If commandid.StartsWith(AuctionCommandNames.FillFromOld) Then Return
                    Select Case commandid
                        Case "ServiceInstruction"
                            ' Opens the instruction URL registered for ProcedureBargainingNew.
                            Process.Start(Interop.Instruction.InstructionUrlHelper.GetUrl(Interop.Instruction.InstructionUrlIds.ProcedureBargainingNew))
                        Case Else
                            MyBase.DoCommand(commandid)
                    End Select
                Catch ex As Exception
                    Alert.ShowErrorBox(ex, Nothing)
                Finally
                    GAppContext.Instance.MainForm.Cursor = Cursors.Default
                End Try
            End If
        End Sub

        ''' <summary>
        ''' Overload that takes a sender. Ids other than LClick go to the base DoCommand without the
        ''' sender. Cursor and error handling match the overload above.
        ''' </summary>
        Public Overrides Sub DoCommand(ByVal commandid As String, ByVal sender As Object)
            If EnabledCommand(commandid) Then
                GAppContext.Instance.MainForm.Cursor = Cursors.WaitCursor
                Try
                    Select Case commandid
                        Case "LClick"
                            Dim cel As Xceed.Grid.DataCell = CType(sender, Xceed.Grid.DataCell)
                        Case Else
                            MyBase.DoCommand(commandid)
                    End Select
                Catch ex As Exception
                    Alert.ShowErrorBox(ex, Nothing)
                Finally
                    GAppContext.Instance.MainForm.Cursor = Cursors.Default
                End Try
            End If
        End Sub

        Public Overrides ReadOnly Property PopupActions As OBVEVO.UIBase.Action()
            Get
                ' Returns an empty array, not Nothing, so callers can loop over it without a null
                ' check.
                Return New OBVEVO.UIBase.Action() {}
            End Get
        End Property

        ''' <summary>
        ''' Reads the state of the current content view rather than this controller's own view; it
        ''' throws InvalidCastException if that state is not an AuctionViewState.
        ''' </summary>
        Private ReadOnly Property CurrentState As AuctionViewState
            Get
                Return CType(AMAState.ContentView.ContentViewState, AuctionViewState)
            End Get
        End Property

        Public Function GetAuctionJson() As String

            ' Uses the cache first. If the cache is empty, it falls back to Adapter, which tries
            ' to fill the cache itself.
            Dim result As AuctionAdapter = CurrentState.AuctionSourceCache
            If result Is Nothing Then
                result = CType(CurrentState.Adapter, AuctionAdapter)
            End If

            Return result.Json

        End Function

        ''' <summary>
        ''' Writes the page's biddings through a new AuctionAdapter keyed by ManProcId and
        ''' UpdateToDB, then reloads the cache. If no manager-procedure row exists, nothing is
        ''' written, and the reload uses the AuctionID of the adapter already cached.
        ''' </summary>
        Public Sub SaveBiddings(ByVal json As String)
            Dim aaProc As AuctionAdapter = CurrentState.AuctionSourceCache
            Dim procedureData = OBVEVO.Data.BO.ManagerProcedureBO.GetByManProcId(AMAState.ManProcId)

            If procedureData.ManagerProcedure.Count > 0 Then

                ' "[]" is stored as an empty string. IsBiddingsEmpty treats both forms as empty.
                If json.Equals("[]") Then
                    json = String.Empty
                End If

                procedureData.ManagerProcedure(0).json_biddings = json
                aaProc = New AuctionAdapter(AMAState.ManProcId)
                aaProc.Json = json
                aaProc.UpdateToDB()
            End If

            ' Rebuilds the cache from the database, so later script reads see the saved data.
            LoadBiddingsJson(aaProc.AuctionID.ToString())


        End Sub

        Private Shared Function GetAssignToCaption() As String
            ' An empty caption is passed for the second button when the old section is disabled.
            If CommonSettings.AMASettings.BiddingOldDisable Then
                Return String.Empty
            Else
                Return "Зарегистрировать торги в старом (текущем) разделе всё равно"
            End If
        End Function

        Public Shared Function IsBiddingsEmpty(ManProcId As Guid) As Boolean
            ' When there is no row, FirstOrDefault gives Nothing and the overload below returns
            ' True.
            Return IsBiddingsEmpty(BO.ManagerProcedureBO.GetByManProcId(ManProcId).ManagerProcedure.FirstOrDefault)
        End Function

        ''' <summary>
        ''' A row counts as empty when it is missing, DB-null, an empty string or "[]". The null
        ''' check comes before json_biddings is read, because a typed DataSet column throws when
        ''' read while null.
        ''' </summary>
        Public Shared Function IsBiddingsEmpty(aa As ManagerProcedureDS.ManagerProcedureRow) As Boolean
            Return aa Is Nothing OrElse
                   aa.Isjson_biddingsNull() OrElse
                   String.IsNullOrEmpty(aa.json_biddings) OrElse
                   aa.json_biddings = "[]"
        End Function

        ''' <summary>
        ''' Returns True for the first button, False for the second, and Nothing for any other way
        ''' of closing the dialog, such as the window's close box.
        ''' </summary>
        Public Shared Function ShowOldSectionDialog() As Boolean?
            Dim msg = "Раздел торгов, в котором вы хотите зарегистрировать новые торги, в настоящее время устарел." + vbCrLf +
                                     "Все функции старого раздела реализованы в новом разделе торгов." + vbCrLf +
                                     "Пожалуйста, зарегистрируйте новые торги в новом разделе!"
            ' The dialog is disposed by Using after its result has been read.
            Using cm = New GARTARO.Data.CS.CustomMessageBox.FormMessageCustomButtons(msg, "Направление в новый раздел торгов", "ОК", GetAssignToCaption(), "", WinAPIWrapper.GetSystemIcon(MessageBoxIcon.Information), 450, False)
                cm.ShowDialog()
                If cm.CustomButtonResult = GARTARO.Data.CS.CustomMessageBox.CustomButtonResult.Button1 Then Return True
                If cm.CustomButtonResult = GARTARO.Data.CS.CustomMessageBox.CustomButtonResult.Button2 Then Return False
                Return Nothing
            End Using
        End Function

        Public Sub ReloadAuctionCache(ByVal json As String)
            CurrentState.SetAuctionSourceCache(CurrentState.AuctionSourceCache)
        End Sub

        Public Sub ReloadAuction(ByVal json As String)
            ' Reloads from the cached adapter's AuctionID, so a cache must already exist.
            Dim aa As AuctionAdapter = CurrentState.AuctionSourceCache
            LoadBiddingsJson(aa.AuctionID.ToString())
        End Sub

        ''' <summary>
        ''' Always builds a new AuctionAdapter from the id and stores it as the cache. The id string
        ''' must parse as a Guid, or New Guid throws.
        ''' </summary>
        Public Function LoadBiddingsJson(ByVal auctionId As String) As String
            CurrentState.SetAuctionSourceCache(New AuctionAdapter(New Guid(auctionId)))

            ' An empty Json becomes the literal "null", so the script receives parseable JSON and
            ' not an empty string.
            If CurrentState.AuctionSourceCache.Json.Equals("") Then
                CurrentState.AuctionSourceCache.Json = "null"
            End If
            Return CurrentState.AuctionSourceCache.Json
        End Function

        Public Function GetKMObjects(ByVal procId As Guid) As String
            Return CurrentState.AuctionSourceCache.GetKMObject(procId)

        End Function

        Public Function GetProcedureData(ByVal procId As Guid) As String
            Return CurrentState.AuctionSourceCache.GetProcedureData(procId)
        End Function

        Public Sub SendMessageToEfrsb(ByVal message As String)
            ' Posts the message for the current manager, procedure and debtor, with the main form
            ' as owner. A statistic is then sent for the old auction section.
            OBVEVO.Interop.Elrolor.PostTradeMessage(Global.CreditorClaims.WorkspaceState.CurrentManagerId, AMAState.ProcedureID, AMAState.DebtorID, AMAState.MainForm, message)
            DoSendStatisticToDatamart(Interop.Datamart.DMStatisticSections.SendEfrsbMeassageOldAuction, Nothing)
        End Sub

        ''' <summary>
        ''' Deserializes the stored biddings and the lots sent by the page into JavaScriptSerializer
        ''' object graphs, passes both to a new adapter's DeleteLot, and then reloads the cache. If
        ''' no row exists, only the reload runs.
        ''' </summary>
        Public Sub DeleteLot(ByVal lots As String)
            Dim aaProc As AuctionAdapter = CurrentState.AuctionSourceCache
            Dim procedureData = OBVEVO.Data.BO.ManagerProcedureBO.GetByManProcId(AMAState.ManProcId)

            If procedureData.ManagerProcedure.Count > 0 Then
                Dim oldJson As String = procedureData.ManagerProcedure(0).json_biddings
                Dim json As Object
                json = New JavaScriptSerializer().DeserializeObject(oldJson)
                Dim json2 As Object
                json2 = New JavaScriptSerializer().DeserializeObject(lots)
                aaProc = New AuctionAdapter(AMAState.ManProcId)
                aaProc.DeleteLot(json, json2)
            End If

            LoadBiddingsJson(aaProc.AuctionID.ToString())

        End Sub

        Public Sub ShowDocumentForm()
            Dim StoreData = OBVEVO.Data.BO.ManagerProcedureBO.GetByManProcId(AMAState.ManProcId)
            Try
                ' The template is looked up by fixed document and action ids. Any failure,
                ' including no matching row at index 0, ends in the "template not found" error
                ' alert.
                Dim row = OBVEVO.Data.BO.DocumentGroupValuesBO.GetByDocumentIdAndActionID(New Guid("{0000284F-0000-0000-0000-000000000000}"), New Guid("{00000474-0000-0000-0000-000000000000}")).DocumentGroupValues(0)
                Dim documentForm As New ActionEditForm(AMAState.ManProcId, row.action_id, row.document_id, CType(View, Form), True, Nothing, Nothing, "")
                documentForm.ShowDialog(CType(View, Form))
            Catch ex As Exception
                Alert.Error("Не найден шаблон документа", ex, Nothing)
            End Try

        End Sub

        Public Sub SaveProposalToWord(ByVal html As String, documentName As String, ByVal myProcId As Guid, ByVal debtorId As Guid)
            ' One fixed document name opens the template form in place of the HTML save. For a
            ' property-realization procedure, the bidding-regulation document shows an information
            ' message first and is then saved as usual.
            If documentName.Equals("Заявка-договор на публикацию") Then
                ShowDocumentForm()
                Exit Sub
            Else
                If OBVEVO.Data.BO.ManagerProcedureBO.GetByManProcId(myProcId).ManagerProcedure(0).procedure_id.Equals(DBCommon.GetGuid(DBCommon.ManagerProcedureType.PropertyRealization)) AndAlso
                    documentName.Equals("Положение о торгах") Then
                    Alert.Info(Nothing, "Документ не предусматривает публикацию сообщения о торгах в газете «Коммерсантъ». При необходимости внесите в раздел 9 Положения соответствующую информацию")
                End If
            End If
            Dim storage_dir As String = BO.FileStorageBO.GetFolderByManProcId(AMAState.ManProcId, Nothing)
            ' documentName becomes a folder under the procedure's storage folder. IsInsideFolder
            ' rejects names that resolve outside it, for example "..\x".
            Dim proc_dir As String = IO.Path.Combine(storage_dir, documentName)
            ' The date stamp is the current UTC date as eight digits (year, month, day).
            Dim datestr As String = DateTime.UtcNow.ToString("yyyyMMdd")

            If Not IsInsideFolder(storage_dir, proc_dir) Then
                _log.DebugFormat("Недопустимое имя документа {0}", documentName)
                Exit Sub
            End If

            ' A failure to create the folder is only logged; the StreamWriter below would then
            ' fail when it opens the file.
            Try
                If Not System.IO.Directory.Exists(proc_dir) Then
                    _log.DebugFormat("Директория отсутствует. Создаю директорию {0}", proc_dir)
                    System.IO.Directory.CreateDirectory(proc_dir)
                End If
            Catch ex As Exception
                _log.DebugFormat("Не удается создать директорию {0}. {1}", proc_dir, ex.Message)
            End Try

            Dim debDs As DeptorDS.DeptorRow = BO.DeptorBO.GetById(debtorId).Deptor(0)
            Dim path As String = proc_dir
            ' File name pattern: "<documentName> <debtor name with double quotes removed>-<date>".
            ' The debtor name can contain path characters, so the full path is checked again
            ' below.
            Dim filename As String = String.Format("{0} {1}-{2}", documentName, Replace(debDs.name, Chr(34), ""), datestr)
            Dim path_file As String = IO.Path.Combine(path, filename)

            If Not IsInsideFolder(storage_dir, path_file) Then
                _log.DebugFormat("Недопустимое имя файла {0}", filename)
                Exit Sub
            End If

            ' If a .doc with this name exists, "(n)" is appended. n is the count of files in the
            ' folder whose path contains the name. With only "X.doc" present, n is 1 and the name
            ' becomes "X(1)". With "X.doc" and "X(1).doc", it becomes "X(2)".
            If IO.File.Exists(path_file & ".doc") Then
                Dim ins As String = String.Format("({0})", GetNumberOfFiles(path, filename))
                filename = filename & ins
                path_file = IO.Path.Combine(path, filename)
            End If

            ' The file is created or overwritten and written in UTF-8.
            Dim am_file As New IO.StreamWriter(path_file & ".html", False, System.Text.Encoding.UTF8)

            ' A write failure is logged and shown, and the conversion and open steps do not run.
            Try
                _log.DebugFormat("Начинаю запись в файл {0}", path_file & ".html")
                am_file.Write(html)
            Catch ex As Exception
                _log.DebugFormat("Неудалось записать данныe в файл {0} {1}", path_file & ".html", ex.Message)
                Alert.Error("Не удалось сохранить документ", ex, Nothing)
                Exit Sub
            Finally
                am_file.Dispose()
            End Try


            ' When HTML generation is off, ComBO.HtmlToWord is given the .html path. Otherwise the
            ' HTML file is renamed to .doc unchanged.
            If OBVEVO.Common.Settings.Instance.AGenerateDocsInHtml = False Then
                OBVEVO.Reports.BO.ComBO.HtmlToWord(path_file & ".html", False, False)
            Else
                'Html
                IO.File.Move(path_file & ".html", path_file & ".doc")
            End If

            ' Any .html still present after conversion is deleted before the .doc is opened.
            If IO.File.Exists(path_file & ".html") Then
                IO.File.Delete(path_file & ".html")
            End If

            OBVEVO.Reports.BO.ComBO.OpenWordDocument(path_file & ".doc", False, False, False, False, False, "")

        End Sub

        ''' <summary>
        ''' Both paths are expanded with GetFullPath, which resolves "." and ".." and treats an
        ''' empty path as the current directory. Trailing separators are trimmed, and the comparison
        ''' ignores case. A candidate passes if it equals the root or starts with the root plus a
        ''' separator. So "C:\S\a" passes under "C:\S", but "C:\S2\a" fails.
        ''' </summary>
        Private Shared Function IsInsideFolder(ByVal baseFolder As String, ByVal candidate As String) As Boolean
            Dim separators As Char() = {IO.Path.DirectorySeparatorChar, IO.Path.AltDirectorySeparatorChar}
            Dim root As String = IO.Path.GetFullPath(If(String.IsNullOrEmpty(baseFolder), ".", baseFolder)).TrimEnd(separators)
            Dim full As String = IO.Path.GetFullPath(If(String.IsNullOrEmpty(candidate), ".", candidate)).TrimEnd(separators)
            Return full.Equals(root, StringComparison.OrdinalIgnoreCase) OrElse
                   full.StartsWith(root & IO.Path.DirectorySeparatorChar, StringComparison.OrdinalIgnoreCase)
        End Function

        ''' <summary>
        ''' Counts files whose full path contains filename as a substring and returns the count as
        ''' text. The ByRef parameters are not modified.
        ''' </summary>
        Private Function GetNumberOfFiles(ByRef path As String, ByRef filename As String) As String
            Dim s As New List(Of String)
            Dim d As String() = IO.Directory.GetFiles(path)
            For i = 0 To d.Length - 1
                If d(i).Contains(filename) Then
                    s.Add(d(i))
                End If
            Next

            Return s.Count.ToString()

        End Function
    End Class

End Namespace
