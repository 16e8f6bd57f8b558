' Hosts an HTML page in a WebBrowser control for editing a list of ProcedureContinueInfo entries,
' exchanged as JSON. The list arrives as JSON in the constructor. The page reads it through
' GetContent via ObjectForScripting, which is why the class is ComVisible, and opens add and edit
' dialogs and a delete confirmation through the interface methods. The page writes the edited list
' back through SetContent, which also recomputes the latest continue date exposed by
' ProcedureContinueDate. Closing without a prior SetContent asks the page to save first.
Imports System.IO
Imports System.Linq
Imports log4net
Imports Newtonsoft.Json
Imports OBVEVO.Common
Imports OBVEVO.Domain.Procedures
Imports OBVEVO.WebForms
Imports OBVEVO.WebForms.Browsers
Imports OBVEVO.WebForms.Helpers
Imports OBVEVO.WebForms.Interfaces

Namespace CreditorClaims
<System.Runtime.InteropServices.ComVisible(True)>
Public Class ProcedureContinueHistoryForm
    Implements IManagerProcedureContinueHistory

    ''' <summary>
    ''' Current list as last received from the caller or the page; the source of both JSON outputs
    ''' and of the latest date.
    ''' </summary>
    Private _procedureContinueDates As IEnumerable(Of ProcedureContinueInfo)

    ''' <summary>
    ''' Latest ProcedureContinueDate in the list, or Nothing for an empty list; refreshed only in
    ''' the constructor and in SetContent.
    ''' </summary>
    Private _procedureContinueDate As Nullable(Of DateTime)
    Private Const FormPage As String = "procedureContinueHistoryPerson.index.html?page=mainForm"
    ''' <summary>
    ''' Set by SetContent; while False, FormClosing asks the page to save.
    ''' </summary>
    Private _contentSaved As Boolean = False
    Private Shared Logger As ILog = LogManager.GetLogger(GetType(ProcedureContinueHistoryForm))

    Public ReadOnly Property ProcedureContinueDatesJson() As String
        Get
            Return JsonConvert.SerializeObject(_procedureContinueDates)
        End Get
    End Property

    Public ReadOnly Property ProcedureContinueDate() As Nullable(Of DateTime)
        Get
            Return _procedureContinueDate
        End Get
    End Property

    ''' <summary>
    ''' A Nothing json, or one failing with InvalidCastException, gives an empty list, so
    ''' GetLastValue then returns Nothing.
    ''' </summary>
    Public Sub New(ByVal json As String)
        InitializeComponent()

        If json IsNot Nothing Then
            Try
                _procedureContinueDates = JsonConvert.DeserializeObject(Of IEnumerable(Of ProcedureContinueInfo))(json)
            Catch ex As InvalidCastException
                _procedureContinueDates = New List(Of ProcedureContinueInfo)
            End Try
        Else
            _procedureContinueDates = New List(Of ProcedureContinueInfo)
        End If

        _procedureContinueDate = GetLastValue()
    End Sub

    ''' <summary>
    ''' Sorts descending by date and takes the first item. For three items dated earliest, middle
    ''' and latest, the latest one's date is returned; an empty list returns Nothing.
    ''' </summary>
    Private Function GetLastValue() As Nullable(Of DateTime)
        Dim possitives = _procedureContinueDates.OrderByDescending(Function(item) item.ProcedureContinueDate).FirstOrDefault()

        If possitives IsNot Nothing Then
            Return possitives.ProcedureContinueDate
        Else
            Return Nothing
        End If
    End Function

    Private Sub FillWebBrowser()
        ' Exposes this form to the page's script before navigation, so the page can call the
        ' interface methods as soon as it loads.
        WebBrowser.ObjectForScripting = Me
        WebBrowser.Navigate(Path.Combine(PathHelper.FormsPath, FormPage))
    End Sub

    Public Function GetContent() As String Implements IManagerProcedureContinueHistory.GetContent
        Return JsonConvert.SerializeObject(_procedureContinueDates)
    End Function

    Public Sub CloseForm() Implements IManagerProcedureContinueHistory.CloseForm
        DialogResult = DialogResult.OK
        Close()
    End Sub

    ''' <summary>
    ''' Returns the new entry as JSON for the page to add, or Nothing if the dialog was cancelled;
    ''' the list here changes only when the page later calls SetContent.
    ''' </summary>
    Public Function AddProcedureContinueDate() As String Implements IManagerProcedureContinueHistory.AddProcedureContinueDate
        Using view = New ProcedureContinueDialog(New ProcedureContinueInfo())

            Dim result = view.ShowDialog(Me)

            If result = DialogResult.OK Then
                Return JsonConvert.SerializeObject(view.CurrentProcedureContinueInfo)
            Else
                Return Nothing
            End If
        End Using
    End Function

    ''' <summary>
    ''' json is one entry from the page; the edited copy comes back as JSON, or Nothing on cancel.
    ''' </summary>
    Public Function EditProcedureContinueDate(ByVal json As String) As String Implements IManagerProcedureContinueHistory.EditProcedureContinueDate

        Dim context = JsonConvert.DeserializeObject(Of ProcedureContinueInfo)(json)

        Using view = New ProcedureContinueDialog(context)
            Dim result = view.ShowDialog(Me)

            If result = DialogResult.OK Then
                Return JsonConvert.SerializeObject(view.CurrentProcedureContinueInfo)
            Else
                Return Nothing
            End If
        End Using
    End Function

    Public Function ShowConfirmItemDelete() As Boolean Implements IManagerProcedureContinueHistory.ShowConfirmItemDelete
        Return Alert.YesNo(Me, "Вы уверены что хотите удалить запись?")
    End Function

    ''' <summary>
    ''' _contentSaved is set after the attempt even when deserialization fails, so closing will not
    ''' ask the page again; on that failure the previous list and date remain.
    ''' </summary>
    Public Sub SetContent(ByVal content As String) Implements IManagerProcedureContinueHistory.SetContent
        Try
            _procedureContinueDates = JsonConvert.DeserializeObject(Of IEnumerable(Of ProcedureContinueInfo))(content)

            _procedureContinueDate = GetLastValue()
        Catch ex As InvalidCastException
            Logger.Error("Ошибка при десериализации данных о продлении процедуры", ex)
            Alert.Warning(Me, "Произошла ошибка при попытке сохранить данные формы, попробуйте повторить операцию.")
        End Try

        _contentSaved = True
    End Sub

    ''' <summary>
    ''' Tries the default handler for the URL first, then the iexplore.exe fallback; only the second
    ''' failure is shown to the user.
    ''' </summary>
    Public Sub OpenInstruction() Implements IManagerProcedureContinueHistory.OpenInstruction
        Dim address = Interop.Instruction.InstructionUrlHelper.GetUrl(Interop.Instruction.InstructionUrlIds.ManagerProceduresContinue)

        Try
            Process.Start(address)
        Catch ex As Exception
            Logger.Error("Произошла ошибка при открытии ссылки на инструкцию по продлению процедуры в браузере по умолчанию")

            ' Если нет выбранного браузера, открываем в Internet Explorer
            Try
                Process.Start("iexplore.exe", address)
            Catch ieEx As Exception
                Logger.Error("Произошла ошибка при открытии ссылки на инструкцию по продлению процедуры в браузере Internet Explorer.")
                Alert.Warning(Me, "Произошла ошибка при открытии ссылки на инструкцию по продлению процедуры в браузере Internet Explorer.")
            End Try

        End Try
    End Sub

    ''' <summary>
    ''' Invokes the page's saveAndClose script when SetContent has not run yet.
    ''' </summary>
    Private Sub ProcedureContinueHistoryForm_FormClosing(ByVal sender As Object, ByVal e As FormClosingEventArgs) Handles Me.FormClosing
        If Not _contentSaved Then
            WebBrowser.InvokeScript("window.externalObj.saveAndClose();")
        End If
    End Sub

    ''' <summary>
    ''' Escape with no modifier keys closes the form; every other key goes to the base handling.
    ''' </summary>
    Protected Overrides Function ProcessDialogKey(ByVal keyData As Keys) As Boolean
        If Control.ModifierKeys <> Keys.None Then
        Else
            If keyData = Keys.Escape Then
                Close()
                Return True
            End If
        End If
        Return MyBase.ProcessDialogKey(keyData)
    End Function

    ''' <summary>
    ''' Navigation is deferred to Load, after the constructor has prepared the list the page will
    ''' ask for.
    ''' </summary>
    Private Sub ProcedureContinueHistoryForm_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
        FillWebBrowser()
    End Sub

End Class
End Namespace
