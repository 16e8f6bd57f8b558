' A popup form that hosts a queue-selection control and uses the chosen queue to start registering
' a claim for a given document. The parameterised constructor stores the document id and compact
' flag. On Load, InitializeUI builds and sizes the hosted control, and the form is then placed
' relative to the main form. When the control raises RegisterClaim, the form closes itself, shows
' ClaimEditForm modally and, on OK, refreshes and selects the new claim in the grid. The form also
' closes whenever it loses activation.
Option Explicit On

Namespace ManagerProcedureForms
Partial Public Class ClaimQueueForm2
    ''' <summary>
    ''' Содержимое управляющее выбором очереди
    ''' </summary>
    Private queueSelector As OBVEVO.UI.FormSelectCurClaimQueueUI
    ''' <summary>
    ''' Идентификатор документа по которому будет отправлена выбранна очередь
    ''' </summary>
    Private documentId As Guid
    ''' <summary>
    ''' Set only by the parameterised constructor; it picks the smaller layout and is passed on to
    ''' the selector control.
    ''' </summary>
    Private compactMode As Boolean
    Private controller As MainController = CType(OBVEVO.UIBase.AMABaseController.Instance, MainController)
    ''' <summary>
    ''' Stays 1 until InitializeUI sets it from the DPI settings.
    ''' </summary>
    Private scaleFactor As Double
    Public Sub New()
        ' Этот вызов необходим для конструктора форм Windows Form.
        InitializeComponent()

        ' Добавьте все инициализирующие действия после вызова InitializeComponent().
        scaleFactor = 1
    End Sub

    Public ReadOnly Property AMAState As CreditorClaims.WorkspaceState
        Get
            Return CType(OBVEVO.UIBase.AMABaseController.Instance, MainController).AMAState
        End Get
    End Property

    Public Sub New(ByVal sonDoc As Guid, ByVal onByConfig As Boolean)
        Me.New()
        Me.AutoScaleDimensions = New System.Drawing.SizeF(336.0!, 336.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        documentId = sonDoc
        compactMode = onByConfig
    End Sub

    Private Sub InitializeUI()
        queueSelector = New OBVEVO.UI.FormSelectCurClaimQueueUI(compactMode)

        AddHandler queueSelector.Close, AddressOf Close
        AddHandler queueSelector.RegisterClaim, AddressOf OnRegisterClaim

        hostElement.Child = queueSelector
        hostElement.Dock = System.Windows.Forms.DockStyle.Fill

        ' Removes the designer-placed controls so that only the host fills the form.
        Controls.Clear()
        Controls.Add(hostElement)

        If compactMode Then ClientSize = New System.Drawing.Size(253, 118)

        Me.AutoScaleDimensions = New System.Drawing.SizeF(336.0!, 336.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        ' 336 / 96 gives 3.5.
        scaleFactor = Me.AutoScaleDimensions.Height / 96

        Dim queueWidth As Integer
        Dim queueHeight As Integer
        queueWidth = CInt(IIf(compactMode, 253, 251))
        queueHeight = CInt(IIf(compactMode, 118, 135))


        ' In compact mode, 253 × 3.5 = 885.5 is rounded to even (886), and 118 × 3.5 = 413.
        ClientSize = New System.Drawing.Size(CType(queueWidth * scaleFactor, Integer), CType(queueHeight * scaleFactor, Integer))

    End Sub


    Private Sub FormSelectCurClaimQueue_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Cursor = Windows.Forms.Cursors.WaitCursor

        ' Must run before positioning, because the offsets below read scaleFactor.
        InitializeUI()
        ' With the main form at Left 0: (0 + 63) × 3.5 + 24 = 244.5, which CInt rounds to 244.
        Dim formLeft As Integer = CInt(((controller.AMAState.MainForm.Bounds.Left + 87 - 24) * scaleFactor) + 24)
        If OBVEVO.Common.Settings.Instance.AShowPanel Then
            formLeft = CInt(formLeft + 225 * scaleFactor)
        End If

        If OBVEVO.Common.Settings.Instance.AManagerTaskOpened Then
            ' This panel width is added unscaled, unlike the 225 offset above.
            formLeft += OBVEVO.Common.Settings.Instance.AManagerTaskPanelWidth
        End If

        Me.Left = formLeft

        ' With Top 0: 140 × 3.5 + 24 = 514.
        Me.Top = CInt(((controller.AMAState.MainForm.Bounds.Top + 164 - 24) * scaleFactor) + 24)

        Cursor = Windows.Forms.Cursors.Default
    End Sub
    ''' <summary>
    ''' Обработка события регистрации претензии
    ''' </summary>
    ''' <param name="queueId">Идентификатор выбранной очереди</param>
    ''' <remarks></remarks>
    Private Sub OnRegisterClaim(ByVal queueId As Byte)
        Dim claimDialog As New ClaimEditForm(documentId, queueId, Guid.Empty, "")
        ' The selector is hidden and closed first, so only the modal claim dialog remains, owned
        ' by the main form.
        Hide()
        Close()
        If claimDialog.ShowDialog(controller.AMAState.MainForm) = Windows.Forms.DialogResult.OK Then
            ' The grid is refreshed first so that the newly saved claim's row can be found.
            Call OBVEVO.UIBase.AMABaseController.Instance.DoCommand("Refresh")
            AMAState.GridContentView.ContentViewGrid.Grid.SelectedRows.Clear()
            ' If no row matches claim_id in the index column, the selection simply stays cleared.
            Dim claimGridRow As Xceed.Grid.Row = OBVEVO.UIBase.GridRowHelper.FindRowById(AMAState.GridContentView.ContentViewGrid.Grid, claimDialog.GetClaimRow.claim_id, AMAState.GridContentView.ContentViewState.IndexColumnName)
            If claimGridRow IsNot Nothing Then
                AMAState.GridContentView.ContentViewGrid.Grid.SelectedRows.Add(claimGridRow)
                AMAState.GridContentView.ContentViewGrid.Grid.CurrentRow = claimGridRow
            End If
        End If
        ' A form shown with ShowDialog is not disposed when it closes, so it is disposed
        ' explicitly.
        claimDialog.Dispose()
    End Sub

    Private Sub FormSelectCurClaimQueue_Deactivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Deactivate
        Close()
    End Sub
End Class
End Namespace
