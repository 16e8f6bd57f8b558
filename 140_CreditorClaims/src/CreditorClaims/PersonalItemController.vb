' Controls the citizen property grid view: it handles toolbar and grid commands, opens document
' template dialogs, exports HTML to Excel and sends usage events to Google Analytics. One shared
' instance is kept in _instance. Every constructor call sets it, so the static property returns
' the most recently created controller. Commands show a wait cursor while running and route
' unhandled ids to the base controller. Any exception is shown in an error box.
Imports log4net
Imports OBVEVO.UIBase
Imports OBVEVO.Common
Imports OBVEVO.Domain.ManagerProcedureTeam
Imports OBVEVO.Data
Imports OBVEVO.Analytics
Imports Xceed.Grid

Namespace CreditorClaims
    Public Class PersonalItemController
        Inherits GridViewBase

        ''' <summary>
        ''' ShowDocumentDialog compares these ids as exact strings, so a caller must pass them in
        ''' this same braced, upper-case form for the analytics handlers to attach.
        ''' </summary>
        Private Const PropertyInventoryDocumentId As String = "{000001BD-0000-0000-0000-000000000000}"
        Private Const PropertyAssessmentDocumentId As String = "{000001E0-0000-0000-0000-000000000000}"

#Region " Fields "
        ''' <summary>
        ''' Логгер
        ''' </summary>
        Private ReadOnly log As ILog = LogManager.GetLogger(GetType(PersonalItemController))

        ''' <summary>
        ''' Вспомогательный журнал записи событий 
        ''' используется для отладки и поиска проблемных участков кода,
        ''' если исключений не возникает, а работает код не корректно
        ''' </summary>
        Private ReadOnly casLog As ILog = OptimizationLog.Log

        ''' <summary>
        ''' Shared across the process and overwritten by both CreateInstance and the constructor.
        ''' </summary>
        Private Shared _instance As PersonalItemController = Nothing

#End Region


#Region "Constructors"

        Public Shared Sub CreateInstance(view As IView)
            ' The constructor already stores the new object, so this assignment repeats it with
            ' the same value.
            _instance = New PersonalItemController(view)
        End Sub

        Public Sub New(view As IView)
            MyBase.New(view)
            _instance = Me
        End Sub

        Public Shared Property PersonalItemControllerInstance As PersonalItemController
            Get
                Return _instance
            End Get
            Set(value As PersonalItemController)
                _instance = value
            End Set
        End Property
#End Region

#Region "State"
        Private ReadOnly Property CurrentState As ContentViewState2
            Get
                ' Throws InvalidCastException when the content view state is of another type.
                Return CType(AMAState.ContentView.ContentViewState, ContentViewState2)
            End Get
        End Property
#End Region

#Region "Команды"

        ''' <inheritdoc/>
        Public Overrides Function EnabledCommand(actionId As String) As Boolean
            Return MyBase.EnabledCommand(actionId)
        End Function

        ''' <inheritdoc/>
        Public Overrides Sub DoCommand(actionId As String)
            ' Disabled commands are ignored silently, without changing the cursor.
            If EnabledCommand(actionId) Then
                GAppContext.Instance.MainForm.Cursor = Cursors.WaitCursor
                Try
                    ' Any id that starts with FillFromOld is swallowed here. The Finally block
                    ' still restores the cursor because Return leaves through it.
                    If actionId.StartsWith(CommandIds.FillFromOld) Then
                        Return
                    End If
                    Select Case actionId
                        Case "ServiceInstruction"
                            ' Opens the instruction address through the shell, which launches the
                            ' default handler for it.
                            Process.Start(Interop.Instruction.InstructionUrlHelper.GetUrl(Interop.Instruction.InstructionUrlIds.CitizenProperty))

                        Case Else
                            ' Any id not handled here goes to the base controller.
                            MyBase.DoCommand(actionId)
                    End Select
                Catch exc As Exception
                    Alert.ShowErrorBox(exc)
                Finally
                    GAppContext.Instance.MainForm.Cursor = Cursors.Default
                End Try
            End If
        End Sub
        ''' <inheritdoc/>
        Public Overrides Sub DoCommand(actionId As String, params As Object)
            If EnabledCommand(actionId) Then
                GAppContext.Instance.MainForm.Cursor = Cursors.WaitCursor
                Try
                    Select Case actionId
                        Case "LClick"
                            ' If params is not a DataCell, the cast throws and the error box
                            ' below reports it.
                            Dim TD As DataCell = CType(params, DataCell)

                        Case Else
                            ' Falls back to the one-argument base overload, so params is not
                            ' passed on.
                            MyBase.DoCommand(actionId)
                    End Select
                Catch exc As Exception
                    Alert.ShowErrorBox(exc)
                Finally
                    GAppContext.Instance.MainForm.Cursor = Cursors.Default
                End Try
            End If
        End Sub

        Public Overrides ReadOnly Property PopupActions As Action()
            Get
                ' Each read returns a new empty array, so the view shows no popup actions.
                Return New Action() {}

            End Get
        End Property
        Public Sub ShowDocumentDialog(documentId As String)

            Dim docForm As ActionDocumentForm = Nothing
            Try

                ' A documentId that is not a valid GUID throws here and ends in the same
                ' template-not-found alert as a failed lookup.
                Dim documentGuid As New Guid(documentId)
                Dim shab = BO.ActionDocumentBO.GetByDocumentAndProcedure(AMAState.ProcedureID, documentGuid)
                ' Only the first action document and the first group values row are used. An empty
                ' result throws on the index, and the Catch reports it.
                Dim actiolId As Guid = shab.ActionDocument(0).action_id
                Dim groupValuesRow As DocumentGroupValuesDS.DocumentGroupValuesRow = BO.DocumentGroupValuesBO.GetByDocumentIdAndActionID(documentGuid, actiolId).DocumentGroupValues(0)
                docForm = New ActionDocumentForm(AMAState.ManProcId, groupValuesRow.action_id, groupValuesRow.document_id, CType(View, Form))
                Select Case documentId
                    Case PropertyInventoryDocumentId
                        ' Each button click then also sends an analytics event, alongside the
                        ' form's own handling.
                        AddHandler docForm.btnOpen.Click, AddressOf AfterOpen
                    Case PropertyAssessmentDocumentId
                        AddHandler docForm.btnOpen.Click, AddressOf AfterRR
                End Select
                docForm.ShowDialog(CType(View, Form))

            Catch ex As Exception
                Alert.Error("Не найден шаблон документа", ex)

            Finally
                If docForm IsNot Nothing Then
                    ' Both handlers are removed whichever one was added; removing one that was
                    ' never attached has no effect.
                    RemoveHandler docForm.btnOpen.Click, AddressOf AfterOpen
                    RemoveHandler docForm.btnOpen.Click, AddressOf AfterRR
                    docForm.Dispose()
                End If
            End Try

        End Sub

        Public Sub OpenHtmlInExcel(ByVal html As String)
            ' GetTempFileName creates an empty file, which is then overwritten with the HTML as
            ' UTF-8.
            Dim tempHtmlPath As String = IO.Path.GetTempFileName()
            casLog.InfoFormat("Начали запись файла {0}", tempHtmlPath)
            Using SW As New IO.StreamWriter(tempHtmlPath, False, Text.Encoding.UTF8, 65536)
                SW.Write(html)
            End Using
            casLog.InfoFormat("Завершили запись файла {0}", tempHtmlPath)
            casLog.InfoFormat("Начали конвертицию файла в Excel {0}", tempHtmlPath)
            Dim excelPath As String
            ' The converter may return the same path it was given, so the temporary file is
            ' deleted only when a different file comes back.
            excelPath = OBVEVO.Reports.BO.ComBO.HtmlToExcel(tempHtmlPath, 56)
            If Not String.Equals(excelPath, tempHtmlPath, StringComparison.OrdinalIgnoreCase) Then
                Try
                    IO.File.Delete(tempHtmlPath)
                Catch ex As Exception
                    ' A failed delete is only logged, so the export still opens.
                    log.Warn(String.Format("Не удалось удалить временный файл {0}", tempHtmlPath), ex)
                End Try
            End If
            casLog.InfoFormat("Завершили конвертицию файла в Excel {0}", tempHtmlPath)
            casLog.InfoFormat("Начали открытие файла в Excel {0}", excelPath)
            ' Passing the path to explorer.exe opens it with whatever application the shell
            ' associates with its extension.
            Process.Start(New ProcessStartInfo("explorer.exe", excelPath))
            casLog.InfoFormat("Завершили открытие файла в Excel {0}", excelPath)
            SendToGoogleAnalyticsOpenExcel()
        End Sub
        Public Function GetProcedureShortName(ProcedureId As Guid) As String
            ' Resolves the procedure type first, then maps it to the short name used as the
            ' analytics label.
            Return DBCommon.GetShortCurrentProcedureName(DBCommon.GetProcedureType(ProcedureId, Nothing))
        End Function
        Public Function IsManagerProcedureOfType() As Boolean
            Dim manProcRow As ManagerProcedureDS = BO.ManagerProcedureBO.GetByManProcId(AMAState.ManProcId)
            ' Returns True when the procedure itself or its parent is of the property realization
            ' type. ManagerProcedure(0) throws when the current manager procedure has no row.
            If manProcRow.ManagerProcedure(0).procedure_id.Equals(DBCommon.GetGuid(DBCommon.ManagerProcedureType.PropertyRealization)) OrElse manProcRow.ManagerProcedure(0).p_parent_id.Equals(DBCommon.GetGuid(DBCommon.ManagerProcedureType.PropertyRealization)) Then
                Return True
            Else
                Return False
            End If
        End Function
#Region "Private - Google Analytics Management Methods"
        Private Sub AfterOpen(sender As Object, e As EventArgs)
            GoogleAnalytics.Instance.SendAction("Имущество гражданина", "Опись имущества гражданина", GetProcedureShortName(AMAState.ProcedureID))
        End Sub
        Private Sub AfterRR(sender As Object, e As EventArgs)
            ' Unlike the other events, this one uses the fixed label "РИ" rather than the
            ' procedure short name.
            GoogleAnalytics.Instance.SendAction("Имущество гражданина", "Решение об оценке имущества гражданина", "РИ")
        End Sub

        Private Sub SendToGoogleAnalyticsOpenExcel()
            GoogleAnalytics.Instance.SendAction("Имущество гражданина", "Открыть список в Excel", GetProcedureShortName(Me.AMAState.ProcedureID))
        End Sub

#End Region

#End Region

    End Class

    ''' <summary>
    ''' Adds nothing to AdapterDataView; CurrentState casts the content view state to this type.
    ''' </summary>
    Public Class ContentViewState2
        Inherits AdapterDataView

        Public Sub New(view As IView)
            MyBase.New(view)
        End Sub
    End Class
End Namespace
