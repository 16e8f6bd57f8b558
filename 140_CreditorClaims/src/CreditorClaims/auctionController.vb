' Backs an auction screen for a manager procedure: the controller exposes methods that the script
' side calls to read, save, reload and delete bidding data as JSON, and the view state keeps the
' current AuctionAdapter as a cache. Controller methods reach that cache through CurrentState, so
' they work only while an AuctionViewState is the content view's state. Saving and lot removal
' write through a fresh adapter built from the manager procedure id and then call LoadAuctionJson,
' which replaces the cache with an adapter loaded by auction id. The controller also writes
' documents to the procedure's storage folder as HTML, turns them into .doc files and opens them,
' and a second class forwards named statistic sections to the main controller.
Imports GARTARO.Data.CS
Imports GARTARO.Data.CS.Auction
Imports OBVEVO.Common
Imports OBVEVO.Data
Imports OBVEVO.UIBase

Namespace CreditorClaims
''' <summary>
''' Контроллер опроса по торгам
''' </summary>
Public Class AuctionController : Inherits GridViewBase
    ''' <summary>
    ''' Used only by ExportDocument to trace folder creation and file writing at debug level.
    ''' </summary>
    Dim log As log4net.ILog = log4net.LogManager.GetLogger(GetType(AuctionController))

    ''' <summary>
    ''' The constructor and CreateInstance both overwrite this field, so the most recently
    ''' constructed controller is the one other forms see.
    ''' </summary>
    Shared _aic As AuctionController = Nothing 'статическая ссылка на текущий контроллер для доступа к объекту с других форм в других контроллерах. Нужно стирать статическую ссылку, когда конроллер удалится, иначе сборщик мусора не сможет очистить память

    ''' <summary>
    ''' The constructor already stores the new object in _aic, so this assignment replaces the
    ''' previous controller with the same object a second time.
    ''' </summary>
    Public Shared Sub CreateInstance(view As IView)
        _aic = New AuctionController(view) 'пересоздаем новый экземпляр контроллера
    End Sub

    Public Sub New(view As IView)
        MyBase.New(view)
        _aic = Me
    End Sub

    Public Shared Property AuctionControllerInstance() As AuctionController 'ссылка для использования в состояниях
        Get
            Return _aic
        End Get
        Set(value As AuctionController)
            _aic = value
        End Set
    End Property

    Public Overrides Function EnabledCommand(commandId As String) As Boolean
        Select Case commandId
        End Select
        Return MyBase.EnabledCommand(commandId)
    End Function
    ''' <summary>
    ''' Runs only commands that pass EnabledCommand. The wait cursor is restored in Finally on every
    ''' path, and exceptions go to an error box instead of reaching the caller.
    ''' </summary>
    Public Overrides Sub DoCommand(commandId As String)
        If EnabledCommand(commandId) Then
            GAppContext.Instance.MainForm.Cursor = Cursors.WaitCursor
            Try
                ' Any id with this prefix ends the command with no action, and Finally still
                ' resets the cursor.
                If commandId.StartsWith("FillFromOld") Then
                    Return
                End If
                Select Case commandId
                    Case "ServiceInstruction"
                        ' Opens the instruction page with the shell's default handler for the
                        ' returned URL.
                        Process.Start(Interop.Instruction.InstructionUrlHelper.GetUrl(Interop.Instruction.InstructionUrlIds.PageToAuctionListControl))
                    Case Else
                        MyBase.DoCommand(commandId)
                End Select
            Catch exc As Exception
                Alert.ShowErrorBox(exc)
            Finally
                GAppContext.Instance.MainForm.Cursor = Cursors.Default
            End Try
        End If
    End Sub
    Public Overrides Sub DoCommand(commandId As String, parameter As Object)
        If EnabledCommand(commandId) Then
            GAppContext.Instance.MainForm.Cursor = Cursors.WaitCursor
            Try
                Select Case commandId
                    Case "LClick"
                        Dim cell As Xceed.Grid.DataCell = DirectCast(parameter, Xceed.Grid.DataCell)
                    Case Else
                        ' Unmatched commands go to the single-argument base overload, so the
                        ' parameter does not reach the base class.
                        MyBase.DoCommand(commandId)
                End Select
            Catch exc As Exception
                Alert.ShowErrorBox(exc)
            Finally
                GAppContext.Instance.MainForm.Cursor = Cursors.Default
            End Try
        End If
    End Sub

    Public Overrides ReadOnly Property PopupActions As OBVEVO.UIBase.Action()
        Get

            ' A bound of -1 gives a zero-length array, so this grid has no popup actions.
            Dim arrAct(-1) As OBVEVO.UIBase.Action
            Return arrAct

        End Get
    End Property

    Private ReadOnly Property CurrentState() As AuctionViewState
        Get
            ' DirectCast throws InvalidCastException when the current content view's state is
            ' another type, and every member below that uses CurrentState depends on this cast.
            Return DirectCast(AMAState.ContentView.ContentViewState, AuctionViewState)
        End Get
    End Property
    ''' <summary>
    ''' Возвращает в js текущие торги
    ''' </summary>
    Public Function GetAuctionJson() As String
        Dim _auctionSouce As AuctionAdapter = CurrentState.AuctionSourceCache

        ' Falling back to Adapter goes through the state's lazy getter, which also stores its
        ' result in the cache.
        If _auctionSouce Is Nothing Then _auctionSouce = DirectCast(CurrentState.Adapter, AuctionAdapter)
        Return (_auctionSouce.Json)
    End Function
    ''' <summary>
    ''' Сохраняем торги из js в базу
    ''' </summary>
    ''' <param name="json">Торги в формате json из js</param>
    ''' <remarks></remarks>
    Public Sub SaveBiddings(ByVal json As String)
        Dim adapter As AuctionAdapter = CurrentState.AuctionSourceCache
        Dim ds As OBVEVO.Data.ManagerProcedureDS
        ds = OBVEVO.Data.BO.ManagerProcedureBO.GetByManProcId(AMAState.ManProcId)
        If ds.ManagerProcedure.Count > 0 Then
            ' An empty list from script is stored as an empty string, not as the text "[]".
            If (json.Equals("[]")) Then
                json = String.Empty
            End If
            ' This sets the value on the loaded dataset; the database write below goes through the
            ' adapter.
            ds.ManagerProcedure(0).json_biddings = json
            adapter = New AuctionAdapter(AMAState.ManProcId)
            adapter.Json = json
            adapter.UpdateToDB()
        End If
        ' Rebuilds the cache from the database by auction id so later reads return what was
        ' stored.
        LoadAuctionJson(adapter.AuctionID.ToString())
    End Sub

    ''' <summary>
    ''' When the setting disables old-section bidding, the second button gets an empty caption;
    ''' otherwise it offers to continue in the old section.
    ''' </summary>
    Private Shared Function GetOldSectionButtonText() As String
        Return (
            If(GARTARO.Settings.CommonSettings.AMASettings.BiddingOldDisable,
            String.Empty,
            "Зарегистрировать торги в старом (текущем) разделе всё равно"
            )
        )
    End Function

    ''' <summary>
    ''' Returns False only when the user picks the second button; OK or any other way of closing the
    ''' dialog returns True.
    ''' </summary>
    Public Shared Function ShowOldSectionNotice() As Boolean
        Dim mes As String
        Dim caption As String
        Dim okButtonText As String
        Dim cancelButtonText As String

        mes = "Раздел торгов, в котором вы хотите зарегистрировать новые торги, в настоящее время устарел." & vbCrLf &
            "Все функции старого раздела реализованы в новом разделе торгов." & vbCrLf &
            "Пожалуйста, зарегистрируйте новые торги в новом разделе!"
        caption = "Направление в новый раздел торгов"
        okButtonText = "ОК"
        cancelButtonText = GetOldSectionButtonText()
        Using _messageBox As CustomMessageBox.FormMessageCustomButtons = New CustomMessageBox.FormMessageCustomButtons(mes, caption, okButtonText, cancelButtonText, "", WinAPIWrapper.GetSystemIcon(MessageBoxIcon.Information), 450, False)
            _messageBox.ShowDialog()
            If _messageBox.CustomButtonResult = CustomMessageBox.CustomButtonResult.Button2 Then
                Return False
            End If
        End Using
        Return True
    End Function

    Public Sub RefreshAuction(ByVal json As String)
        CurrentState.SetAuctionSource(CurrentState.AuctionSourceCache)
    End Sub

    Public Sub ReloadAuction(ByVal json As String)
        ' Needs a cache already in place, because its AuctionID picks the auction that is reloaded
        ' from the database.
        Dim adapter As AuctionAdapter = CurrentState.AuctionSourceCache

        LoadAuctionJson(adapter.AuctionID.ToString())
    End Sub

    Public Function LoadAuctionJson(ByVal auctionId As String) As String
        ' auctionId must be a GUID string, because New Guid throws FormatException on any other
        ' text.
        CurrentState.SetAuctionSource(New AuctionAdapter(New Guid(auctionId)))

        ' Empty JSON becomes the literal "null", so the script side parses null rather than an
        ' empty string.
        If CurrentState.AuctionSourceCache.Json.Equals("") Then CurrentState.AuctionSourceCache.Json = "null"
        Return CurrentState.AuctionSourceCache.Json
    End Function
    ''' <summary>
    ''' Both lookups delegate to the cached adapter and need it to be set, for example by
    ''' LoadAuctionJson.
    ''' </summary>
    Public Function GetKmObject(ByVal id As Guid) As String
        Return CurrentState.AuctionSourceCache.GetKMObject(id)
    End Function
    Public Function GetProcedureData(ByVal id As Guid) As String
        Return CurrentState.AuctionSourceCache.GetProcedureData(id)
    End Function

#Region "Торги по процедуре"


    Public Sub SendTradeMessage(ByVal json As String)
        ' The SaveBidData statistic is sent after the message is posted, so it is skipped if
        ' posting throws.
        OBVEVO.Interop.Elrolor.PostTradeMessage(WorkspaceState.CurrentManagerId, AMAState.ProcedureID, AMAState.DebtorID, AMAState.MainForm, json)
        DoSendStatisticToDatamart(Interop.Datamart.DMStatisticSections.SaveBidData, Nothing)
    End Sub
    ''' <summary>
    ''' Both the stored biddings and the lot table are deserialised with JavaScriptSerializer into
    ''' loose object graphs, handed to DeleteLot on an adapter for the current procedure, and then
    ''' the cache is reloaded by auction id.
    ''' </summary>
    Public Sub RemoveLot(ByVal lot_table As String)
        Dim adapter As AuctionAdapter = CurrentState.AuctionSourceCache
        Dim ds As OBVEVO.Data.ManagerProcedureDS
        ds = OBVEVO.Data.BO.ManagerProcedureBO.GetByManProcId(AMAState.ManProcId)
        If ds.ManagerProcedure.Count > 0 Then
            Dim currentBids = ds.ManagerProcedure(0).json_biddings
            Dim js As New Web.Script.Serialization.JavaScriptSerializer
            Dim descrAuctionOBJ = js.DeserializeObject(currentBids)
            Dim descrLOT = js.DeserializeObject(lot_table)
            adapter = New AuctionAdapter(AMAState.ManProcId)
            adapter.DeleteLot(descrAuctionOBJ, descrLOT)
        End If
        LoadAuctionJson(adapter.AuctionID.ToString())
    End Sub

    Public Sub ShowPublicationDocument()

        Dim ds As OBVEVO.Data.ManagerProcedureDS
        ds = OBVEVO.Data.BO.ManagerProcedureBO.GetByManProcId(AMAState.ManProcId)


        Try
            ' Indexing (0) throws when the lookup returns no rows, which the Catch below reports
            ' as a missing document template.
            Dim document_group_values_row As OBVEVO.Data.DocumentGroupValuesDS.DocumentGroupValuesRow = OBVEVO.Data.BO.DocumentGroupValuesBO.GetByDocumentIdAndActionID(New Guid("{0000284F-0000-0000-0000-000000000000}"), New Guid("{00000474-0000-0000-0000-000000000000}")).DocumentGroupValues(0)
            Dim dialog As New ActionDocumentForm(AMAState.ManProcId, document_group_values_row.action_id, document_group_values_row.document_id, DirectCast(View, Form), True, Guid.Empty, Nothing, "")
            dialog.ShowDialog(DirectCast(View, Form))
        Catch ex As Exception
            Alert.Error("Не найден шаблон документа", ex)
        End Try

    End Sub

    ''' <summary>
    ''' A publication title opens the publication dialog and stops. Otherwise the HTML in
    ''' procedure_name is saved under the procedure folder, converted to .doc and opened. The type
    ''' check uses procId, while the folder comes from AMAState.ManProcId.
    ''' </summary>
    Public Sub ExportDocument(ByVal procedure_name As String, ByVal documentTitle As String, ByVal procId As Guid, ByVal debt As Guid)
        If documentTitle.Equals("Заявка-договор на публикацию") Then
            ShowPublicationDocument()
            Return
        End If

        'Проверка вида ПА, если это процедура публикации и создается положение публикации, то вывести сообщение
        '10     Опубликование объявления
        If OBVEVO.Data.BO.ManagerProcedureBO.GetByManProcId(procId).ManagerProcedure(0).procedure_id.Equals(DBCommon.GetGuid(DBCommon.ManagerProcedureType.PropertyRealization)) Then
            ' For property-realization procedures this title only triggers an information notice,
            ' and the export continues.
            If documentTitle.Equals("Положение о торгах") Then
                Alert.Info(Nothing, "Документ не предусматривает публикацию сообщения о торгах в газете «Коммерсантъ». При необходимости внесите в раздел 9 Положения соответствующую информацию")
            End If
        End If


        Dim folderMnP = OBVEVO.Data.BO.FileStorageBO.GetFolderByManProcId(AMAState.ManProcId, Nothing)

        Dim path As String = System.IO.Path.Combine(folderMnP, documentTitle)

        ' Eight digits of year, month and day in UTC, so exports made on the same day share a base
        ' name.
        Dim time = DateTime.UtcNow.ToString("yyyyMMdd")

        ' A failure here is only logged; the StreamWriter below opens outside its Try and throws
        ' if the folder is missing.
        Try
            If Not System.IO.Directory.Exists(path) Then
                log.DebugFormat("Директория отсутствует. Создаю директорию {0}", path)
                System.IO.Directory.CreateDirectory(path)
            End If
        Catch ex As Exception
            log.DebugFormat("Не удается создать директорию {0}. {1}", path, ex.Message)
        End Try

        Dim de = OBVEVO.Data.BO.DeptorBO.GetById(debt)
        Dim dt = de.Deptor(0)

        Dim fldr = path
        ' Base name is title, debtor name with double quotes removed, and the date. For example,
        ' title T and debtor A "B" give "T A B-" followed by the date.
        Dim bname = String.Format("{0} {1}-{2}", documentTitle,
                              Replace(dt.name, """", ""), time)
        Dim fn = System.IO.Path.Combine(fldr, bname)
        ' DOC
        If System.IO.File.Exists(fn & ".doc") Then
            ' On a name clash the count of matching files is appended in parentheses. If only
            ' bname.doc exists, the count is 1 and the name becomes bname(1); if bname(1).doc also
            ' exists, the count is 2 and the name becomes bname(2).
            Dim year = String.Format("({0})", GetFilesInDirectory(fldr, bname))
            bname = bname & year
            fn = System.IO.Path.Combine(fldr, bname)
        End If
        'HTML
        Dim sw As System.IO.StreamWriter
        ' Append is False, so an existing .html with this name is overwritten, and the text is
        ' written as UTF-8.
        sw = New System.IO.StreamWriter(fn & ".html", False, System.Text.Encoding.UTF8)
        Try
            log.DebugFormat("Начинаю запись в файл {0}", fn & ".html")
            sw.Write(procedure_name)
        Catch ex As Exception
            log.DebugFormat("Неудалось записать данныe в файл {0} {1}", fn & ".html", ex.Message)
            Alert.Error("Не удалось сохранить документ", ex)
            ' Exit Sub still runs Finally, so the writer is disposed before returning.
            Exit Sub
        Finally
            sw.Dispose()
        End Try

        'CONVERT DOC
        If Not OBVEVO.Common.Settings.Instance.AGenerateDocsInHtml Then
            OBVEVO.Reports.BO.ComBO.HtmlToWord(fn & ".html", False, False)
        Else
            System.IO.File.Move(fn & ".html", fn & ".doc")
        End If


        ' Removes the intermediate HTML; after the Move branch it no longer exists.
        If System.IO.File.Exists(fn & ".html") Then
            System.IO.File.Delete(fn & ".html")
        End If
        OBVEVO.Reports.BO.ComBO.OpenWordDocument(fn & ".doc", False, False, False, False, False, "")
    End Sub
    ''' <summary>
    ''' Counts files whose full path contains bname anywhere, so names such as bname(1).doc are
    ''' counted too. The ByRef arguments are read and never changed, and the count is returned as
    ''' text.
    ''' </summary>
    Private Function GetFilesInDirectory(ByRef folder As String, ByRef bname As String) As String
        Dim fileInfos As New List(Of String)()
        Dim CurrentFile As String()
        CurrentFile = System.IO.Directory.GetFiles(folder)

        For i = 0 To CurrentFile.Length - 1
            If CurrentFile(i).Contains(bname) Then
                fileInfos.Add(CurrentFile(i))
            End If
        Next
        Return fileInfos.Count.ToString()
    End Function
#End Region 'Торги по процедуре

End Class
''' <summary>
''' Состояние аукционов по процедуре
''' </summary>
Public Class AuctionViewState : Inherits AdapterDataView

    Public Sub New(view As IView)
        MyBase.New(view)

        ' With the flag False, ClearDataSource drops the cache on each refresh and the next
        ' Adapter read fills it again.
        NotClearCacheWhenRefresh = False
    End Sub

    ''' <summary>
    ''' One field serves both Adapter, which fills it when empty, and AuctionSourceCache, which does
    ''' not.
    ''' </summary>
    Private _auctionSouceCache As AuctionAdapter = Nothing

    Public Overrides ReadOnly Property Adapter As BaseAdapter
        Get
            ' An empty cache is filled with the GetAuctionSouceCache result.
            If _auctionSouceCache Is Nothing Then _auctionSouceCache = GetAuctionSouceCache()
            Return _auctionSouceCache
        End Get
    End Property

    ''' <summary>
    ''' Reading this never fills the cache, so it can return Nothing until Adapter, SetAuctionSource
    ''' or LoadAuctionJson has run.
    ''' </summary>
    Public ReadOnly Property AuctionSourceCache As AuctionAdapter
        Get
            Return _auctionSouceCache
        End Get
    End Property

    Private _notClearCacheWhenRefresh As Boolean
    Public Property NotClearCacheWhenRefresh() As Boolean
        Get
            Return _notClearCacheWhenRefresh
        End Get
        Set(value As Boolean)
            _notClearCacheWhenRefresh = value
        End Set
    End Property

    Public Overrides Sub ClearDataSource()
        If NotClearCacheWhenRefresh Then
            'Не очищаем кеш
        Else
            _auctionSouceCache = Nothing
        End If
    End Sub

    Public Sub SetAuctionSource(ByVal cache As AuctionAdapter)
        _auctionSouceCache = cache
    End Sub

    Private Function GetAuctionSouceCache() As AuctionAdapter

        Return Nothing
    End Function
End Class
End Namespace

Namespace Addresses
''' <summary>
''' Turns a statistic section name into the DMStatisticSections value and passes it to the
''' application's main controller.
''' </summary>
Public Class DataMartStatistic : Implements OBVEVO.Domain.Interfaces.IDataMartStatistic

    ''' <summary>
    ''' Shared by all instances and resolved on the first send.
    ''' </summary>
    Private Shared _controller As ManagerProcedureForms.MainController

    Private Shared ReadOnly Property GetController As ManagerProcedureForms.MainController
        Get
            If _controller Is Nothing Then
                ' Resolved once and kept; DirectCast throws if the base controller instance does
                ' not implement MainController.
                _controller = DirectCast(OBVEVO.UIBase.AMABaseController.Instance, ManagerProcedureForms.MainController)
            End If
            Return _controller
        End Get
    End Property

    Public Sub DoSendStatistic(sectionName As String) Implements OBVEVO.Domain.Interfaces.IDataMartStatistic.DoSendStatistic
        SendStatisticByName(sectionName)
    End Sub

    Public Shared Sub SendStatisticByName(sectionName As String)
        Dim section As Interop.Datamart.DMStatisticSections
        ' Names that do not parse are ignored silently. TryParse is case-sensitive here and also
        ' accepts numeric strings.
        If [Enum].TryParse(sectionName, section) Then
            GetController.DoSendStatisticToDatamart(section, Nothing)
        End If
    End Sub
End Class
End Namespace
