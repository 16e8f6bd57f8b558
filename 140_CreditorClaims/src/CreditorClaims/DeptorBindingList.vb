' Lists the debtors linked to one contact as DeleteBindingItem rows in a panel. Offers links to
' bind a looked-up debtor or the workspace's current debtor. RebindItems reloads the rows from the
' store whenever the contact is set, the control loads, a row is deleted or a new binding is
' inserted. The debtor ids shown are kept in _bindingContractors for duplicate checks and for
' showing the current-debtor link. The shared BindingsChangeEvent tells listeners in every
' instance when a binding is added or removed.
Imports OBVEVO.Data.BO
Imports OBVEVO.Common
Imports OBVEVO.Analytics
Imports OBVEVO.UIBase.Lookup
Imports OBVEVO.UIBase.Lookup.StandartLookup


Namespace CreditorClaims
Public Class DebtorBindingList
    Inherits System.Windows.Forms.UserControl

    Public Delegate Sub BindingsChangedHandler()

    ''' <summary>
    ''' Shared, so a handler receives changes raised by any instance of the list.
    ''' </summary>
    Public Shared Event BindingsChangeEvent As BindingsChangedHandler

    ''' <summary>
    ''' Guid.Empty means no contact is set yet, and RebindItems then does nothing.
    ''' </summary>
    Dim _parentProcedureID As System.Guid = System.Guid.Empty


    Public Sub New()

        ' Этот вызов является обязательным для конструктора форм
        InitializeComponent()

        GoogleAnalytics.Instance().SendScreen(Text)

    End Sub
    Public Sub New(ByVal procedureID As System.Guid)
        Me.New()
        _parentProcedureID = procedureID
        ' Moves the item panel into the group box.
        Me.gbDeptors.Controls.Add(pnlItems)
    End Sub


    Public Sub SetContact(ByVal procedureID As System.Guid)
        _parentProcedureID = procedureID
        RebindItems()
    End Sub

    Private Sub DebtorBindingList_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        RebindItems()
    End Sub

    ''' <summary>
    ''' Debtor ids currently shown; it is cleared and refilled on each rebind.
    ''' </summary>
    Private _bindingContractors As New ArrayList

    Private Sub RebindItems()
        Dim deptorContactsList As ArrayList

        If _parentProcedureID = Guid.Empty Then
            Return
        End If

        deptorContactsList = DebtorContactItem.LoadByContact(_parentProcedureID)
        _bindingContractors.Clear()

        If deptorContactsList.Count = 0 Then
            IsDeptorExist = False
        Else

            ClearListControls()
            IsDeptorExist = True

            Dim index As Integer = 0
            ' Row height in pixels; item n sits at y = n * 18, so the third item (index 2) is at y
            ' = 36.
            Dim dy As Integer = 18

            ' The panel stays hidden while rows are added and is shown again once they are placed.
            pnlItems.Visible = False
            For Each deptorContact As DebtorContactItem In deptorContactsList

                Dim ctrl As New DeleteBindingItem(deptorContact._debtorName, deptorContact._debtorId, deptorContact._contactId)
                pnlItems.Controls.Add(ctrl)
                ' Each row's delete notifies this list, which reloads everything.
                AddHandler ctrl.DeleteItemEvent, AddressOf DeleteItem_Click

                ctrl.Width = pnlItems.Width
                ctrl.Location = New Point(0, index * dy)
                ctrl.Anchor = AnchorStyles.Left Or AnchorStyles.Right Or AnchorStyles.Top


                _bindingContractors.Add(deptorContact._debtorId)

                index += 1
            Next
            pnlItems.Visible = True
        End If

        ' Only hides the current-debtor link when that debtor is already bound; when DebtorID is
        ' empty its visibility is left unchanged.
        Dim ProcedureID As Guid = SectionNavigator.Instance.Controller.AMAState.DebtorID

        If ProcedureID <> Guid.Empty Then
            linkCurrentDeptor.Visible = (_bindingContractors.IndexOf(ProcedureID) = -1)
        End If
        pnlItems.Focus()

    End Sub


    ''' <summary>
    ''' Toggles between the empty-list label and the item panel.
    ''' </summary>
    Private WriteOnly Property IsDeptorExist() As Boolean
        Set(ByVal Value As Boolean)
            Me.lblNoBindings.Visible = Not Value
            Me.pnlItems.Visible = Value
        End Set
    End Property

    Private Sub ClearListControls()
        ' Disposing a control removes it from its parent's Controls, so the loop runs backwards to
        ' keep indices valid.
        For i As Integer = pnlItems.Controls.Count - 1 To 0 Step -1
            pnlItems.Controls(i).Dispose()
        Next
        pnlItems.Controls.Clear()
    End Sub


    Private Sub DeleteItem_Click()
        RebindItems()

        ' Notifies listeners only after the list has been rebuilt.
        RaiseEvent BindingsChangeEvent()
    End Sub

    Private Sub linkNewDeptor_LinkClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles linkNewDeptor.LinkClicked

        Using popup As New FormLookup(New LookupSettings( _
            "Выбор процедуры", _
            New LookupFilter() {LFilters.DebtorsEnterprise, LFilters.DebtorsPhysical}, _
            TypeLookup.Lookup))


        If popup.ShowDialog(Me) = System.Windows.Forms.DialogResult.OK Then
            Dim row As OBVEVO.Data.DeptorDS.DeptorRow = popup.MyState.SelectItem

            ' The selected debtor is bound to this list's contact id.
            BindItemToCurrent(row.deptor_id, _parentProcedureID)
        End If
        End Using
    End Sub

    ''' <summary>
    ''' Handles the user control's own Paint event and moves focus to the panel on every repaint.
    ''' </summary>
    Private Sub pnlItems_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Me.Paint
        pnlItems.Focus()
    End Sub

    ''' <summary>
    ''' Does nothing if the debtor id loads no record, and warns without inserting if the debtor is
    ''' already in _bindingContractors. Otherwise it inserts the link, notifies listeners and
    ''' rebuilds the list.
    ''' </summary>
    Private Sub BindItemToCurrent(ByVal deptorId As Guid, ByVal contactId As Guid)

        Me.Cursor = Cursors.WaitCursor

        Try
            Dim newDeptor As OBVEVO.Data.DeptorDS = DeptorBO.GetById(deptorId)
            If newDeptor.Deptor.Count > 0 Then
                If _bindingContractors.IndexOf(deptorId) <> -1 Then
                    Alert.Warning(Me, String.Format("Выбранная процедура ({0}) уже привязана.", newDeptor.Deptor(0).name))
                    Return
                End If

                DeptorContactsBO.Insert(deptorId, contactId, Nothing)

                RaiseEvent BindingsChangeEvent()

                RebindItems()
            End If
        Finally
            'Update all controls
            pnlItems.Focus()
            ' Finally resets the cursor even on the duplicate early Return.
            Me.Cursor = Cursors.Default
        End Try
    End Sub


    Private Sub linkCurrentDeptor_LinkClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles linkCurrentDeptor.LinkClicked
        Dim ProcedureID As Guid = SectionNavigator.Instance.Controller.AMAState.DebtorID

        If ProcedureID <> Guid.Empty Then
            BindItemToCurrent(ProcedureID, _parentProcedureID)
        End If
    End Sub

End Class

''' <summary>
''' Plain holder for one debtor–contact link row.
''' </summary>
Friend Class DebtorContactItem
    Public _debtorId As Guid
    Public _contactId As Guid
    Public _debtorName As String

    ''' <summary>
    ''' Maps each row for the contact to an item, giving an empty list when there are none.
    ''' </summary>
    Public Shared Function LoadByContact(ByVal ProcedureID As Guid) As ArrayList
        Dim result As New ArrayList
        Dim ds As OBVEVO.Data.DeptorContactsDS = DeptorContactsBO.GetByContactId(ProcedureID)
        For Each dr As OBVEVO.Data.DeptorContactsDS.DeptorContactsRow In ds.DeptorContacts
            Dim bindingItem As New DebtorContactItem
            bindingItem._debtorId = dr.deptor_id
            bindingItem._contactId = dr.contact_id
            bindingItem._debtorName = dr.d_name

            result.Add(bindingItem)
        Next
        Return result
    End Function
End Class
End Namespace
