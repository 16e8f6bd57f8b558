' Dialog shown at the end of procedure registration that hosts a web page in a WebBrowser and
' answers that page through IProcedureRegisterFinishExternal. On load it navigates to the finish
' page. The page can query the view name, the serialized content, and which buttons apply to the
' procedure type passed in as sonDoc. Each action method records a FinishActions code in
' PendingAction and closes the dialog with OK, so the code that opened it reads PendingAction
' afterwards to choose the next step.
Imports OBVEVO.Data
Imports OBVEVO.Data.DBCommon
Imports OBVEVO.Forms.Interfaces
Imports OBVEVO.WebForms.Interfaces
Imports OBVEVO.WebForms
Imports OBVEVO.WebForms.Helpers
Imports System.Web.Script.Serialization

Namespace ManagerProcedureForms
    <System.Runtime.InteropServices.ComVisible(True)>
    Partial Public Class ProcedureFinishForm
        Implements IProcedureRegisterFinishExternal

        ''' <summary>
        ''' Stays NoAction unless one of the action methods runs; ReadyCloseForm sets NoAction
        ''' explicitly while still closing with OK.
        ''' </summary>
        Public PendingAction As String = FinishActions.NoAction

        Sub New(ManagerProcedureListDataTable As String, ByVal sonDoc As Guid)
            MyBase.New()
            InitializeComponent()
            NameForm = ManagerProcedureListDataTable
            Me.sonDoc = sonDoc
            ' The page is requested from the Load handler, after InitializeComponent has built the
            ' browser control.
            AddHandler Me.Load, AddressOf OnLoaded
        End Sub
        Public Sub ShowDebtorPropertyForm() Implements IProcedureRegisterFinishExternal.ShowDebtorPropertyForm
            PendingAction = FinishActions.ShowDebtorProperty
            Me.DialogResult = DialogResult.OK
        End Sub
        Public Sub ShowProcedurePropertyForm() Implements IProcedureRegisterFinishExternal.ShowProcedurePropertyForm
            PendingAction = FinishActions.ShowProcedureProperty
            Me.DialogResult = DialogResult.OK
        End Sub

        Public Sub ShowPacketRequest() Implements IProcedureRegisterFinishExternal.ShowPacketRequest
            PendingAction = FinishActions.ShowPacketGenerate
            Me.DialogResult = DialogResult.OK
        End Sub

        Public Sub ReadyCloseForm() Implements IProcedureRegisterFinishExternal.ReadyCloseForm
            PendingAction = FinishActions.NoAction
            Me.DialogResult = DialogResult.OK
        End Sub

        Public Sub PrepareFedresursMessage() Implements IProcedureRegisterFinishExternal.PrepareFedresursMessage
            PendingAction = FinishActions.PrepareFedresursMessage
            Me.DialogResult = DialogResult.OK
        End Sub

        Public Function GetViewName() As String Implements IProcedureRegisterFinishExternal.GetViewName
            Return "finish"
        End Function

        Public Function GetViewContent() As String Implements IProcedureRegisterFinishExternal.GetViewContent
            Dim json As New JavaScriptSerializer()
            ' The string is serialized as a quoted, escaped JSON string literal, not as an object.
            Return json.Serialize(NameForm)
        End Function


        Public Sub OnLoaded(sender As Object, e As EventArgs)
            WebBrowser.Navigate(PathHelper.GetPath("CreateProcedure/index.finish.html"))

            SetContextMenuItemForInputElement()

            SendScreenToGoogleAnalitycs(Me.Text)
        End Sub
        Public Function IsProcedureWithPacketRequest() As Boolean Implements IProcedureRegisterFinishExternal.IsProcedureWithPacketRequest
            Return DBCommon.ProcedureWithPacketRequest(sonDoc)
        End Function

        Public Function IsProcedureWithFedresursButton() As Boolean Implements IProcedureRegisterFinishExternal.IsProcedureWithFedresursButton
            ' Returns True only for these five procedure types and False for any other sonDoc.
            Select Case sonDoc
                Case GetGuid(ManagerProcedureType.CompetitiveProceedingsNew),
                     GetGuid(ManagerProcedureType.AbsentDebtorNew),
                     GetGuid(ManagerProcedureType.PropertyRealization),
                     GetGuid(ManagerProcedureType.DebtRestructuring),
                     GetGuid(ManagerProcedureType.DeceasedDebtor)
                    Return True
                Case Else
                    Return False
            End Select
        End Function

        Public Mode As String
        Public SelectedItemId As Guid
        ''' <summary>
        ''' Procedure type id passed at construction; both button checks depend on it.
        ''' </summary>
        Private ReadOnly sonDoc As Guid

        Private ReadOnly NameForm As String


    End Class
End Namespace
