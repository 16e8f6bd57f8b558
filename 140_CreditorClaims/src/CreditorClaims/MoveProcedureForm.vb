' Runs a dialog that lets the user move a manager procedure to another procedure type through a
' web page shown in wbMoveProcedure. The constructor loads the current procedure row and builds
' the list of procedures it can be moved to. On load the form makes itself the page's scripting
' object, so the page can call the public interface methods to fetch JSON (available procedures,
' dates, court names) and to raise alerts. On OK the form runs a page script to read the filled
' form as JSON and stores it in MoveProcedureData. It then sets the dialog result, sends usage
' statistics for certain moves and closes.
Imports System.ComponentModel
Imports Interop.Datamart
Imports Interop.Instruction
Imports OBVEVO.Common
Imports OBVEVO.WebForms.Helpers
Imports OBVEVO.WebForms.Browsers
Imports OBVEVO.WebForms.Interfaces
Imports OBVEVO.ManagerProcedureSerialization
Imports OBVEVO.Data
Imports OBVEVO.Data.BO
Imports Newtonsoft.Json
Imports System.Text

Namespace CreditorClaims
<System.Runtime.InteropServices.ComVisible(True)>
Public Class MoveProcedureForm

    Implements IManagerProcedureMoveExternal(Of ManProcMoveProcedure)

    Private Shared Log As log4net.ILog = log4net.LogManager.GetLogger(GetType(MoveProcedureForm))

    ''' <summary>
    ''' Loaded once in the constructor. It is the source of the manager, debtor and procedure ids
    ''' and of every date that GetDatesForUD reports.
    ''' </summary>
    Private ReadOnly m_currentProcedure As ManagerProcedureDS.ManagerProcedureRow

    ''' <summary>
    ''' Built once in the constructor. GetContentForForm serializes it on every call.
    ''' </summary>
    Private ReadOnly m_procMove As ProcedureSelection

    ''' <summary>
    ''' Cache for GetDatesForUD. Nothing means the dates have not been built yet.
    ''' </summary>
    Private m_procedureDates As ManProcMoveProcedure = Nothing

    Private m_moveProcedureData As ManProcMoveProcedure

    ''' <summary>
    ''' Set only by OkButton from the page's JSON. After a cancel it keeps its previous value, which
    ''' is Nothing for a new form, so callers should read it only when DialogResult is OK.
    ''' </summary>
    Public Property MoveProcedureData As ManProcMoveProcedure
        Get
            Return m_moveProcedureData
        End Get
        Private Set(value As ManProcMoveProcedure)
            m_moveProcedureData = value
        End Set
    End Property

    ''' <summary>
    ''' In design mode both fields are left Nothing, so no data access happens inside the designer.
    ''' </summary>
    Sub New(id As Guid)

        ' Этот вызов является обязательным конструктором Windows Forms.
        InitializeComponent()

        ' Вставьте все инициализирующие действия после вызова InitializeComponent().
        If Me.DesignMode = False Then
            ' Takes the first row of the result. If no procedure has this id, the index throws and
            ' the form is not created.
            m_currentProcedure = ManagerProcedureBO.GetByManProcId(id).ManagerProcedure(0)
            m_procMove = GetProcMoveInfo()
        End If
    End Sub

    ''' <summary>
    ''' Uses only the row's id. The procedure is reloaded from the store, so unsaved changes on the
    ''' passed row are not seen.
    ''' </summary>
    Sub New(manProcRow As ManagerProcedureDS.ManagerProcedureRow)
        Me.New(manProcRow.manproc_id)
    End Sub

    ''' <summary>
    ''' Maps each ItemList from GetProceduresForMove to an AvailableProcedureInfo, with Description
    ''' becoming ProcedureName and Value becoming TypeId. The current type id comes from the row's
    ''' procedure_id.
    ''' </summary>
    Private Function GetProcMoveInfo() As ProcedureSelection
        Dim prMove As New ProcedureSelection
        prMove.CurrentProcedure.TypeId = Me.m_currentProcedure.procedure_id
        Try
            Dim listProcedureMove = ManagerProcedureBO.
                GetProceduresForMove(Me.m_currentProcedure.manager_id,
                                     Me.m_currentProcedure.deptor_id,
                                     Me.m_currentProcedure.procedure_id)
            Dim procList As New List(Of ProcedureSelection.AvailableProcedureInfo)
            For Each procMoveType As ItemList In listProcedureMove
                Dim procType As New ProcedureSelection.AvailableProcedureInfo
                procType.ProcedureName = procMoveType.Description
                procType.TypeId = procMoveType.Value
                procList.Add(procType)
            Next
            prMove.AvailableProcedures = procList
        Catch ex As BOException
            Log.Error("Ошибка при загрузке списка доступных процедур для перевода.", ex)
            ' On a BOException the list is set empty instead of being left unset, so the page
            ' still receives a valid selection with no targets.
            prMove.AvailableProcedures = New List(Of ProcedureSelection.AvailableProcedureInfo)
        End Try

        Return prMove
    End Function

    Public Function GetContentForForm() As String _
        Implements IManagerProcedureMoveExternal(Of ManProcMoveProcedure).GetContentForForm
        Return JsonConvert.SerializeObject(Me.m_procMove)
    End Function

    ''' <summary>
    ''' The order matters. MoveProcedureData must be set before SendMoveProcedureStatistics reads
    ''' it, and DialogResult is set before Close so the caller sees OK.
    ''' </summary>
    Public Sub OkButton() _
        Implements IManagerProcedureMoveExternal(Of ManProcMoveProcedure).OkButton
        Dim js As String =
            CStr(BrowserExtension.InvokeScript(Me.wbMoveProcedure, "return window.getContentFromForm();"))

        Me.MoveProcedureData = JsonConvert.DeserializeObject(Of ManProcMoveProcedure)(js)

        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        SendMoveProcedureStatistics()
        Me.Close()
    End Sub

    ''' <summary>
    ''' Compares the old and new type ids from the page's data with fixed procedure-type GUIDs. For
    ''' example, a move from PropertyRealization to DebtRestructuring sends MoveProcedureRItoRD, and
    ''' a move from DeceasedDebtor to DebtRestructuring sends FZ_FromIsNewRD. Any other pair sends
    ''' nothing.
    ''' </summary>
    Private Sub SendMoveProcedureStatistics()
        Dim isProcedureRI =
                    Me.MoveProcedureData.CurrentProcedureType.TypeId =
                    DBCommon.GetGuid(DBCommon.ManagerProcedureType.PropertyRealization)
        Dim isProcedureFZ =
                    Me.MoveProcedureData.CurrentProcedureType.TypeId =
                    DBCommon.GetGuid(DBCommon.ManagerProcedureType.DeceasedDebtor)
        Dim isNewProcedureRD =
                    Me.MoveProcedureData.NewProcedureType.TypeId =
                    DBCommon.GetGuid(DBCommon.ManagerProcedureType.DebtRestructuring)
        If isProcedureRI AndAlso isNewProcedureRD Then
            DMStatisticSender.Instance.SendStatistic(String.Empty, String.Empty, String.Empty,
                                                     DMStatisticSections.MoveProcedureRItoRD)
        End If
        If isProcedureFZ AndAlso isNewProcedureRD Then
            DMStatisticSender.Instance.SendStatistic(String.Empty, String.Empty, String.Empty,
                                                     DMStatisticSections.FZ_FromIsNewRD)
        End If

    End Sub

    Public Sub CloseButton() _
        Implements IManagerProcedureMoveExternal(Of ManProcMoveProcedure).CloseButton
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    ''' <summary>
    ''' AppendLine ends each sentence on its own line and the empty AppendLine calls add blank
    ''' lines. The last two Append calls join into one final line with no trailing line break.
    ''' </summary>
    Private Function CreateMessageForAlert() As String
        Dim sb = New StringBuilder
        sb.AppendLine("Перевод в процедуру РД повлечёт полное удаление текущей процедуры РИ из LORDATEC.")
        sb.AppendLine("(При необходимости сохранения процедуры РИ в LORDATEC, нужно создавать новую процедуру РД, переводить РИ в РД не нужно)")
        sb.AppendLine()
        sb.AppendLine("Обратите внимание, что в перенесённых из РИ собраниях, формулировки вопросов могут не соответствовать процедуре РД.")
        sb.AppendLine()
        sb.Append("Если в разделе Планирование была настроена синхронизация с Google календарём, ")
        sb.Append("то при следующей синхронизации в LORDATEC могут появиться задачи предыдущей процедуры.")
        Return sb.ToString
    End Function

    Public Sub AlertManProcMoveAgreement() _
        Implements IManagerProcedureMoveExternal(Of ManProcMoveProcedure).AlertManProcMoveAgreement
        Alert.Warning(Me, CreateMessageForAlert, "Условия перевода процедуры")
    End Sub

    ''' <summary>
    ''' Tries three steps in turn: the system's default handler through ShellExecute, then
    ''' iexplore.exe, and finally a warning to the user. Each failed step is logged with the URL and
    ''' the error message.
    ''' </summary>
    Public Sub OpenInstructionURL() _
        Implements IManagerProcedureMoveExternal(Of ManProcMoveProcedure).OpenInstructionURL
        Dim link = InstructionUrlHelper.GetUrl(InstructionUrlIds.ProcedureMove)
        Try
            WinAPIWrapper.ShellExecute(link)
        Catch ex As Exception
            Log.ErrorFormat("Ошибка при открытии инструкции в браузере по умолчанию. URL: {0}, Сообщение об ошибке: {1}",
                            link, ex.Message)
            Try
                Process.Start("iexplore.exe", link)
            Catch ex2 As Exception
                Log.ErrorFormat("Ошибка при открытии инструкции в Internet Explorer. URL: {0}, Сообщение об ошибке: {1}",
                                link, ex2.Message)
                Dim message = New StringBuilder
                message.Append("Произошла ошибка при открытии инструкции в браузере. ")
                message.Append("Попробуйте открыть инструкцию снова или попробуйте выбрать другой браузер ")
                message.Append("в Приложениях по умолчанию.")
                Alert.Warning(Me, message.ToString)
            End Try
        End Try
    End Sub

    Public Sub AlertWarning(message As String) _
        Implements IManagerProcedureMoveExternal(Of ManProcMoveProcedure).AlertWarning
        Alert.Warning(Me, message)
    End Sub
    
    Private Sub FormMoveProcedure_Load(sender As Object, e As EventArgs) _
        Handles MyBase.Load
        ' Set before Navigate so that scripts on the page can reach this form's public methods as
        ' soon as they run.
        wbMoveProcedure.ObjectForScripting = Me

        AddHandler wbMoveProcedure.DocumentCompleted, AddressOf WbMoveProcedureDocumentCompleted
        wbMoveProcedure.Navigate(PathHelper.ManagerProcedureMove)
    End Sub

    Private Sub WbMoveProcedureDocumentCompleted(sender As Object, e As WebBrowserDocumentCompletedEventArgs)
        ' DocumentCompleted can fire more than once for one navigation, for example once per
        ' frame. Removing the handler before adding it keeps exactly one ContextMenuShowing
        ' subscription.
        If wbMoveProcedure.Document Is Nothing Then Return
        ' Подписка на событие необходима для отключения контекстного меню
        RemoveHandler wbMoveProcedure.Document.ContextMenuShowing, AddressOf DocumentContextMenuShowing
        AddHandler wbMoveProcedure.Document.ContextMenuShowing, AddressOf DocumentContextMenuShowing
    End Sub

    ''' <summary>
    ''' Builds the dates once and returns the cached copy on later calls. Each date is formatted as
    ''' dd.MM.yyyy, and a null column becomes an empty string.
    ''' </summary>
    Public Function GetDatesForUD() As String _
        Implements IManagerProcedureMoveExternal(Of ManProcMoveProcedure).GetDatesForUD
        If Me.m_procedureDates Is Nothing Then
            Me.m_procedureDates = New ManProcMoveProcedure

            Dim procDate = Me.m_currentProcedure

            Me.m_procedureDates.BeginFoundation = New ManProcBeginFoundationDoc
            Me.m_procedureDates.BeginFoundation.FoundationType = OBVEVO.Domain.ManagerProcedure.DocumentOnInproductionProcedure.Aforemention
            Me.m_procedureDates.BeginFoundation.DocDate = If(procDate.Isprocedure_startNull,
                                                             "", procDate.procedure_start.ToString("dd.MM.yyyy"))
            Me.m_procedureDates.BeginFoundation.ResoluteDate = If(procDate.Isproc_start_resoluteNull,
                                                                  "", procDate.proc_start_resolute.ToString("dd.MM.yyyy"))

            Me.m_procedureDates.ManagerAssingFoundation = New ManProcAssingFoundationDoc
            Me.m_procedureDates.ManagerAssingFoundation.FoundationType = OBVEVO.Domain.ManagerProcedure.DocumentOnInproductionProcedure.Aforemention
            Me.m_procedureDates.ManagerAssingFoundation.DocDate = If(procDate.Isassigned_manager_dateNull, "", procDate.assigned_manager_date.ToString("dd.MM.yyyy"))
            Me.m_procedureDates.ManagerAssingFoundation.ResoluteDate = If(procDate.Isassigned_manager_resoluteNull, "", procDate.assigned_manager_resolute.ToString("dd.MM.yyyy"))


            ' Takes its dates from the same assigned_manager columns as ManagerAssingFoundation.
            Me.m_procedureDates.DeceasedFoundation = New ManProcDeceasedFoundation
            Me.m_procedureDates.DeceasedFoundation.FoundationType = OBVEVO.Domain.ManagerProcedure.DocumentOnInproductionProcedure.Aforemention
            Me.m_procedureDates.DeceasedFoundation.DocDate = If(procDate.Isassigned_manager_dateNull, "", procDate.assigned_manager_date.ToString("dd.MM.yyyy"))
            Me.m_procedureDates.DeceasedFoundation.ResoluteDate = If(procDate.Isassigned_manager_resoluteNull, "", procDate.assigned_manager_resolute.ToString("dd.MM.yyyy"))

            ' The date and the time both come from next_session_date. A session at 14:30 gives
            ' CourtMeetingTime "14:30", and a null column leaves both values empty.
            Me.m_procedureDates.CourtMeetingDate = If(procDate.Isnext_session_dateNull, "", procDate.next_session_date.ToString("dd.MM.yyyy"))
            Me.m_procedureDates.CourtMeetingTime = If(procDate.Isnext_session_dateNull, "", procDate.next_session_date.ToString("HH:mm"))
            Me.m_procedureDates.FinishDate = If(procDate.Isprocedure_finishNull, "", procDate.procedure_finish.ToString("dd.MM.yyyy"))
        End If
        Return JsonConvert.SerializeObject(Me.m_procedureDates)
    End Function

    ''' <summary>
    ''' Finds the element under the mouse and lets ContextMenuHelper decide. Setting ReturnValue to
    ''' False stops the browser's own context menu for that element.
    ''' </summary>
    Private Sub DocumentContextMenuShowing(ByVal sender As Object, ByVal e As HtmlElementEventArgs)
        Dim doc = TryCast(sender, HtmlDocument)
        If doc IsNot Nothing Then
            Dim element = doc.GetElementFromPoint(e.ClientMousePosition)
            e.ReturnValue = ContextMenuHelper.IsHtmlElementContextMenuAvailable(element)
        End If
    End Sub

    ''' <summary>
    ''' Returns a fixed list of 31 court names as a JSON array of strings, rebuilt on each call.
    ''' </summary>
    Public Function GetCourts() As String Implements IManagerProcedureMoveExternal(Of ManProcMoveProcedure).GetCourts
        Dim courts As String() = {
                "Первый арбитражный апелляционный суд",
                "Второй арбитражный апелляционный суд",
                "Третий арбитражный апелляционный суд",
                "Четвертый арбитражный апелляционный суд",
                "Пятый арбитражный апелляционный суд",
                "Шестой арбитражный апелляционный суд",
                "Седьмой арбитражный апелляционный суд",
                "Восьмой арбитражный апелляционный суд",
                "Девятый арбитражный апелляционный суд",
                "Десятый арбитражный апелляционный суд",
                "Одиннадцатый арбитражный апелляционный суд",
                "Двенадцатый арбитражный апелляционный суд",
                "Тринадцатый арбитражный апелляционный суд",
                "Четырнадцатый арбитражный апелляционный суд",
                "Пятнадцатый арбитражный апелляционный суд",
                "Шестнадцатый арбитражный апелляционный суд",
                "Семнадцатый арбитражный апелляционный суд",
                "Восемнадцатый арбитражный апелляционный суд",
                "Девятнадцатый арбитражный апелляционный суд",
                "Двадцатый арбитражный апелляционный суд",
                "Двадцать первый арбитражный апелляционный суд",
                "Арбитражный суд Волго-Вятского округа",
                "Арбитражный суд Восточно-Сибирского округа",
                "Арбитражный суд Дальневосточного округа",
                "Арбитражный суд Западно-Сибирского округа",
                "Арбитражный суд Московского округа",
                "Арбитражный суд Поволжского округа",
                "Арбитражный суд Северо-Западного округа",
                "Арбитражный суд Северо-Кавказского округа",
                "Арбитражный суд Уральского округа",
                "Арбитражный суд Центрального округа"
                                    }
        Return JsonConvert.SerializeObject(courts)
    End Function


End Class
End Namespace
