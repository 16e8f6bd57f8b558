' Shows a small borderless-style picker window that hosts a claim-queue selection control in an
' ElementHost and places it relative to the main form. On Load, Init builds the content and
' computes the scale factor, and only then is the position computed. When a queue is chosen, this
' window closes and ClaimEditForm opens modally; on OK the main grid is refreshed and the new
' claim is selected. The window also closes as soon as it loses focus.
Imports System.ComponentModel
Imports OBVEVO.Data
Imports OBVEVO.UI
Namespace CreditorClaims
Partial Public Class ClaimQueueForm
    Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "

    Public Sub New()
        InitializeComponent()
    End Sub

#End Region

    Private elmBindingSelectCurQueue As New Integration.ElementHost
    Private fCurClaimQueueCtrl As OBVEVO.UI.FormSelectCurClaimQueueUI
    Private eApplicationHandleCredClaims As Guid
    Private _isPhysicalDeptor As Boolean
    Private eAMABaseController As MainController = OBVEVO.UIBase.AMABaseController.Instance
    Public ReadOnly Property AMAState As WorkspaceState
        Get
            Return CType(OBVEVO.UIBase.AMABaseController.Instance, MainController).AMAState
        End Get
    End Property

    ''' <summary>
    ''' Ratio of AutoScaleDimensions height to 96, so 336 gives 3.5; it stays 1.0 until Init runs.
    ''' </summary>
    Private eFactor As Double = 1.0

    Public Sub New(ByVal manProcId As Guid, ByVal isPhysicalDeptor As Boolean)
        Me.New()
        Me.AutoScaleDimensions = New System.Drawing.SizeF(336.0!, 336.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        eApplicationHandleCredClaims = manProcId
        Me._isPhysicalDeptor = isPhysicalDeptor
    End Sub

    Private Sub Init()

        fCurClaimQueueCtrl = New OBVEVO.UI.FormSelectCurClaimQueueUI(_isPhysicalDeptor)
        AddHandler fCurClaimQueueCtrl.Close, AddressOf Me.Close
        ' The control's RegisterClaim event binds to whichever RegisterClaim overload matches its
        ' delegate signature.
        AddHandler fCurClaimQueueCtrl.RegisterClaim, AddressOf Me.RegisterClaim
        elmBindingSelectCurQueue.Child = fCurClaimQueueCtrl
        elmBindingSelectCurQueue.Dock = DockStyle.Fill

        ' Clearing first leaves the host as the only child control.
        Me.Controls.Clear()
        Me.Controls.Add(elmBindingSelectCurQueue)
        If _isPhysicalDeptor Then
            Me.ClientSize = New System.Drawing.Size(253, 118)
        End If
        Me.AutoScaleDimensions = New System.Drawing.SizeF(336.0!, 336.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        ' With 336 the factor is 3.5, so a physical-debtor window of 253 by 118 becomes about 885
        ' by 413.
        eFactor = Me.AutoScaleDimensions.Height / 96
        Dim w As Integer = IIf(_isPhysicalDeptor, 253, 251)
        Dim h As Integer = IIf(_isPhysicalDeptor, 118, 135)
        Me.ClientSize = New System.Drawing.Size(w * eFactor, h * eFactor)

    End Sub

    Private Sub RegisterClaim(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Cursor = Cursors.WaitCursor
        ' Init must come first because the offsets below use eFactor.
        Init()
        ' Example: with the main form's left at 100 and a factor of 3.5, this gives (100 + 63) *
        ' 3.5 + 24 = 594.5 before any panel offsets.
        Dim fLeft As Integer = (eAMABaseController.AMAState.MainForm.Bounds.Left + 87 - 24) * eFactor + 24.0
        If OBVEVO.Common.Settings.Instance.AShowPanel Then
            fLeft += 225 * eFactor
        End If
        If OBVEVO.Common.Settings.Instance.AManagerTaskOpened Then
            fLeft += OBVEVO.Common.Settings.Instance.AManagerTaskPanelWidth
        End If

        Me.Left = fLeft
        Me.Top = (eAMABaseController.AMAState.MainForm.Bounds.Top + 164 - 24) * eFactor + 24.0
        Cursor = Cursors.Default
    End Sub

    Private Sub RegisterClaim(ByVal claimQueue As Byte)
        Dim d_v As New ClaimEditForm(Me.eApplicationHandleCredClaims, claimQueue, Guid.Empty, "")
        ' This picker is closed before the dialog opens; the dialog is owned by the main form, not
        ' by this window.
        Hide()
        Me.Close()
        If d_v.ShowDialog(eAMABaseController.AMAState.MainForm) = DialogResult.OK Then
            OBVEVO.UIBase.AMABaseController.Instance.DoCommand("Refresh")
            ' The old selection is cleared first, so if the new claim's row is not found, nothing
            ' stays selected.
            Me.AMAState.GridContentView.ContentViewGrid.Grid.SelectedRows.Clear()
            Dim row As Xceed.Grid.Row = OBVEVO.UIBase.GridRowHelper.FindRowById(Me.AMAState.GridContentView.ContentViewGrid.Grid, d_v.GetClaimRow.claim_id, Me.AMAState.GridContentView.ContentViewState.IndexColumnName)
            If row IsNot Nothing Then
                Me.AMAState.GridContentView.ContentViewGrid.Grid.SelectedRows.Add(row)
                Me.AMAState.GridContentView.ContentViewGrid.Grid.CurrentRow = row
            End If
        End If
        ' A form shown with ShowDialog is not disposed on close, so it is disposed here.
        d_v.Dispose()
    End Sub

    Private Sub Form1_Deactivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Deactivate
        Close()
    End Sub
End Class
End Namespace
