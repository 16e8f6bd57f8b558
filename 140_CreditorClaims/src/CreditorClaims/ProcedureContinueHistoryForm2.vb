' Runs a dialog that edits the history of procedure continuations in a hosted web page. The
' constructor parses the incoming JSON list, using an empty list for null or malformed input, and
' computes ProcedureContinueDate from it. The page reads the list through GetContent and edits
' single entries through modal ProcedureContinueDialog calls that return JSON or Nothing. It saves
' by sending the whole list back to SetContent, which recomputes the date and marks the form as
' closing. Any close that happens before that first asks the page to save and close.
Imports System.ComponentModel
Imports Newtonsoft.Json
Imports Interop.Instruction
Imports OBVEVO.Common
Imports OBVEVO.Domain.Procedures
Imports OBVEVO.WebForms.Helpers
Imports OBVEVO.WebForms.Browsers
Imports OBVEVO.WebForms.Interfaces

Namespace CreditorClaims
<System.Runtime.InteropServices.ComVisible(True)>
Public Class ProcedureContinueHistoryForm2
    Implements IManagerProcedureContinueHistory

    ''' <summary>
    ''' Holds the current list. ProcedureContinueDatesJson and GetContent serialize it, and only the
    ''' constructor and SetContent replace it.
    ''' </summary>
    Private AMProcedureContinueDates As IEnumerable(Of ProcedureContinueInfo)

    Private _procedureContinueDate As DateTime?

    ''' <summary>
    ''' Once True, FormClosing no longer asks the page to save.
    ''' </summary>
    Private _isClosing As Boolean = False

    Private Shared Log As log4net.ILog = log4net.LogManager.GetLogger(GetType(ProcedureContinueHistoryForm2))

    Sub New(ByVal _procedureContinueDatesJson As String)

        ' Этот вызов является обязательным для конструктора.
        InitializeComponent()

        If _procedureContinueDatesJson IsNot Nothing Then

            Try
                Me.AMProcedureContinueDates = JsonConvert.DeserializeObject(Of IEnumerable(Of ProcedureContinueInfo))(_procedureContinueDatesJson)
            Catch ex As JsonException
                Me.AMProcedureContinueDates = New List(Of ProcedureContinueInfo)
            End Try
        Else
            Me.AMProcedureContinueDates = New List(Of ProcedureContinueInfo)
        End If
        _procedureContinueDate = GetCourtDocDateInfo()
    End Sub

    Public ReadOnly Property ProcedureContinueDatesJson As String
        Get
            Return JsonConvert.SerializeObject(Me.AMProcedureContinueDates)
        End Get
    End Property

    Public ReadOnly Property ProcedureContinueDate As DateTime?
        Get
            Return Me._procedureContinueDate
        End Get
    End Property

    Private Sub InitializeBrowser()
        WebBrowser.ObjectForScripting = Me
        WebBrowser.Navigate(PathHelper.ProcedureContinueHistory)
    End Sub

    Private Sub FormProcedureContinueHistory_Load(sender As Object, e As EventArgs) _
        Handles MyBase.Load
        InitializeBrowser()
    End Sub

    ''' <summary>
    ''' Puts entries that have a CourtDocDate first, newest first, then entries without one in list
    ''' order, and returns the ProcedureContinueDate of the first entry. For example, with A (court
    ''' date later), B (earlier) and C (no court date), A's date is returned. With only undated
    ''' entries the first one wins. An empty list gives Nothing.
    ''' </summary>
    Private Function GetCourtDocDateInfo() As DateTime?
        Dim sortProcedureDates = Me.AMProcedureContinueDates
        Dim updatedDates = From proc In sortProcedureDates
                           Where Not proc.CourtDocDate.HasValue
        Dim dateFromCourtDocDate =
            sortProcedureDates.
                Where(Function(proc) proc.CourtDocDate.HasValue).
                OrderByDescending(Function(proc) proc.CourtDocDate)
        Dim latestDate = dateFromCourtDocDate.Concat(updatedDates).FirstOrDefault()
        Return If(latestDate IsNot Nothing, CType(latestDate.ProcedureContinueDate, DateTime?), Nothing)
    End Function

    Public Function GetContent() As String Implements IManagerProcedureContinueHistory.GetContent
        Return JsonConvert.SerializeObject(Me.AMProcedureContinueDates)
    End Function

    Public Sub CloseForm() Implements IManagerProcedureContinueHistory.CloseForm
        Me.DialogResult = DialogResult.OK
        Me.Close()
    End Sub

    ''' <summary>
    ''' Starts the dialog with a blank entry. On cancel it returns Nothing, so the page receives
    ''' null and adds nothing.
    ''' </summary>
    Public Function AddProcedureContinueDate() As String Implements IManagerProcedureContinueHistory.AddProcedureContinueDate
        Using view As New ProcedureContinueDialog(New ProcedureContinueInfo)
            If view.ShowDialog(Me) = DialogResult.OK Then
                Return JsonConvert.SerializeObject(view.CurrentProcedureContinueInfo)
            Else
                Return Nothing
            End If
        End Using
    End Function

    ''' <summary>
    ''' The page's JSON for the chosen entry is deserialized and edited in the dialog. The result is
    ''' returned as new JSON and the list itself is not changed here.
    ''' </summary>
    Public Function EditProcedureContinueDate(request As String) As String _
        Implements IManagerProcedureContinueHistory.EditProcedureContinueDate
        Dim m_procedureContinueInfo As ProcedureContinueInfo =
                JsonConvert.DeserializeObject(Of ProcedureContinueInfo)(request)
        Using view As New ProcedureContinueDialog(m_procedureContinueInfo)
            If view.ShowDialog(Me) = DialogResult.OK Then
                Return JsonConvert.SerializeObject(view.CurrentProcedureContinueInfo)
            Else
                Return Nothing
            End If
        End Using
    End Function

    Public Function ShowConfirmItemDelete() As Boolean _
        Implements IManagerProcedureContinueHistory.ShowConfirmItemDelete
        Return Alert.YesNo(Me, "Вы уверены что хотите удалить запись?")
    End Function

    Public Sub SetContent(data As String) _
        Implements IManagerProcedureContinueHistory.SetContent
        Try
            Me.AMProcedureContinueDates = JsonConvert.DeserializeObject(Of IEnumerable(Of ProcedureContinueInfo))(data)
            Me._procedureContinueDate = GetCourtDocDateInfo()
        Catch ex As JsonException
            Log.Error("Ошибка при десериализации данных о продлении процедуры", ex)
            Alert.Warning(Me, "Произошла ошибка при попытке сохранить данные формы, попробуйте повторить операцию.")
        End Try
        ' Set even when parsing fails, so a later close does not ask the page to save again.
        Me._isClosing = True
    End Sub

    Public Sub OpenInstruction() _
        Implements IManagerProcedureContinueHistory.OpenInstruction
        ' Tries the default handler first and then iexplore.exe. If both fail, the user gets a
        ' warning.
        Dim cAddr = InstructionUrlHelper.GetUrl(InstructionUrlIds.ProcedureContinueHelp)
        Try
            Process.Start(cAddr)
        Catch ex As Exception
            Log.Error("Произошла ошибка при открытии ссылки на инструкцию по продлению процедуры в браузере по умолчанию")
            Try
                Process.Start("iexplore.exe", cAddr)
            Catch ex2 As Exception
                Log.Error("Произошла ошибка при открытии ссылки на инструкцию по продлению процедуры в браузере Internet Explorer.")
                Alert.Warning(Me, "Произошла ошибка при открытии ссылки на инструкцию по продлению процедуры в браузере Internet Explorer.")
            End Try
        End Try
    End Sub

    Private Sub FormProcedureContinueHistory_FormClosing(sender As Object,
                                                         e As FormClosingEventArgs) _
        Handles Me.FormClosing
        If Me._isClosing = False Then
            ' Lets the page push its data back before the form closes, when no save has happened
            ' yet.
            BrowserExtension.InvokeScript(Me.WebBrowser, "window.externalObj.saveAndClose();")
        End If
    End Sub

    Protected Overrides Function ProcessDialogKey(keyData As System.Windows.Forms.Keys) As Boolean
        ' Escape without modifier keys goes through Close, and so through FormClosing and the page
        ' save, instead of the default dialog-key handling.
        If Control.ModifierKeys = Keys.None AndAlso keyData = Keys.Escape Then
            Me.Close()
            Return True
        End If
        Return MyBase.ProcessDialogKey(keyData)
    End Function


End Class
End Namespace
