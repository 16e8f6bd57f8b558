' Drives a grid view whose document dialogs and Excel export report usage to Google Analytics
' under the "Имущество гражданина" category. DoCommand opens a service instruction and passes
' unhandled commands to GridViewBase. OpenDocumentForm resolves a template's action for the
' current procedure, shows ActionEditForm, and attaches a click handler that logs an event.
' ExportHtmlToExcel writes HTML to a temp file, converts it through ComBO and opens the result. A
' shared field holds the most recently created controller.
Imports OBVEVO.Common
Imports OBVEVO.UIBase
Imports OBVEVO.Data
Imports OBVEVO.Data.DBCommon
Imports OBVEVO.Data.BO
Imports System.ComponentModel
Imports OBVEVO.Reports
Imports OBVEVO.Reports.BO
Imports OBVEVO.Analytics

Namespace ManagerProcedureForms
Public Class PersonalItemController
    Inherits GridViewBase


    Private Const InventoryTemplateId As String = "{000001BD-0000-0000-0000-000000000000}"
    Private Const ValuationDecisionTemplateId As String = "{000001E0-0000-0000-0000-000000000000}" 'Решение об оценке имущества гражданина

    Private ReadOnly _log As log4net.ILog = log4net.LogManager.GetLogger(GetType(PersonalItemController))
    Private ReadOnly _optimizationLog As log4net.ILog = OptimizationLog.Log

#Region "Обязательные перегрузки и функции"

    ''' <summary>
    ''' Both the constructor and CreateInstance overwrite this field, so
    ''' PersonalItemControllerInstance returns the last controller constructed.
    ''' </summary>
    Private Shared _instance As PersonalItemController = Nothing

    Public Shared Sub CreateInstance(view As IView)
        _instance = New PersonalItemController(view)
    End Sub


    Sub New(ByVal view As IView)
        MyBase.New(view)
        _instance = Me
    End Sub


    Public Shared Property PersonalItemControllerInstance() As PersonalItemController
        Get
            Return _instance
        End Get
        Set(value As PersonalItemController)
            _instance = value
        End Set
    End Property

    Public Overrides Function EnabledCommand(ByVal command As String) As Boolean
        Return MyBase.EnabledCommand(command)
    End Function

    ''' <summary>
    ''' A disabled command does nothing and leaves the cursor alone. For enabled commands, the
    ''' Finally block restores the default cursor even on the Exit Sub paths, and any exception is
    ''' shown in an error box instead of propagating.
    ''' </summary>
    Public Overrides Sub DoCommand(ByVal command As String)
        If EnabledCommand(command) Then
            GAppContext.Instance.MainForm.Cursor = Cursors.WaitCursor
            Try

                If command.StartsWith(CommandNames5.FillFromOldCommand) Then

                    Exit Sub
                End If

                Select Case command

                    Case "ServiceInstruction"

                        ' Process.Start with a URL relies on the shell to open it with the default
                        ' handler.
                        Process.Start(Interop.Instruction.InstructionUrlHelper.GetUrl(Interop.Instruction.InstructionUrlIds.InventoryCitizen))
                        Exit Sub



                    Case Else
                        MyBase.DoCommand(command)

                End Select

            Catch ex As Exception
                Alert.ShowErrorBox(ex, Nothing)
            Finally
                GAppContext.Instance.MainForm.Cursor = Cursors.Default
            End Try
        End If
    End Sub

    Public Overrides Sub DoCommand(ByVal command As String, ByVal argument As Object)
        If Not EnabledCommand(command) Then Exit Sub
        GAppContext.Instance.MainForm.Cursor = Cursors.WaitCursor
        Try
            Select Case command
                Case "LClick"
                    Dim cell = DirectCast(argument, Xceed.Grid.DataCell)
                Case Else
                    MyBase.DoCommand(command)
            End Select
        Catch ex As Exception
            Alert.ShowErrorBox(ex, Nothing)
        Finally
            GAppContext.Instance.MainForm.Cursor = Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' Обязательная перегрузка. Массив действий контекстного меню.
    ''' </summary>
    ''' <remarks></remarks>
    Public Overrides ReadOnly Property PopupActions() As OBVEVO.UIBase.Action()
        Get
            ' An empty array means the grid offers no context-menu actions.
            Return New OBVEVO.UIBase.Action() {}
        End Get
    End Property

    ''' <summary>
    ''' Текущее состояние
    ''' </summary>
    ''' <remarks></remarks>
    Private ReadOnly Property CurrentState() As PersonalItemViewState
        Get
            ' Throws InvalidCastException if the current content view state is not a
            ' PersonalItemViewState.
            Return DirectCast(AMAState.ContentView.ContentViewState, PersonalItemViewState)
        End Get
    End Property
#End Region

#Region "Подготовка печатной формы"

    Public Sub OpenDocumentForm(ByVal idTemplate As String)

        Dim mForm As Form = Nothing

        Try

            ' The first ActionDocument for the current procedure and template supplies the
            ' action_id. The first DocumentGroupValues row for that pair feeds the form. A
            ' malformed template GUID or missing rows throw, and the catch reports them as a
            ' missing template.
            Dim lDocGroupValSet = DocumentGroupValuesBO.GetByDocumentIdAndActionID(New Guid(idTemplate), ActionDocumentBO.GetByDocumentAndProcedure(AMAState.ProcedureID, New Guid(idTemplate)).ActionDocument(0).action_id)
            Dim lDocGroupVal = lDocGroupValSet.DocumentGroupValues(0)

            mForm = New ActionEditForm(AMAState.ManProcId, lDocGroupVal.action_id, lDocGroupVal.document_id, CType(View, Form), True, Nothing, Nothing, "")

            ' Only these two templates get an analytics handler; any other template opens with
            ' none.
            If idTemplate = "{000001BD-0000-0000-0000-000000000000}" Then
                AddHandler DirectCast(mForm, ActionEditForm).btnOpen.Click, AddressOf PrepareDocBtnOpenClick1
            End If
            If idTemplate = "{000001E0-0000-0000-0000-000000000000}" Then

                AddHandler DirectCast(mForm, ActionEditForm).btnOpen.Click, AddressOf PrepareDocBtnOpenClick2
            End If
            mForm.ShowDialog(CType(View, Form))

        Catch ex As Exception
            Alert.Error("Не найден шаблон документа", ex, Nothing)
        Finally
            ' mForm is still Nothing if the lookups above failed, so nothing is disposed then.
            ' Removing a handler that was never attached does nothing, so both removals can run
            ' whichever template was opened.
            If (Not mForm Is Nothing) Then
                RemoveHandler DirectCast(mForm, ActionEditForm).btnOpen.Click, AddressOf PrepareDocBtnOpenClick1
                RemoveHandler DirectCast(mForm, ActionEditForm).btnOpen.Click, AddressOf PrepareDocBtnOpenClick2
                mForm.Dispose()
            End If

        End Try
    End Sub


    Public Sub ExportHtmlToExcel(ByVal html As String)
        ' GetTempFileName creates an empty file. The writer opens it with append set to False, so
        ' the HTML replaces its contents as UTF-8 through a 64 KB buffer.
        Dim fileName = IO.Path.GetTempFileName

        _optimizationLog.InfoFormat("Начали запись файла {0}", fileName)
        Dim url As String
        Using fStream = New IO.StreamWriter(fileName, False, System.Text.Encoding.UTF8, 65536)
            fStream.Write(html)
        End Using

        _optimizationLog.InfoFormat("Завершили запись файла {0}", fileName)

        _optimizationLog.InfoFormat("Начали конвертицию файла в Excel {0}", fileName)

        ' HtmlToExcel returns the path to open. Exceptions from writing or converting are not
        ' caught here and reach the caller.
        url = ComBO.HtmlToExcel(fileName, 56)

        ' When the converter returns the same path, the temp file is kept because it is then the
        ' file to open. A failed delete is only logged as a warning.
        If Not String.Equals(url, fileName, StringComparison.OrdinalIgnoreCase) Then
            Try
                IO.File.Delete(fileName)
            Catch ex As Exception
                _log.Warn(String.Format("Не удалось удалить временный файл {0}", fileName), ex)
            End Try
        End If

        _optimizationLog.InfoFormat("Завершили конвертицию файла в Excel {0}", fileName)

        _optimizationLog.InfoFormat("Начали открытие файла в Excel {0}", url)

        ' explorer.exe opens the path with whatever application is registered for it.
        Process.Start(New ProcessStartInfo("explorer.exe", url))

        _optimizationLog.InfoFormat("Завершили открытие файла в Excel {0}", url)

        GAMB_1908_6_5401_PosleSozdaniyaSpiskaVZayaveNetSsilki()
    End Sub


    Public Function GetProcedureTypeName(ByVal procedureId As Guid) As String
        Dim PresentPRocedureType As DBCommon.ManagerProcedureType = DBCommon.GetProcedureType(procedureId, Nothing)
        Return DBCommon.GetShortCurrentProcedureName(PresentPRocedureType)

    End Function

    Public Function IsRestrictedProcedure() As Boolean


        Dim procedures As ManagerProcedureDS = ManagerProcedureBO.GetByManProcId(AMAState.ManProcId)

        ' OrElse stops at a matching procedure_id, so p_parent_id is read only when the procedure
        ' itself is not PropertyRealization. With no rows, index 0 throws.
        If procedures.ManagerProcedure(0).procedure_id.Equals(DBCommon.GetGuid(ManagerProcedureType.PropertyRealization)) OrElse procedures.ManagerProcedure(0).p_parent_id.Equals(DBCommon.GetGuid(ManagerProcedureType.PropertyRealization)) Then
            Return True
        End If
        Return False
    End Function


    Private Sub PrepareDocBtnOpenClick1(ByVal sender As Object, ByVal e As EventArgs)
        ' The procedure type's short name is the analytics label; the valuation-decision handler
        ' below sends a fixed label instead.
        GoogleAnalytics.Instance().SendAction("Имущество гражданина", "Опись имущества гражданина",
                                    GetProcedureTypeName(AMAState.ProcedureID))
    End Sub

    Private Sub PrepareDocBtnOpenClick2(ByVal sender As Object, ByVal e As EventArgs)
        GoogleAnalytics.Instance().SendAction("Имущество гражданина", "Решение об оценке имущества гражданина", "РИ")
    End Sub


    Private Sub GAMB_1908_6_5401_PosleSozdaniyaSpiskaVZayaveNetSsilki()

        GoogleAnalytics.Instance().SendAction("Имущество гражданина", "Открыть список в Excel",
                                    GetProcedureTypeName(AMAState.ProcedureID))

    End Sub

#End Region
End Class
End Namespace
