' Keeps the additional agreements of one team member in a binding source shown by a list control,
' starting from the JSON text given to the constructor. Load copies the deserialized list into the
' binding source and subscribes to the control's edit and delete events. Adding, editing and
' deleting each end in RenumberAndSave, which rebuilds the list from the binding source, numbers
' it, serializes it into the public JSON field and writes it back through ManagerProcedureTeamBO.
' The handlers are attached on Load and detached when the form closes.
Imports System.Linq
Imports OBVEVO.Data, Newtonsoft.Json
Imports System.Collections.Generic
Imports OBVEVO.Common
Imports OBVEVO.Data.BO
Imports OBVEVO.Domain.Procedures
Imports OBVEVO.UIBase
Namespace CreditorClaims
Public Class AdditionalAgreementsForm

    Private _contractInfo As AdditionalContractInfo
    Private _teamMemberId As Guid = Guid.Empty
    Private _createCurrentClaims As Boolean = False
    Private _procedureId As Guid = Guid.Empty
    Private _specialistName As String = String.Empty
    Private _teamData As ManagerProcedureTeamDS = New ManagerProcedureTeamDS()
    ''' <summary>
    ''' These defaults remain only with the parameterless constructor; the full constructor
    ''' overwrites both.
    ''' </summary>
    Private _claimPriority As Integer = 11
    Private _claimPriorityName As String = " первой очереди"
    Private _bindingSource As BindingSource = New BindingSource()
    Private _agreements As List(Of AdditionalContractInfo) = New List(Of AdditionalContractInfo)
    Private _isAgreementRequisites As Boolean
    ''' <summary>
    ''' Stays Nothing until an add, edit, delete or Close assigns it; afterwards it holds a JSON
    ''' array, or an empty string when no agreements remain.
    ''' </summary>
    Public _agreementsJson As String

    Public Sub New()

        ' Этот вызов является обязательным для конструктора.
        InitializeComponent()

        ' добавьте все инициализации после InitializeComponent()

    End Sub

    ''' <summary>
    ''' contractInfo must not be Nothing, since its NameContract is read at once; it later serves as
    ''' the template passed to the dialog when a new agreement is added.
    ''' </summary>
    Public Sub New(ByVal teamMemberId As Guid, ByVal contractText As String, ByVal expirationDateText As String, ByVal amountText As String, ByVal contractInfo As AdditionalContractInfo, ByVal agreementsJson As String, _
        ByVal specialistName As String, ByVal createCurrentClaims As Boolean, ByVal procedureId As Guid, ByVal teamData As ManagerProcedureTeamDS, ByVal claimPriority As Integer, ByVal claimPriorityName As String, Optional ByVal isAgreementRequisites As Boolean = False)

        ' Этот вызов является обязательным для конструктора.
        InitializeComponent()

        ' добавьте все инициализации после InitializeComponent()
        Me.Text = Me.Text + specialistName
        Me._specialistName = specialistName
        Me._isAgreementRequisites = isAgreementRequisites

        Me.Label2.Text = contractInfo.NameContract
        Me.lblContractInfo.Text = contractText
        Me.lblExpirationDateInfo.Text = expirationDateText
        Me.lblInfoAmount.Text = amountText
        Me._contractInfo = contractInfo
        Me._teamMemberId = teamMemberId

        ' A JSON text of null deserializes to Nothing, so the If fallback also yields an empty
        ' list; malformed JSON throws out of the constructor.
        If agreementsJson Is Nothing Or String.IsNullOrEmpty(agreementsJson) Then
            Me._agreements = New List(Of AdditionalContractInfo)
        Else
            Me._agreements = If(JsonConvert.DeserializeObject(Of List(Of AdditionalContractInfo))(agreementsJson), New List(Of AdditionalContractInfo))
        End If
        Me._createCurrentClaims = createCurrentClaims
        Me._procedureId = procedureId
        Me._teamData = teamData
        Me._claimPriority = claimPriority
        Me._claimPriorityName = claimPriorityName
    End Sub


    Private Sub AdditionalAgreementsForm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        AddHandler Me._contractListControl.EditAdditionalContractEvent, AddressOf Me.EditAgreement
        AddHandler Me._contractListControl.DeleteAdditionalContractEvent, AddressOf Me.DeleteAgreement
        Me.LoadAgreements()
        ' In requisites mode only adding is hidden; edit and delete events are still handled.
        Me.btnAddAgreement.Visible = Not Me._isAgreementRequisites
        ' Init runs after LoadAgreements so the control receives an already filled binding source.
        Me._contractListControl.Init(Me._bindingSource)

    End Sub

    Private Sub EditAgreement(ByVal contractInfo As AdditionalContractInfo)

        ' The position is taken before the dialog so the edited copy replaces the original in the
        ' same slot.
        Dim index = Me._bindingSource.IndexOf(contractInfo)
        Using form = New AdditionalAgreementForm(contractInfo, Me._createCurrentClaims, Me._procedureId, Me._teamMemberId, Me._specialistName, Me._teamData, Me._claimPriority, Me._claimPriorityName, False)
        Dim result = form.ShowDialog(Me)
        If result = Windows.Forms.DialogResult.OK Then
            Me._bindingSource(index) = form._editedContractInfo
            Me.SyncAgreements()
            Me.RenumberAndSave()
        End If
        End Using
    End Sub

    ''' <summary>
    ''' Rebuilds the list in binding-source order, which is the order RenumberAndSave numbers.
    ''' </summary>
    Private Sub SyncAgreements()

        Me._agreements.Clear()
        For index = 0 To Me._bindingSource.Count - 1
            Me._agreements.Add(DirectCast(Me._bindingSource(index), AdditionalContractInfo))
        Next index

    End Sub

    Private Sub DeleteAgreement(ByVal contractInfo As AdditionalContractInfo)
        Dim message As String = "Вы уверены, что хотите удалить выбранную запись?"
        ' The stronger warning appears only when current claims are created and the agreement's
        ' payment type text equals the name for services rendered.
        If (_createCurrentClaims) Then

            If (contractInfo.PaymentType = DBCommon.PaymentTypeName(DBCommon.PaymentType.FromServicesRendered)) Then

                message = "Для данного соглашения созданы текущие требования. При удалении соглашения, потребуется удалить текущие требования вручную. Удалить соглашение?"
            End If
        End If
        If Alert.YesNo(Nothing, message) Then
            ' Only the binding source is changed here; RenumberAndSave rebuilds the list from it.
            Me._bindingSource.Remove(contractInfo)
            Me.RenumberAndSave()
        End If
    End Sub

    Private Sub LoadAgreements()

        Try
            Me._bindingSource.Clear()
            ' The null-conditional call leaves the source empty when the list is Nothing; any
            ' failure is rethrown wrapped in BOException.
            Me._agreements?.ForEach(AddressOf Me._bindingSource.Add)
        Catch ex As Exception

            Throw New BOException("Ошибка при получении доп. соглашений для привлеченного специалиста", ex)
        End Try

    End Sub

    ''' <summary>
    ''' Numbers follow binding-source positions as strings, so after deleting the second of
    ''' "1","2","3" the rest become "1","2"; an empty list is saved as an empty string rather than
    ''' an empty JSON array.
    ''' </summary>
    Private Sub RenumberAndSave()
        Me._agreements.Clear()
        For index As Integer = 0 To Me._bindingSource.Count - 1
            Dim agreement As AdditionalContractInfo = CType(Me._bindingSource(index), AdditionalContractInfo)
            agreement.NumberInList = CType(index + 1, String)
            Me._agreements.Add(agreement)
        Next
        ' Clearing and refilling the source makes the control pick up the renumbered objects
        ' before it is refreshed.
        Me._bindingSource.Clear()
        Me._agreements.ForEach(AddressOf Me._bindingSource.Add)
        If (Me._agreements.Count <> 0) Then
            Me._agreementsJson = JsonConvert.SerializeObject(Me._agreements)
        Else
            Me._agreementsJson = String.Empty
        End If
        ManagerProcedureTeamBO.UpdateAdditionalContract(Me._teamMemberId, Me._agreementsJson)
        Me._contractListControl.UpdateAdditionalContractList(Me._bindingSource)
        Me._contractListControl.UpdateLayout()
    End Sub

    Private Sub btnAddAgreement_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAddAgreement.Click
        Using form As AdditionalAgreementForm = New AdditionalAgreementForm(Me._contractInfo, Me._createCurrentClaims, Me._procedureId, Me._teamMemberId, Me._specialistName, Me._teamData, Me._claimPriority, Me._claimPriorityName, True)
        form.ShowDialog(Me)
        If form.DialogResult = Windows.Forms.DialogResult.OK Then
            ' With two agreements the new one gets "3"; RenumberAndSave reassigns numbers from
            ' positions anyway.
            form._editedContractInfo.NumberInList = CType(Me._agreements.Count + 1, String)
            Me._agreements.Add(form._editedContractInfo)
            Me._bindingSource.Clear()
            ' RenumberAndSave reads from the binding source, so it must be refilled from the list
            ' first or the new agreement would be lost.
            Me._agreements.ForEach(AddressOf Me._bindingSource.Add)
            Me.RenumberAndSave()
        End If
        End Using
    End Sub

    Private Sub btnClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClose.Click
        Try
            ' If serialization or sending statistics fails, the result is reset to None so the
            ' modal form stays open after the error box.
            Me.DialogResult() = Windows.Forms.DialogResult.OK
            If (Me._agreements.Count <> 0) Then
                Me._agreementsJson = JsonConvert.SerializeObject(Me._agreements)
            Else
                Me._agreementsJson = String.Empty
            End If
            CType(AMABaseController.Instance, MainController).DoSendStatisticToDatamart(Interop.Datamart.DMStatisticSections.AdditionalContractInfo, Nothing)
            Me.Close()
        Catch ex As Exception

            Alert.ShowErrorBox(ex)
            Me.DialogResult() = Windows.Forms.DialogResult.None
        Finally
            Me.Cursor() = Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' Runs on Closed to remove the handlers added in Load, then asks the control to drop all of
    ''' its own handlers.
    ''' </summary>
    Private Sub UnsubscribeEvents() Handles Me.Closed

        RemoveHandler Me._contractListControl.EditAdditionalContractEvent, AddressOf Me.EditAgreement
        RemoveHandler Me._contractListControl.DeleteAdditionalContractEvent, AddressOf Me.DeleteAgreement
        Me._contractListControl.RemoveAllHandlers()

    End Sub

End Class
End Namespace
