' Grid controllers for procedures, procedure templates and documents, each caching its data set
' until ClearDataSource sets the field to Nothing so the next read reloads it.
' ProcedureGridController loads the non-old procedures and gives every row a parent_name.
' ProcedureTemplateController2 turns command names into edit, delete and refresh actions and
' checks the grid selection before running them. It also keeps the most recently constructed
' instance in a shared field. ViewDocumentsController loads documents for the current manager,
' procedure and debtor.
Imports System.IO
Imports OBVEVO.Data
Imports OBVEVO.Data.BO


Namespace CreditorClaims
Public Class ProcedureGridController
    Inherits GridViewState
#Region "Выборка таблици (Procedure)"

    Public Sub New(ByVal view As OBVEVO.UIBase.IView)
        MyBase.New(view)
    End Sub

    ''' <summary>
    ''' Cached procedure set; Nothing means the next DS_Procedure read reloads it from ProcedureBO.
    ''' </summary>
    Private _procedureData As ProcedureDS
    Public Overrides ReadOnly Property DataSource() As System.Data.DataTable
        Get
            Return DS_Procedure.Procedure
        End Get
    End Property

    Public Property DS_Procedure() As ProcedureDS
        Get
            ' CheckFirstLoading runs on every read, before the cache check, not only when loading.
            CheckFirstLoading()
            If _procedureData Is Nothing Then
                _procedureData = ProcedureBO.GetAllExceptOld()
                ' Each row with a parent costs one extra GetById call, so a list with 20 child
                ' rows makes 20 more loads; a row with no parent gets its own name.
                For Each r As ProcedureDS.ProcedureRow In _procedureData.Procedure
                    If Not r.Isparent_idNull Then
                        Dim ps As ProcedureDS = ProcedureBO.GetById(r.parent_id, Nothing)
                        ' Assumes GetById returns at least one row, since row 0 is read without a
                        ' count check.
                        r.parent_name = ps.Procedure(0).name
                    Else
                        r.parent_name = r.name
                    End If
                Next
            End If
            Return _procedureData
        End Get
        Set(ByVal Value As ProcedureDS)
            ' An assigned data set is returned as-is, without the parent_name fill the getter
            ' performs on load.
            _procedureData = Value
        End Set
    End Property
    Public Overrides Sub ClearDataSource()
        _procedureData = Nothing
    End Sub
    Public Overrides ReadOnly Property IndexColumnName() As String
        Get
            Return "procedure_id"
        End Get
    End Property

#End Region
End Class
Public Class ProcedureTemplateController2 : Inherits GridViewBase
    ''' <summary>
    ''' Shared across the application; each constructor call overwrites it, so it holds whichever
    ''' controller was created last.
    ''' </summary>
    Private Shared _ProcedureTplController As ProcedureTemplateController2 = Nothing
    Public Sub New(ByVal view As OBVEVO.UIBase.IView)
        MyBase.New(view)

        _ProcedureTplController = Me
    End Sub
    Public Shared Property ProcedureTplControllerInstance() As ProcedureTemplateController2
        Get
            Return _ProcedureTplController
        End Get
        Set(ByVal value As ProcedureTemplateController2)
            _ProcedureTplController = value
        End Set
    End Property
    Public Shared Sub CreateInstance(ByVal view As OBVEVO.UIBase.IView)
        ' The constructor already stores Me in the field, so afterwards it points to this new
        ' object.
        _ProcedureTplController = New ProcedureTemplateController2(view)
    End Sub
    Public Overrides Function EnabledCommand( _
ByVal command As String) As Boolean
        ' True is returned only for the matched cases below; every other command takes its answer
        ' from the base class.
        Dim result As Boolean = True
        Select Case command
            Case "EditTplProcedure", "DClick", "BEnter"
                ' Editing needs exactly one selected row and is gated by the same IsCanDelProcTpl
                ' permission as deletion.
                result = Me.AMAState.IsSingle AndAlso Me.AMAState.IsCanDelProcTpl
            Case "DeleteTplProcedure", "BDelete"
                ' Deletion accepts any non-empty selection, so several templates can be removed in
                ' one command.
                result = Me.AMAState.IsHasSelection AndAlso Me.AMAState.IsCanDelProcTpl
            Case Else
                Return MyBase.EnabledCommand(command)
        End Select
        Return result
    End Function
    Public Overrides Function CheckedCommand(ByVal command As String) As Boolean

       

        Return MyBase.CheckedCommand(command)
    End Function
    Public Overrides Sub DoCommand(ByVal command As String)
        ' Disabled commands return without any message, because nothing runs unless EnabledCommand
        ' agrees.
        If EnabledCommand(command) Then
            ' The Finally block restores the default cursor even after an error; errors are shown
            ' in a box and not rethrown.
            OBVEVO.Common.GAppContext.Instance.MainForm.Cursor = System.Windows.Forms.Cursors.WaitCursor
            Try

                Select Case command
                    Case "EditTplProcedure", "DClick", "BEnter"
                        EditTemplateProcedure()
                    Case "DeleteTplProcedure", "BDelete"
                        DeleteTemplateProcedure()
                    Case "RefreshProcedureTplList"
                        RefreshMainList()
                    ' Matched on purpose with an empty body, so this command is swallowed and not
                    ' passed to the base class.
                    Case "CreateSectionMenu"
                    Case Else
                        MyBase.DoCommand(command)
                End Select

            Catch e As Exception
                OBVEVO.Common.Alert.ShowErrorBox(e)
            Finally
                OBVEVO.Common.GAppContext.Instance.MainForm.Cursor = System.Windows.Forms.Cursors.Default
            End Try
        End If
    End Sub
#Region "Action list actions"
    Public Class ProcedureTemplateActions
        Public Shared EditAction As New OBVEVO.UIBase.Action( _
           "EditTplProcedure", "Свойства шаблона процедуры", "edit.gif")
        Public Shared DeleteAction As New OBVEVO.UIBase.Action( _
                   "DeleteTplProcedure", "Удалить шаблон процедуры", "del.gif")
        Public Shared RefreshAction As New OBVEVO.UIBase.Action( _
        "RefreshProcedureTplList", "Обновить", "refresh.gif")
    End Class
    Public Shared ReadOnly Property PanelActions() As MenuItem2()
        Get
            ' A new array is built on each read; the Action objects inside are the shared ones
            ' from ProcedureTemplateActions.
            Return New MenuItem2() { _
                           New MenuItem2(ProcedureTemplateActions.EditAction, ActionVisibility.Group), _
                New MenuItem2(ProcedureTemplateActions.DeleteAction, ActionVisibility.Group), _
           New MenuItem2(ProcedureTemplateActions.RefreshAction, ActionVisibility.Group)}
        End Get
    End Property
    Public Overrides ReadOnly Property ToolbarActions() As OBVEVO.UIBase.Action()
        Get
            Return New OBVEVO.UIBase.Action() {ProcedureTemplateActions.EditAction, ProcedureTemplateActions.DeleteAction}
        End Get
    End Property
    Public Overrides ReadOnly Property PopupActions() As OBVEVO.UIBase.Action()
        Get
            Return New OBVEVO.UIBase.Action() {ProcedureTemplateActions.EditAction, ProcedureTemplateActions.DeleteAction}
        End Get
    End Property
    Public Overrides ReadOnly Property PrintActions() As OBVEVO.UIBase.Action()
        Get
            Return New OBVEVO.UIBase.Action() {ActionDefinitions.GridReportAction, ActionDefinitions.GridReportWordAction}
        End Get
    End Property
    Public Overrides ReadOnly Property GridActions() As OBVEVO.UIBase.Action()
        Get
            Return New OBVEVO.UIBase.Action() {ProcedureTemplateActions.RefreshAction}
        End Get
    End Property
#End Region

#Region "Databinding methods"
    ''' <summary>
    ''' Passing Guid.Empty as Id makes the form create a new template, and only that case is
    ''' reported to the datamart after OK.
    ''' </summary>
    Private Overloads Sub EditProcedure(ByVal Id As Guid, ByVal ParentId As Guid)
        ' Id = uid процедуры для правки (Guid.Empty, если новая)
        ' ParentId = Id родительской процедуры

        ' Вызов формы
        Dim fp As New ProcedureTemplatePropertiesForm(Id, ParentId, AMAState.GridContentView.DataSource)
        If fp.ShowDialog = Windows.Forms.DialogResult.OK Then
            ' Goes back through DoCommand, so the refresh runs only if the base class enables
            ' "Refresh".
            DoCommand("Refresh")
            If Id = Guid.Empty Then
                DoSendStatisticToDatamart(Interop.Datamart.DMStatisticSections.CreatingCustomProcedureTemplate, Nothing)
            End If
        End If
    End Sub
    Private Sub EditTemplateProcedureCall()
        ' Creates a new template whose parent is the current row's procedure.
        Me.EditProcedure(Guid.Empty, CType(AMAState.CurrentRow, ProcedureDS.ProcedureRow).procedure_id)
    End Sub
    Private Sub EditTemplateProcedure()
        ' Вызов формы
        Dim r As ProcedureDS.ProcedureRow = CType(AMAState.SelectedRows(0), ProcedureDS.ProcedureRow)
        If Not r Is Nothing Then
            If Not r.Isparent_idNull Then
                Me.EditProcedure(r.procedure_id, r.parent_id)
            Else
                ' A root template gets Guid.Empty as its parent id.
                Me.EditProcedure(r.procedure_id, Guid.Empty)
            End If
        End If
    End Sub
#End Region
#Region "Command methods"
    Private Sub DeleteTemplateProcedure()
        ' Only rows marked custom are looked at; selected non-custom templates are skipped without
        ' any note in the log.
        If OBVEVO.Common.Alert.YesNo(CType(AMAState, TemplateState2).FormActionTemplate, "Вы уверены, что хотите удалить шаблон процедуры?") Then
            ' Set once any template is deleted, so the list is refreshed only when something
            ' changed.
            Dim s1 As Boolean = False

            ' Создание временного файла ( логов)
            Dim logFileName As String = Path.GetTempFileName()
            Try

            ' Установка признаков
            Dim flag1 As Boolean = False
            ' Refusal messages go to a temporary file, which is shown or read back after the loop.
            Dim sw1 As New StreamWriter(logFileName)
            Dim cnt1 As Integer = 0
            Try
            ' Цикл по всем выделенным шаблонам
            For Each r As ProcedureDS.ProcedureRow In Me.AMAState.SelectedRows
                ' Проверка шаблона
                If r.custom Then
                    Dim rs As ManagerProcedureDS = OBVEVO.Data.BO.ManagerProcedureBO.GetByProcedureId(r.procedure_id)
                    ' A template that manager procedures still use is kept, and the names of those
                    ' procedures are listed, numbered from 1.
                    If rs.ManagerProcedure.Count > 0 Then
                        ' Если на основе шаблона созданы процедуры, удаление невозможно
                        sw1.WriteLine("Удаление шаблона процедуры """ & r.name & """ невозможно, поскольку на его основе созданы процедуры по следующим предприятиям:")
                        Dim j1 As Integer = 1
                        For Each r1 As ManagerProcedureDS.ManagerProcedureRow In rs.ManagerProcedure
                            sw1.WriteLine(j1 & ". " & r1.d_name)
                            j1 += 1
                        Next
                        sw1.WriteLine()
                        flag1 = True
                        cnt1 += 1
                    Else
                        ' Удаление данных
                        ProcedureBO.Delete(r.procedure_id)
                        s1 = True
                    End If
                End If
            Next
            Finally
                ' The writer is closed before the file is read below; the StreamReader and the log
                ' form open the same path.
                sw1.Close()
            End Try

           
            If s1 Then DoCommand("Refresh")

            ' Вывод сообщения об ошибках
            If flag1 Then
                ' For example, two refused templates open the log viewer form, while one refused
                ' template shows its text in a warning box.
                If cnt1 > 1 Then
                    Dim fl1 As New OBVEVO.Common.FormViewLog("Удаление шаблона процедуры", logFileName, False)
                    fl1.ShowDialog()
                Else
                    Dim sr1 As New StreamReader(logFileName)
                    OBVEVO.Common.Alert.Warning(CType(Me.AMAState, TemplateState2).FormActionTemplate, sr1.ReadToEnd())
                    sr1.Close()
                End If
            End If
            Finally
                ' The temporary file is removed even when the deletion loop or the display throws.
                File.Delete(logFileName)
            End Try
        End If

    End Sub
    Private Sub RefreshMainList()
        DoCommand("Refresh")
    End Sub
#End Region

End Class
Public Class ViewDocumentsController
    Inherits GridViewState
    Private _documentsData As ViewDocumentsDS
    ''' <summary>
    ''' Shared by every instance; in this file it is only stored and returned through
    ''' LastCurrentRow2.
    ''' </summary>
    Private Shared dd_ss2 As ViewDocumentsDS.ViewDocumentsRow = Nothing

    Public Sub New(ByVal view As OBVEVO.UIBase.IView)
        MyBase.New(view)
    End Sub
    Public Shared Property LastCurrentRow2() As ViewDocumentsDS.ViewDocumentsRow
        Get
            Return dd_ss2
        End Get
        Set(ByVal Value As ViewDocumentsDS.ViewDocumentsRow)
            dd_ss2 = Value
        End Set
    End Property
    Public ReadOnly Property CurrentRow2() As ViewDocumentsDS.ViewDocumentsRow
        Get
            ' Casts the grid's current row to a documents row.
            Return CType(Me.AMAState.CurrentRow, ViewDocumentsDS.ViewDocumentsRow)
        End Get
    End Property
    Public Overrides ReadOnly Property DataSource() As System.Data.DataTable
        Get
            Return Me.DS_Documents.ViewDocuments
        End Get
    End Property
    Public ReadOnly Property DS_Documents() As ViewDocumentsDS
        Get
            If _documentsData Is Nothing Then
                ' The manager, procedure and debtor ids are read only when loading, so showing
                ' data for new ids needs ClearDataSource first.
                _documentsData = ViewDocumentsBO.GetByAction(WorkspaceState.CurrentManagerId, Me.AMAState.ProcedureID, Me.AMAState.DebtorID)
            End If
            Return _documentsData
        End Get
    End Property
    Public Overrides Sub ClearDataSource()
        _documentsData = Nothing
    End Sub
    Public Overrides ReadOnly Property IndexColumnName() As String
        Get
            ' Key column used to identify document rows in the grid.
            Return "dd_document_id"
        End Get
    End Property
    Public Overrides ReadOnly Property AMAFilterType() As AMAFilterTypes
        Get
            ' The documents grid uses the AccountingOutcome filter type.
            Return AMAFilterTypes.AccountingOutcome
        End Get
    End Property
End Class
End Namespace
