' Shows an editable message text for publication and returns the user's final text through
' NewElrolorMessageText. The text comes either as a ready string (obsolete constructor) or from a
' BaseMessageAdapter, whose GetMessageText is the reset baseline and is rebuilt after the message
' settings change. Every text change runs OnMessageChecked, which disables OK while either
' preamble marker is still in the text. On OK the text is kept and can also be written to a file
' in the procedure's message folder.
Imports OBVEVO.Common
Imports OBVEVO.Common.Validation
Imports OBVEVO.Data
Imports OBVEVO.Data.BO
Imports OBVEVO.Domain.Efrsb
Imports Interop.Datamart
Imports Interop.Elrolor
Imports Interop.Elrolor.Controller
Imports Interop.Elrolor.MessageAdapters
Imports Interop.Elrolor.Model
Imports log4net
Imports System.IO

Namespace OBVEVO.Interop
Public Class FormElrolorMessageEdit

    ''' <summary>
    ''' Both preambles are appended by AddModificationText and are matched case-insensitively by
    ''' OnMessageChecked, so OK stays disabled until the user removes them.
    ''' </summary>
    Public Const PREAMBLE_MESSAGE_EDIT_NEED As String = "ДАННОЕ СООБЩЕНИЕ ТРЕБУЕТ РЕДАКТИРОВАНИЯ"
    Public Const PREAMBLE_MESSAGE_DO_NOT_PUBLISH As String = "НЕ ПУБЛИКУЙТЕ СООБЩЕНИЕ НА ЕФРСБ ПОКА НЕ ДОПОЛНИТЕ ЕГО ДАННЫМИ"

    ''' <summary>
    ''' Baseline restored by the reset button; rebuilt from the adapter after a settings update.
    ''' </summary>
    Private defaultMessageText As String
    Private ReadOnly fileNameToSave As String
    Private ReadOnly caseManprocId As Guid
    Private ReadOnly messageAdapter As BaseMessageAdapter
    Public Property NewElrolorMessageText As String
    ''' <summary>
    ''' True once the text has been edited since the last load or reset; it decides whether the
    ''' settings button first shows the edit-loss info.
    ''' </summary>
    Private isSettingUpdateRequested As Boolean = False
    Private Shared log As ILog = LogManager.GetLogger(GetType(FormElrolorMessageEdit))

    Public ReadOnly Property GetMessageText As String
        Get
            ' Returns an empty string instead of Nothing if the text box does not exist.
            Return If(tbMessage?.Text, String.Empty)
        End Get
    End Property

    Private Sub New()
        ' This call is required by the designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.
    End Sub

    <Obsolete("Используйте другой конструктор, этот нужно удалить")>
    Public Sub New(elrolorMessage As String, formTitle As String, fileNameToSave As String, manProcId As Guid)
        Me.New()
        ' One Replace pass collapses each ".." pair, so "a..b" becomes "a.b" but "a...b" becomes
        ' "a..b".
        Me.defaultMessageText = elrolorMessage.Replace("..", ".")
        tbMessage.Text = elrolorMessage.Replace("..", ".")
        Me.Text = formTitle
        Me.fileNameToSave = fileNameToSave
        Me.caseManprocId = manProcId
        btnSetDefaultText.Enabled = False
        ' messageAdapter stays Nothing here, so the adapter-based settings button is hidden.
        btnOpenMessageSetting.Visible = False
    End Sub

    ''' <summary>
    ''' Форма для редактирования сообщения ЕФРСБ.
    ''' </summary>
    ''' <param name="messageAdapter">Адаптер сообщения ЕФРСБ</param>
    ''' <param name="showWarningText">Показать надпись, с предупреждением о том что сообщение требует дополнения</param>
    ''' <param name="formTitle">Название формы, если не указано, то формируется автоматически</param>
    Public Sub New(messageAdapter As BaseMessageAdapter, Optional showWarningText As Boolean = False,
                   Optional formTitle As String = Nothing)
        Me.New()
        Me.messageAdapter = messageAdapter
        lblWarning.Visible = showWarningText
        Me.Text = If(String.IsNullOrEmpty(formTitle), GetTitleText(Me.messageAdapter.MessageType), formTitle)
        Me.caseManprocId = Me.messageAdapter.ManProcRow.manproc_id
        Me.defaultMessageText = GetDefaultMessageText(showWarningText)
        tbMessage.Text = Me.defaultMessageText
        btnSetDefaultText.Enabled = False
        isSettingUpdateRequested = False
    End Sub

    ''' <summary>
    ''' Rebuilds the text from the adapter, discarding manual edits, and keeps the warning suffix if
    ''' the warning label is shown.
    ''' </summary>
    Private Sub ShowEdittedMessageTextByDefault()
        Me.defaultMessageText = GetDefaultMessageText(lblWarning.Visible)
        tbMessage.Text = Me.defaultMessageText
        btnSetDefaultText.Enabled = False
        isSettingUpdateRequested = False
    End Sub

    Private Function GetDefaultMessageText(Optional useModificationTextForMessage As Boolean = False) As String
        Dim messageText As String = messageAdapter.GetMessageText()
        If useModificationTextForMessage Then
            messageText = AddModificationText(messageText)
        End If
        Return messageText
    End Function


    ''' <summary>
    ''' Falls back from the genitive name to the plain message name, then to a generic title when
    ''' both are empty.
    ''' </summary>
    Private Shared Function GetTitleText(messageType As MessageType) As String
        Dim messageText As String = MessageTypeExtension.GetGenitiveName(messageType)
        If String.IsNullOrEmpty(messageText) Then
            messageText = MessageTypeExtension.GetMessageName(messageType)
        End If

        If String.IsNullOrEmpty(messageText) Then
            Return "Редактирование сообщения"
        End If

        Return $"Редактирование {messageText.ToLower()}"
    End Function

    Private Sub btnSetDefaultText_Click(sender As Object, e As EventArgs) Handles btnSetDefaultText.Click
        If Not Alert.YesNo(Me, "Отменить все изменения, внесённые в текст сообщения?") Then
            Return
        End If
        tbMessage.Text = defaultMessageText
        tbMessage.Select(GetMessageText.Length, 0) ' установка позиции курсора в конец документа
        ' Setting the text raised TextChanged, which re-enabled the button and flag, so both are
        ' cleared again afterwards.
        btnSetDefaultText.Enabled = False
        isSettingUpdateRequested = False
    End Sub

    Private Sub btnOk_Click(sender As Object, e As EventArgs) Handles btnOk.Click
        ' The result is stored before the optional copy, so a failed or cancelled save still
        ' returns the edited text.
        NewElrolorMessageText = GetMessageText
        If Not cbCopyFile.Checked Then
            Return
        End If
        Try
            SaveFileDialog.InitialDirectory = FileStorageBO.CreateElrolorMessageFolder(caseManprocId, Nothing)
            ' An explicit file name from the obsolete constructor wins over the adapter's name.
            SaveFileDialog.FileName = If(fileNameToSave, messageAdapter.GetGetFileNameToSave())

            If SaveFileDialog.ShowDialog(Me) = DialogResult.OK Then
                Using writer As StreamWriter = File.CreateText(SaveFileDialog.FileName)
                    ' LF line breaks are written as CRLF.
                    writer.Write(Me.GetMessageText.Replace(vbLf, vbCrLf))
                End Using
            End If
        Catch ex As Exception
            ' Save errors are only logged and shown; the OK handler does not rethrow.
            log.Error("Ошибка сохранения данных в файл", ex)
            Alert.Warning(Me, "Ошибка сохранения данных в файл")
        End Try
    End Sub

    ''' <summary>
    ''' Also runs on programmatic assignments, which is why callers reset the button and flag
    ''' afterwards.
    ''' </summary>
    Private Sub tbMessage_TextChanged(sender As Object, e As EventArgs) Handles tbMessage.TextChanged
        OnMessageChecked()
        isSettingUpdateRequested = True
        btnSetDefaultText.Enabled = isSettingUpdateRequested
    End Sub

    Private Sub FormElrolorMessageEdit_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        OnMessageChecked()
        tbMessage.Select()
    End Sub

    Private Shared Function AddModificationText(originalText As String) As String
        ' Example: "X" becomes "X", a blank line, the edit preamble wrapped in "***", then the
        ' do-not-publish preamble wrapped in "!!!".
        Return $"{originalText}{vbLf}{vbLf}***{PREAMBLE_MESSAGE_EDIT_NEED}***{vbLf}!!!{PREAMBLE_MESSAGE_DO_NOT_PUBLISH}!!!"
    End Function

    Private Sub OnMessageChecked()
        Dim validationContext As New ValidationContext(ttValidation)
        Dim messageText As String = GetMessageText.ToLower()
        If messageText.Contains(PREAMBLE_MESSAGE_EDIT_NEED.ToLower()) OrElse
           messageText.Contains(PREAMBLE_MESSAGE_DO_NOT_PUBLISH.ToLower()) Then
            validationContext.MarkError(tbMessage, String.Empty)
        Else
            validationContext.MarkValid(tbMessage)
        End If

        ' OK is enabled only when the validation context has no error mark.
        btnOk.Enabled = validationContext.Validated
    End Sub

    Private Sub SendElrolorMessageStatistic(section As DMStatisticSections, Optional transaction As IDbTransaction = Nothing)
        DMStatisticSender.Instance.SendStatistic(DB.g_Connection, messageAdapter.DebtorRow.deptor_id, section, transaction)
    End Sub

    Private Sub btnOpenMessageSetting_Click(sender As Object, e As EventArgs) Handles btnOpenMessageSetting.Click
        ' The info is shown only after manual edits and until the user opts out; the result is
        ' saved as the opt-out setting.
        If isSettingUpdateRequested AndAlso Not Settings.Instance.DoNotShowEfrsbMessageSettingsInfo Then
            Settings.Instance.DoNotShowEfrsbMessageSettingsInfo = MessageWithCheckBoxController.ShowInfoAboutEditMessageByUser(Me)
        End If
        Dim efrsbInfo As EfrsbMessageSettingsInfo =
                Controllers.EfrsbMessageSettingsController.OpenFormWithSavingInDB(
                    messageAdapter.ManProcRow.manproc_id, messageAdapter.EfrsbMessageSettingsInfo, Me)
        ' The statistic is sent whether or not the settings form returned data.
        SendElrolorMessageStatistic(DMStatisticSections.OpenEfrsbMessageSettingsFormByButton)
        ' Nothing means no settings came back, so the current text is kept.
        If efrsbInfo Is Nothing Then
            Return
        End If
        messageAdapter.UpdateEfrsbMessageSettingsInfo(efrsbInfo)
        ' Regenerates from the updated adapter, replacing any manual edits.
        ShowEdittedMessageTextByDefault()
    End Sub

End Class
End Namespace
