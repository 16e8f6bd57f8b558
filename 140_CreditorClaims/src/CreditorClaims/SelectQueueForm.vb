' Hosts a WPF queue-selection control inside a WinForms form that is sized and placed relative to
' the main window, scaled by display DPI. The control's events drive the form: a chosen pair of
' queues closes this form and opens a modal CreditorClaimForm, which receives the stored procedure
' and document context. An invalid choice shows a warning. The form behaves like a popup and
' closes when it loses focus. The handlers attached in InitView on Load are detached again in
' FormClosing.
Option Strict Off

Imports System.Windows.Forms.Integration
Imports OBVEVO.Common
Imports OBVEVO.Analytics

Namespace CreditorClaims
    Public Class SelectQueueForm

        Private queueHost As New ElementHost()
        ''' <summary>
        ''' Created in InitView during Load; until then it is Nothing.
        ''' </summary>
        Private _selectQueueUI As OBVEVO.UI.FormSelectQueueUI
        Private _procedureId As Guid
        Private _isNewProcedure As Boolean
        Private _dtmTPId As Guid
        Private _tpfCreditorId As Guid
        Private _changeStage As Boolean
        Private _arbitrDocUrl As String
        Private _arbitrDocFileName As String
        Private _resolutionUrl As String
        Private _resolutionFileName As String
        Private _arbitrDocType As String
        Private mainController As MainController = CType(OBVEVO.UIBase.AMABaseController.Instance, MainController)
        Private _claimForm As Boolean
        ''' <summary>
        ''' Stays 1 until InitView reads the actual DPI; the positions computed in Load depend on
        ''' it.
        ''' </summary>
        Private _scale As Double = 1

        Public Sub New()
            MyBase.New()
            Me.InitializeComponent()

            GoogleAnalytics.Instance().SendScreen(Text)
        End Sub

        ''' <summary>
        ''' Only stores its arguments, which are passed unchanged to CreditorClaimForm when a queue
        ''' is chosen; the UI is built later, on Load.
        ''' </summary>
        Public Sub New(ByVal procedureId As Guid, ByVal newProcedure As Boolean, Optional ByVal dtmTPId As Guid = Nothing, Optional ByVal tpfCreditorId As Guid = Nothing, Optional ByVal changeStage As Boolean = False, Optional ByVal arbitrDocUrl As String = "", Optional ByVal arbitrDocFileName As String = "", Optional ByVal resolutionUrl As String = "", Optional ByVal resolutionFileName As String = "", Optional ByVal arbitrDocType As String = "", Optional ByVal claimForm As Boolean = False)
            Me.New()
            Me.AutoScaleDimensions = New System.Drawing.SizeF(336.0!, 336.0!)
            Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
            Me._procedureId = procedureId
            Me._isNewProcedure = newProcedure
            Me._dtmTPId = dtmTPId
            Me._tpfCreditorId = tpfCreditorId
            Me._changeStage = changeStage
            Me._arbitrDocUrl = arbitrDocUrl
            Me._arbitrDocFileName = arbitrDocFileName
            Me._resolutionUrl = resolutionUrl
            Me._resolutionFileName = resolutionFileName
            Me._arbitrDocType = arbitrDocType
            Me._claimForm = claimForm
        End Sub

        Private Sub InitView()
            Me._selectQueueUI = New OBVEVO.UI.FormSelectQueueUI(Me._isNewProcedure)
            AddHandler Me._selectQueueUI.Close, AddressOf Close
            AddHandler Me._selectQueueUI.RegisterClaim, AddressOf SelectQueueUI_RegisterClaim
            AddHandler Me._selectQueueUI.UnableRegisterLiquidationQuotaClaim, AddressOf SelectQueueUI_UnableRegisterLiquidationQuotaClaim
            Me.queueHost.Child = Me._selectQueueUI
            Me.queueHost.Dock = DockStyle.Fill
            ' Replaces any designer controls, so the hosted WPF control fills the whole client
            ' area.
            Me.Controls.Clear()
            Me.Controls.Add(Me.queueHost)
            If Me._isNewProcedure Then
                Me.ClientSize = New System.Drawing.Size(295, 425)
            End If
            Me.AutoScaleDimensions = New System.Drawing.SizeF(336.0!, 336.0!)
            Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
            ' The scale is the current display DPI divided by 96, so at 144 DPI the 295 x 292
            ' client area becomes 442 x 438 (CInt rounds halves to even: 442.5 becomes 442).
            _scale = Me.CurrentAutoScaleDimensions.Height / 96.0F

            Dim clientWidth As Integer = 295
            ' Option Strict Off lets the Object result of IIf pass to CInt; a new procedure needs
            ' a taller layout (425 vs 292).
            Dim clientHeight As Integer = CInt(IIf(Me._isNewProcedure, 425, 292))
            Me.ClientSize = New System.Drawing.Size(CInt(clientWidth * _scale), CInt(clientHeight * _scale))
        End Sub

        Private Sub SelectQueueForm_Load(
            ByVal sender As Object,
            ByVal e As System.EventArgs) Handles Me.Load

            Cursor = Cursors.WaitCursor
            InitView()
            ' Offsets from the main form are scaled around a fixed 24-pixel margin: with main-form
            ' left 100 and scale 1.5, (100 + 63) * 1.5 + 24 = 268.5, which CInt rounds to even,
            ' 268.
            Dim formLeft As Integer = CInt((mainController.AMAState.MainForm.Bounds.Left + 87 - 24) * _scale + 24)
            If Settings.Instance.AShowPanel Then
                ' A shown side panel shifts the form right by 225 scaled pixels; at scale 1.5 that
                ' is 337.5.
                formLeft = CInt(formLeft + 225 * _scale)
            End If
            If Settings.Instance.AManagerTaskOpened Then
                ' The task panel width is added unscaled, as stored in settings.
                formLeft = formLeft + Settings.Instance.AManagerTaskPanelWidth
            End If
            Me.Left = formLeft
            Me.Top = CInt((mainController.AMAState.MainForm.Bounds.Top + 164 - 24) * _scale + 24)
            If _claimForm Then
                ' When opened from the claim form, that form's default instance is closed so only
                ' this selector remains.
                My.Forms.CreditorClaimForm.Close()
            End If
            Cursor = Cursors.Default
        End Sub

        Private Sub SelectQueueUI_RegisterClaim(
            ByVal liquidityQueue As Byte,
            ByVal pledgeQueue As Byte)

            ' The flag argument is true only when the pledge queue is 3; both trailing strings are
            ' passed empty.
            Dim claimProps As CreditorClaimForm = New CreditorClaimForm(_procedureId, liquidityQueue, pledgeQueue, pledgeQueue = 3, _dtmTPId, _tpfCreditorId, _changeStage, _arbitrDocUrl, _arbitrDocFileName, _resolutionUrl, _resolutionFileName, _arbitrDocType, "", "")
            Me.Hide()
            ' This form is closed before the claim dialog opens, so FormClosing detaches the WPF
            ' handlers first, and the claim dialog is owned by the main form rather than this one.
            Me.Close()
            claimProps.ShowDialog(Me.mainController.AMAState.MainForm)
            ' Only a restarting claim form triggers a registry refresh and reselection of its row;
            ' this needs the controller instance to be a RegistryClaimController2.
            If claimProps.IsRestarting Then
                OBVEVO.UIBase.AMABaseController.Instance.DoCommand("Refresh")
                CType(OBVEVO.UIBase.AMABaseController.Instance, RegistryClaimController2).SelectRowForClaim(claimProps)
            End If
        End Sub

        Private Sub SelectQueueUI_UnableRegisterLiquidationQuotaClaim()
            Dim message As String
            If Me._isNewProcedure Then
                message = "Чтобы зарегистрировать требование, подлежащее удовлетворению в очередности, предшествующей выплате ликвидационной квоты, выберите один из пунктов четвёртой очереди"
            Else
                message = "Чтобы зарегистрировать требование, подлежащее удовлетворению в очередности, предшествующей выплате ликвидационной квоты, выберите один из пунктов третьей очереди"
            End If
            Me.ShowWarningMessage(message)
        End Sub

        Private Sub ShowWarningMessage(message As String)
            ' The modal alert takes focus and would raise Deactivate, which closes the form; the
            ' handler is detached for the alert's lifetime and reattached afterwards.
            RemoveHandler Deactivate, AddressOf Me.SelectQueueForm_Deactivate
            Alert.Warning(Me, message)
            AddHandler Deactivate, AddressOf Me.SelectQueueForm_Deactivate
        End Sub

        Private Sub SelectQueueForm_Deactivate(
            ByVal sender As Object,
            ByVal e As EventArgs) Handles Me.Deactivate
            ' Closes on any loss of focus, so clicking elsewhere dismisses the selector like a
            ' popup.
            Me.Close()
        End Sub

        Private Sub SelectQueueForm_FormClosing(
            ByVal sender As Object,
            ByVal e As FormClosingEventArgs) Handles Me.FormClosing

            ' Detaches the three handlers added in InitView so the WPF control no longer calls
            ' back into this closed form.
            RemoveHandler Me._selectQueueUI.Close, AddressOf Close
            RemoveHandler Me._selectQueueUI.RegisterClaim, AddressOf SelectQueueUI_RegisterClaim
            RemoveHandler Me._selectQueueUI.UnableRegisterLiquidationQuotaClaim, AddressOf SelectQueueUI_UnableRegisterLiquidationQuotaClaim
        End Sub

    End Class

End Namespace
