' Hosts an HTML page in a WebBrowser control and exposes itself to that page's script, so the page
' reads and writes the procedure continuation history through the interface members. The history
' arrives as JSON in the constructor and is kept as ProcedureContinueDates. The latest date in it
' is cached in _procedureContinueDate each time the list is replaced. The page is loaded only on
' the form's Load event. Add and edit requests open a modal dialog and hand its result back to the
' page as JSON, and closing the form asks the page to save unless SetContent has already run.
Imports System.IO
Imports Newtonsoft.Json
Imports OBVEVO.Domain.Procedures
Imports OBVEVO.WebForms.Browsers
Imports OBVEVO.WebForms.Interfaces

Namespace ManagerProcedureForms
<System.Runtime.InteropServices.ComVisible(True)>
Public Class ProcedureContinueHistoryForm
    Implements IManagerProcedureContinueHistory

    Private Shared ReadOnly log As log4net.ILog = log4net.LogManager.GetLogger(GetType(ProcedureContinueHistoryForm))
    Private Const pageMainForm As String = "procedureContinueHistoryPerson.index.html?page=mainForm"

    ''' <summary>
    ''' Serializes the same list that GetContent returns, so code outside the page sees whatever the
    ''' constructor or SetContent last stored.
    ''' </summary>
    Public ReadOnly Property ProcedureContinueDatesJson As String
        Get
            Return JsonConvert.SerializeObject(ProcedureContinueDates)
        End Get
    End Property

    ''' <summary>
    ''' The newest date in the list, or an empty Date? when the list is empty.
    ''' </summary>
    Public ReadOnly Property ProcedureContinueDate As Date?
        Get
            Return _procedureContinueDate
        End Get
    End Property

    Private ProcedureContinueDates As IEnumerable(Of ProcedureContinueInfo)
    Private _procedureContinueDate As Date?
    ''' <summary>
    ''' Set by SetContent; while it is False, FormClosing asks the page to save first, so closing
    ''' after the page has handed its data back does not trigger a second save request.
    ''' </summary>
    Private closeFormWithoutSaveChanges As Boolean = False


    Public Sub New(ByVal datesJson As String)
        InitializeComponent()

        ' A null or malformed JSON string yields an empty list rather than an exception, so
        ' GetActualContinueInfoDate and the serializers always have a list to work on.
        If (datesJson IsNot Nothing) Then
            Try
                Me.ProcedureContinueDates = JsonConvert.DeserializeObject(Of IEnumerable(Of ProcedureContinueInfo))(datesJson)
            Catch ex As JsonException
                Me.ProcedureContinueDates = New List(Of ProcedureContinueInfo)
            End Try
        Else
            Me.ProcedureContinueDates = New List(Of ProcedureContinueInfo)
        End If

        _procedureContinueDate = GetActualContinueInfoDate()
    End Sub

    Private Function GetActualContinueInfoDate() As Date?
        ' Sorts by date, newest first, and takes the head: with three entries the most recent
        ' wins, and with none FirstOrDefault gives Nothing and the result is an empty Date?.
        Dim firstElement = ProcedureContinueDates.OrderByDescending(Function(item) item.ProcedureContinueDate).FirstOrDefault

        Return If(firstElement Is Nothing, New Date?, firstElement.ProcedureContinueDate)
    End Function

    Private Sub InitializeBrowser()
        ' Together with the ComVisible attribute on the class, this lets page script call the
        ' form's public members.
        WebBrowser.ObjectForScripting = Me
        WebBrowser.Navigate(Path.Combine(OBVEVO.WebForms.Helpers.PathHelper.FormsPath, pageMainForm))
    End Sub

    Public Function GetContent() As String Implements IManagerProcedureContinueHistory.GetContent
        Return JsonConvert.SerializeObject(ProcedureContinueDates)
    End Function

    Public Sub CloseForm() Implements IManagerProcedureContinueHistory.CloseForm
        Me.DialogResult = DialogResult.OK
        Me.Close()
    End Sub

    ''' <summary>
    ''' Returns the new entry as JSON on OK and Nothing when the dialog is cancelled; the stored
    ''' list is not changed here, and the page must later send the whole list back through
    ''' SetContent.
    ''' </summary>
    Public Function AddProcedureContinueDate() As String Implements IManagerProcedureContinueHistory.AddProcedureContinueDate
        Using frm As New ProcedureContinueDialog(New ProcedureContinueInfo())
            If frm.ShowDialog(Me) = DialogResult.OK Then
                Return JsonConvert.SerializeObject(frm.CurrentProcedureContinueInfo)
            End If
        End Using
        Return Nothing
    End Function

    Public Function EditProcedureContinueDate(ByVal procedureContinueJson As String) As String Implements IManagerProcedureContinueHistory.EditProcedureContinueDate
        ' A malformed string raises JsonException out of this method, since nothing here catches
        ' it.
        Dim procedureContinue = JsonConvert.DeserializeObject(Of ProcedureContinueInfo)(procedureContinueJson)
        Using frm As New ProcedureContinueDialog(procedureContinue)
            If frm.ShowDialog(Me) = DialogResult.OK Then
                Return JsonConvert.SerializeObject(frm.CurrentProcedureContinueInfo)
            End If
        End Using
        Return Nothing
    End Function

    Public Function ShowConfirmItemDelete() As Boolean Implements IManagerProcedureContinueHistory.ShowConfirmItemDelete
        Return OBVEVO.Common.Alert.YesNo(Me, "Вы уверены что хотите удалить запись?")
    End Function

    ''' <summary>
    ''' On a JsonException the previous list and cached date stay as they were and the user is
    ''' warned; the flag is set in both cases, so FormClosing will not ask the page to save again.
    ''' </summary>
    Public Sub SetContent(ByVal value As String) Implements IManagerProcedureContinueHistory.SetContent
        Try
            Me.ProcedureContinueDates = JsonConvert.DeserializeObject(Of IEnumerable(Of ProcedureContinueInfo))(value)
            _procedureContinueDate = GetActualContinueInfoDate()
        Catch ex As JsonException
            log.Error("Ошибка при десериализации данных о продлении процедуры", ex)
            OBVEVO.Common.Alert.Warning(Me, "Произошла ошибка при попытке сохранить данные формы, попробуйте повторить операцию.")
        End Try
        closeFormWithoutSaveChanges = True
    End Sub

    Public Sub OpenInstruction() Implements IManagerProcedureContinueHistory.OpenInstruction
        Dim link = Interop.Instruction.InstructionUrlHelper.GetUrl(Interop.Instruction.InstructionUrlIds.ProlongationOfTheProcedure)

        Try
            ' Opens the link with the system's default handler; any failure falls through to a
            ' second attempt with iexplore.exe, and the user is warned only if that also fails.
            Process.Start(link)
        Catch
            log.Error("Произошла ошибка при открытии ссылки на инструкцию по продлению процедуры в браузере по умолчанию")

            Try
                Process.Start("iexplore.exe", link)
            Catch ex As Exception
                log.Error("Произошла ошибка при открытии ссылки на инструкцию по продлению процедуры в браузере Internet Explorer.")
                OBVEVO.Common.Alert.Warning(Me, "Произошла ошибка при открытии ссылки на инструкцию по продлению процедуры в браузере Internet Explorer.")
            End Try
        End Try
    End Sub

    Private Sub FormClosing_Event(sender As Object, e As FormClosingEventArgs) Handles MyBase.FormClosing
        ' Closing through CloseForm, the Escape key or the window's close box all pass through
        ' this check.
        If Not closeFormWithoutSaveChanges Then
            WebBrowser.InvokeScript("window.externalObj.saveAndClose();")
        End If
    End Sub

    Protected Overrides Function ProcessDialogKey(keyData As Keys) As Boolean

        ' Escape with no modifier keys closes the form, which still runs FormClosing and its save
        ' request; any other key goes to the default handling.
        If Control.ModifierKeys = Keys.None Then
            Select Case keyData
                Case Keys.Escape
                    Me.Close()
                    Return True
            End Select
        End If

        Return MyBase.ProcessDialogKey(keyData)
    End Function

    Private Sub FormLoad_Event(sender As Object, e As EventArgs) Handles MyBase.Load
        InitializeBrowser()
    End Sub

End Class
End Namespace
