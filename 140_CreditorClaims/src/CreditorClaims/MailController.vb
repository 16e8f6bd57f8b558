Imports OBVEVO.UIBase
Imports OBVEVO.Common
Imports MailRegistryForms
Imports Action = OBVEVO.UIBase.Action

Namespace CreditorClaims

''' <summary>
''' Связующий контроллер раздела
''' </summary>
Public Class MailController
    Inherits GridViewBase

#Region "Шаблон Singleton"

    ''' <summary>
    ''' Each constructor call registers itself, so the most recently created controller becomes the
    ''' shared instance, whether made by Initialize or by New.
    ''' </summary>
    Dim Shared m_Controller As MailController = Nothing
    Public Sub New(view As IView)
        MyBase.New(view)
        m_Controller = Me
    End Sub

    Public Shared Property MailControllerInstance As MailController
        Get
            Return m_Controller
        End Get
        Set(value As MailController)
            m_Controller = value
        End Set
    End Property

    Public Shared Sub Initialize(view As IView)
        m_Controller = New MailController(view)
    End Sub

#End Region
#Region "Переопределенные свойства"

    ''' <summary>
    ''' Overridable so derived controllers can change the first toolbar button. Its id "NewMail"
    ''' routes to DoMailProps in DoCommand.
    ''' </summary>
    Protected Overridable ReadOnly Property FirstAction As Action
        Get
            Return New ActionToolbar("NewMail", "Создать запись реестра", "TAddButton.png") With {.IsAdd = True, .IsVisibleText = True}
        End Get
    End Property

    Public Class MailActions
        Public Shared ShowMailPropsAction As Action = New Action("ShowMailProps", "Свойства", "TOpenInfo.png")
        Public Shared DeleteMailAction As Action = New ActionToolbar("DeleteMail", "Удалить", "TDelete.png") With {.IsVisibleText = True}
        Public Shared CopyMailAction As Action = New ActionToolbar("CopyMail", "Клонировать", "TCopy.png") With {.IsVisibleText = True}
        Public Shared MailRegistryAction As Action = New ActionToolbar("CreateMailRegistry", "Реестр писем", "TMailRegistryIcon.png") With {.IsVisibleText = True}
        Public Shared MailForms As Action = New Action("IsReturn", "Пометить как возврат", String.Empty)
        Public Shared PrintInventoryAction As Action = New Action("PrintInventory", "Печать описи вложений ф.107", String.Empty)
        Public Shared AddCommentAction As Action = New Action("AddComment", "Добавить комментарий", String.Empty)
        Public Shared ResponseToMailOutAction As Action = New ActionToolbar("ResponseToMailOut", "Зарегистрировать ответ", String.Empty) With {.IsVisibleText = True}
        Public Shared PacketRequestAction As Action = New ActionToolbar("ToPacketRequest", "Пакет запросов", String.Empty) With {.IsVisibleText = True}
        Public Shared ToBankOutAction As Action = New ActionToolbar("ToBankOut", "Запрос в банк", String.Empty) With {.IsVisibleText = True}
        Public Shared GenerateFileAction As Action = New ActionToolbar("GenereateFile", "Сгенерировать пакет писем", "TMailRegistryIcon.png") With {.IsVisibleText = True}
        Public Shared ExportExcelAction As Action = New ActionToolbar("ExportExcel", "Экспорт в MS Excel", String.Empty) With {.IsVisibleText = True}
        Public Shared ClearMarkAction As Action = New Action("ClearMark", "Снять метку", String.Empty)
        Public Shared MailInSectionAction As Action = New Action("MailInSection", "Входящие", "income.gif", ActionTypes.Checked)
        Public Shared MailOutSectionAction As Action = New Action("MailOutSection", "Исходящие", "outcome.gif", ActionTypes.Checked)
        Public Shared MailRegistrySectionAction As Action = New Action("MailRegistrySection", "Почтовые реестры", "outcome+.gif", ActionTypes.Checked)
        Public Shared MailAgreementSectionAction As Action = New Action("MailAgreementSection", "Договоры", "docs.gif", ActionTypes.Checked)
        Public Shared MailOrderSectionAction As Action = New Action("MailOrderSection", "Приказы", "order.gif", ActionTypes.Checked)
        Public Shared MailOtherSectionAction As Action = New Action("MailOtherSection", "Прочие", "other.gif", ActionTypes.Checked)

        ''' <summary>
        ''' Shares the id "NewMail" with FirstAction, so it has the same enablement and runs the
        ''' same command.
        ''' </summary>
        Public Shared SendMailAction As Action = New Action("NewMail", "Отправить почтой", String.Empty)
    End Class

#End Region
#Region "Переопределенные методы"

    ''' <summary>
    ''' Доступность команды
    ''' </summary>
    ''' <param name="actionId"></param>
    ''' <returns></returns>
    Public Overrides Function EnabledCommand(actionId As String) As Boolean

        Dim result As Boolean

        ' Every command decided here requires a selected procedure. Unlisted ids, including the
        ' key and mouse aliases, go to the base class.
        Dim complete As Boolean = AMAState.IsProcedureSelected

        Select Case actionId
            Case "NewMail"
                ' Creating a letter is not allowed in the mail registry section.
                complete = complete AndAlso AMAState.CurrentSection <> "MailRegistrySection"
                Return complete

            Case "ShowMailProps"
                complete = complete AndAlso AMAState.IsSingle
                Return complete

            Case "DeleteMail"
                complete = complete AndAlso AMAState.IsHasSelection
                Return complete

            ' "Print" is enabled here but not handled in DoCommand, which passes it to the base
            ' class.
            Case "Print"
                complete = complete AndAlso AMAState.IsHasSelection
                Return complete

            Case "GridSettingsMenu", "FilterMail", "Filters"
                Return complete
            Case Else
                result = MyBase.EnabledCommand(actionId)
        End Select

        Return result

    End Function

    Public Overrides Function CheckedCommand(actionId As String) As Boolean

        Select Case actionId
            Case "MailInSection"
                ' A section button is checked when AMAState.fqp equals its id.
                Return AMAState.fqp = "MailInSection"
            Case "MailOutSection"
                Return AMAState.fqp = "MailOutSection"
            Case "MailRegistrySection"
                Return AMAState.fqp = "MailRegistrySection"
            Case "MailAgreementSection"
                Return AMAState.fqp = "MailAgreementSection"
            Case "MailOrderSection"
                Return AMAState.fqp = "MailOrderSection"
            Case "MailOtherSection"
                Return AMAState.fqp = "MailOtherSection"
            Case Else
                Return MyBase.CheckedCommand(actionId)
        End Select

    End Function

    ''' <summary>
    ''' Выполнение команд
    ''' </summary>
    Public Overrides Sub DoCommand(actionId As String)

        ' Aliases such as BInsert, SInsert, DClick, BEnter and BDelete are checked by the base
        ' EnabledCommand, not by the rules for their named commands.
        If Not EnabledCommand(actionId) Then Return
        GAppContext.Instance.MainForm.Cursor = Cursors.WaitCursor

        Try

            Select Case actionId

                Case "ServiceInstruction"
                    ' Opens the manual address with the shell's default handler.
                    System.Diagnostics.Process.Start(Interop.Instruction.InstructionUrlHelper.GetUrl(Interop.Instruction.InstructionUrlIds.MailWorking))
                Case "NewMail", "BInsert"
                    Me.DoMailProps()
                Case "ToBankOut", "SInsert"
                    Me.DoEVRONOProps()
                Case "ShowMailProps", "DClick", "BEnter"
                    Me.DoMailInfo()

                Case "DeleteMail", "BDelete"
                    Me.DoDeleteMail()

                Case Else
                    MyBase.DoCommand(actionId)
            End Select

        Catch ex As Exception
            ' Errors are shown to the user, not rethrown. The Finally block restores the cursor in
            ' every case.
            Alert.ShowErrorBox(ex)
        Finally
            GAppContext.Instance.MainForm.Cursor = Cursors.Default
        End Try

    End Sub
#End Region


    Public Shared ReadOnly Property PanelActions As MenuItem2()
        Get
            ' Always an empty array, newly created on each read.
            Return New MenuItem2() {}
        End Get
    End Property

#Region "Реализация методов"

    Public Overrides ReadOnly Property ToolbarActions() As Action()
        Get
            Return New Action() {FirstAction, MailActions.DeleteMailAction}
        End Get
    End Property
    Public Overrides ReadOnly Property PopupActions() As Action()
        Get
            Return New Action() {MailActions.ShowMailPropsAction, MailActions.DeleteMailAction}
        End Get
    End Property
#End Region


    ''' <summary>
    ''' Перейти на последнюю строку грида
    ''' </summary>
    Private Sub LastRow()

        ' Skipped in the PersonalItemList section.
        If Me.AMAState.CurrentSection <> "PersonalItemList" Then

            With Me.AMAState.GridContentView.ContentViewGrid.Grid

                Dim count As Integer = .DataRows.Count
                ' Selects and scrolls to the last data row only when it is visible. An empty grid
                ' is left alone.
                If count > 0 AndAlso .DataRows.Item(count - 1).Visible Then
                    .CurrentRow = .DataRows.Item(count - 1)
                    .SelectedRows.Clear()
                    .SelectedRows.Add(.CurrentRow)
                    .CurrentRow.BringIntoView()
                End If

            End With

        End If

    End Sub

    ''' <summary>
    ''' Создание письма
    ''' </summary>
    ''' <param name="isNew">Признак создания нового письма</param>
    Protected Overridable Sub DoMailProps(isNew As Boolean)
    End Sub
    ''' <summary>
    ''' Свойства письма
    ''' </summary>
    Private Sub DoMailProps()

        Me.DoMailProps(True)
        LastRow()

    End Sub

    Private Sub DoMailInfo()

        Me.DoMailProps(False)

    End Sub

    Protected Overridable Sub DoEVRONOProps(isNew As Boolean)
    End Sub

    Private Sub DoEVRONOProps()

        Me.DoEVRONOProps(True)
        LastRow()

    End Sub

    Protected Overridable Sub DoDeleteMail()
    End Sub

    ''' <summary>
    ''' Определение, имеются ли открытые формы определенного типа
    ''' </summary>
    Public Shared Function HasOpenFormsForSection(section As MailSection) As Boolean

        ' Any section value other than the two handled below returns False.
        Dim hasOpenForm As Boolean = False
        Dim forms As FormCollection = Application.OpenForms

        Select Case section

            Case MailSection.Outcoming

                ' Counts only forms open in this process, as listed in Application.OpenForms.
                hasOpenForm = forms.OfType(Of MailOutForm).Any()

            Case MailSection.Incoming

                hasOpenForm = forms.OfType(Of MailInPropsForm).Any()

        End Select

        Return hasOpenForm

    End Function

    Public Enum MailSection
        Outcoming = 0
        Incoming = 1
    End Enum
End Class
End Namespace
