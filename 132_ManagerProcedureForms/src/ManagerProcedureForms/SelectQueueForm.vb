' Hosts a WPF queue-selection control in a Windows Forms window and opens the claim editor for the
' queue and part picked there. The constructor only stores the document id and pass-through
' values. Load builds the control, sizes the window for the display DPI and places it relative to
' the main form. The control's events close the window, start registration or show a warning.
' Losing focus closes the window, and FormClosing detaches the control's handlers.
Imports OBVEVO.Analytics
Imports OBVEVO.UI
Imports OBVEVO.UIBase

Namespace ManagerProcedureForms
Public Class SelectQueueForm
    Private queueHost As System.Windows.Forms.Integration.ElementHost = New System.Windows.Forms.Integration.ElementHost
    Private queueUI As FormSelectQueueUI
    Private _documentId As Guid
    Private _extendedMode As Boolean
    Private _firstId As Guid
    Private _secondId As Guid
    Private _flag As Boolean
    Private _text1 As String
    Private _text2 As String
    Private _text3 As String
    Private _text4 As String
    Private _text5 As String
    ''' <summary>
    ''' Throws at construction if the shared controller is not a MainController.
    ''' </summary>
    Private _controller As MainController = CType(AMABaseController.Instance, MainController)
    Private _closeClaimProps As Boolean
    Private _scale As Double = 1

    Public Sub New()
        ' Этот вызов является обязательным для конструктора форм Windows Forms.
        InitializeComponent()

        GoogleAnalytics.Instance.SendScreen(Me.Text)
    End Sub

    Sub New(ByVal documentId As Guid, ByVal extendedMode As Boolean, Optional ByVal firstId As Guid = Nothing, Optional ByVal secondId As Guid = Nothing, Optional ByVal flag As Boolean = False, Optional ByVal text1 As String = "", Optional ByVal text2 As String = "", Optional ByVal text3 As String = "", Optional ByVal text4 As String = "", Optional ByVal text5 As String = "", Optional ByVal closeClaimProps As Boolean = False)
        Me.New()

        Me.AutoScaleDimensions = New System.Drawing.SizeF(336.0!, 336.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi

        Me._documentId = documentId
        Me._extendedMode = extendedMode
        Me._firstId = firstId
        Me._secondId = secondId
        Me._flag = flag
        Me._text1 = text1
        Me._text2 = text2
        Me._text3 = text3
        Me._text4 = text4
        Me._text5 = text5
        Me._closeClaimProps = closeClaimProps
    End Sub

    Private Sub InitQueueControls()
        ' extendedMode goes to the control and also picks the taller client height below.
        queueUI = New FormSelectQueueUI(_extendedMode)

        AddHandler queueUI.Close, AddressOf Me.Close
        AddHandler queueUI.RegisterClaim, AddressOf Me.OnRegisterClaim
        AddHandler queueUI.UnableRegisterLiquidationQuotaClaim, AddressOf Me.OnUnableRegisterLiquidationQuotaClaim


        queueHost.Child = queueUI
        queueHost.Dock = System.Windows.Forms.DockStyle.Fill
        ' Removes the designer's controls so the host alone fills the client area.
        Me.Controls.Clear()
        Me.Controls.Add(queueHost)

        If _extendedMode Then
            Me.ClientSize = New Size(295, 425)
        End If

        Me.AutoScaleDimensions = New System.Drawing.SizeF(336.0!, 336.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        ' The scale is the current display DPI divided by 96. CInt rounds halves to even when the
        ' scaled size falls on a half.
        _scale = Me.CurrentAutoScaleDimensions.Height / 96
        Dim width As Integer = 295
        Dim height As Integer = CInt(IIf(_extendedMode, 425, 292))
        ' At 144 DPI the scale is 1.5: extended mode gives 442 by 638 (442.5 rounds to 442, 637.5
        ' to 638), otherwise 442 by 438.
        Me.ClientSize = New System.Drawing.Size(CInt(width * _scale), CInt(height * _scale))
    End Sub

    Private Sub FormSelectQueue_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.Cursor = Cursors.WaitCursor
        Me.InitQueueControls()

        ' The main form's left edge and the 87 offset are scaled, but 24 is taken off before
        ' scaling and added back after, so it stays unscaled. With Left 100 and scale 1.5:
        ' (100+63)*1.5+24 = 268.5, which CInt rounds to 268.
        Dim formLeft As Integer = CInt((_controller.AMAState.MainForm.Bounds.Left + 87 - 24) * _scale + 24)

        ' Shifts right by 225 scaled pixels for one setting, then by the unscaled panel width for
        ' the other.
        If OBVEVO.Common.Settings.Instance.AShowPanel Then
            formLeft = CInt(formLeft + 225 * _scale)
        End If

        If OBVEVO.Common.Settings.Instance.AManagerTaskOpened Then
            formLeft += OBVEVO.Common.Settings.Instance.AManagerTaskPanelWidth
        End If

        Me.Left = formLeft
        Me.Top = CInt((_controller.AMAState.MainForm.Bounds.Top + 164 - 24) * _scale + 24)

        If Me._closeClaimProps Then
            ' Closes the default CreditorClaimForm instance, not the editor created in
            ' OnRegisterClaim.
            My.Forms.CreditorClaimForm.Close()
        End If
        Me.Cursor = Cursors.Default
    End Sub

    Private Sub OnRegisterClaim(ByVal queueNumber As Byte, ByVal queuePart As Byte)
        ' Part 3 alone passes True; the two trailing arguments are empty strings.
        Dim claimForm As CreditorClaimForm = New CreditorClaimForm(Me._documentId, queueNumber, queuePart, queuePart = 3, Me._firstId, Me._secondId, Me._flag, Me._text1, Me._text2, Me._text3, Me._text4, Me._text5, "", "")
        ' This window is closed before the editor goes modal, so FormClosing has already detached
        ' the control's handlers.
        Me.Hide()
        Me.Close()

        claimForm.ShowDialog(_controller.AMAState.MainForm)
        ' The registry is refreshed before the row is selected, and neither happens unless IsRestarting is
        ' True after the editor closes.
        If claimForm.IsRestarting Then
            AMABaseController.Instance.DoCommand("Refresh")
            ' The shared controller must also be a RegistryClaimController, or this cast throws.
            CType(AMABaseController.Instance, RegistryClaimController).SelectRowByClaim(claimForm)
        End If
    End Sub

    Private Sub OnUnableRegisterLiquidationQuotaClaim()
        Dim message As String

        If _extendedMode Then
            message = "Чтобы зарегистрировать требование, подлежащее удовлетворению в очередности, предшествующей выплате ликвидационной квоты, выберите один из пунктов четвёртой очереди"
        Else
            message = "Чтобы зарегистрировать требование, подлежащее удовлетворению в очередности, предшествующей выплате ликвидационной квоты, выберите один из пунктов третьей очереди"
        End If
        Me.ShowWarning(message)
    End Sub

    Private Sub ShowWarning(ByVal message As String)
        ' Deactivate is suspended while the alert is up so that the focus change does not close
        ' this window; it is reattached after Warning returns.
        RemoveHandler Me.Deactivate, AddressOf Me.FormSelectQueue_Deactivate
        OBVEVO.Common.Alert.Warning(Me, message)
        AddHandler Me.Deactivate, AddressOf Me.FormSelectQueue_Deactivate
    End Sub

    Private Sub FormSelectQueue_Deactivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Deactivate
        Me.Close()
    End Sub

    Private Sub FormSelectQueue_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        RemoveHandler queueUI.Close, AddressOf Me.Close
        RemoveHandler queueUI.RegisterClaim, AddressOf Me.OnRegisterClaim
        RemoveHandler queueUI.UnableRegisterLiquidationQuotaClaim, AddressOf Me.OnUnableRegisterLiquidationQuotaClaim
    End Sub

End Class
End Namespace
