' Lets the user pick which optional items go into a message by editing an EfrsbMessageSettingsInfo
' object with five flags through check boxes. The Load event copies the object's flags into the
' boxes. Only the Save button copies them back, writing into the same object that callers read
' through GetEfrsbMessageSettingsInfo. Two help icons show their tooltip text on hover and on left
' click.
Imports OBVEVO.UIBase
Imports OBVEVO.Domain.Efrsb

Namespace OBVEVO.Interop.Forms

Public Class FormEfrsbMessageSettings

    Private Sub New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' A non-null argument becomes the edited object itself, so saving changes the caller's own
    ''' instance. Passing Nothing keeps the new default instance from the field initializer.
    ''' </summary>
    Public Sub New(ByVal efrsbMessageSettingsInfo As EfrsbMessageSettingsInfo)

        Me.New()

        If efrsbMessageSettingsInfo IsNot Nothing Then
            Me._EfrsbMessageSettingsInfo = efrsbMessageSettingsInfo
        End If

    End Sub

    ''' <summary>
    ''' Both help boxes use the same icon. Any failure while loading it is swallowed, so the form
    ''' still opens, just without images.
    ''' </summary>
    Private Sub LoadIcons()

        Try
            pbHeaderHelp.Image = IconList.GetImage("help_icon.png")
            pbDateNextCourtHearingHelp.Image = IconList.GetImage("help_icon.png")
        Catch
        End Try

    End Sub

    ''' <summary>
    ''' Runs from the Load handler, so the boxes show the object's current flags before the user can
    ''' change them.
    ''' </summary>
    Private Sub LoadEfrsbMessageSettingsInfo()

        cbTelephoneAU.Checked = GetEfrsbMessageSettingsInfo.ShowTelephoneAU
        cbFaxAU.Checked = GetEfrsbMessageSettingsInfo.ShowFaxAU
        cbMobilePhoneAU.Checked = GetEfrsbMessageSettingsInfo.ShowMobilePhoneAU
        cbEMailAU.Checked = GetEfrsbMessageSettingsInfo.ShowEMailAU
        cbDateNextCourtHearing.Checked = GetEfrsbMessageSettingsInfo.ShowDateNextCourtHearing

    End Sub

    ''' <summary>
    ''' Only btnSave_Click calls this, so changes to the check boxes reach the object only after
    ''' Save is clicked.
    ''' </summary>
    Private Sub SaveEfrsbMessageSettingsInfo()

        GetEfrsbMessageSettingsInfo.ShowTelephoneAU = cbTelephoneAU.Checked
        GetEfrsbMessageSettingsInfo.ShowFaxAU = cbFaxAU.Checked
        GetEfrsbMessageSettingsInfo.ShowMobilePhoneAU = cbMobilePhoneAU.Checked
        GetEfrsbMessageSettingsInfo.ShowEMailAU = cbEMailAU.Checked
        GetEfrsbMessageSettingsInfo.ShowDateNextCourtHearing = cbDateNextCourtHearing.Checked

    End Sub

    Private ReadOnly _EfrsbMessageSettingsInfo As New EfrsbMessageSettingsInfo

    Public ReadOnly Property GetEfrsbMessageSettingsInfo() As EfrsbMessageSettingsInfo
        Get
            Return _EfrsbMessageSettingsInfo
        End Get
    End Property

    Private Sub FormEfrsbMessageSettings_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        LoadEfrsbMessageSettingsInfo()
        LoadIcons()

    End Sub

    Private Sub btnSave_Click(sender As Object, e As EventArgs) Handles btnSave.Click
        SaveEfrsbMessageSettingsInfo()
    End Sub

    ''' <summary>
    ''' Only a left click shows help: the tooltip is first hidden, then shown 10 pixels right of and
    ''' below the cursor for 10000 ms.
    ''' </summary>
    Private Sub pbHelpAll_MouseClick(sender As Object, e As MouseEventArgs) Handles pbHeaderHelp.MouseClick, pbDateNextCourtHearingHelp.MouseClick
        If e.Button = Windows.Forms.MouseButtons.Left Then
            Dim pb = CType(sender, Control)
            If pb IsNot Nothing Then
                Dim toolTipText = ttHelp.GetToolTip(pb)
                If Not String.IsNullOrEmpty(toolTipText) Then
                    ttHelp.Hide(Me)
                    ttHelp.Show(toolTipText, pb, e.X + 10, e.Y + 10, 10000)
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Hover shows the same text at the default position. MouseLeave hides it again.
    ''' </summary>
    Private Sub pbHelpAll_MouseHover(sender As Object, e As EventArgs) Handles pbHeaderHelp.MouseHover, pbDateNextCourtHearingHelp.MouseHover
        Dim pb = CType(sender, Control)
        If pb IsNot Nothing Then
            Dim toolTipText = ttHelp.GetToolTip(pb)
            If Not String.IsNullOrEmpty(toolTipText) Then
                ttHelp.Show(toolTipText, pb)
            End If
        End If
    End Sub

    Private Sub pbHelpAll_MouseLeave(sender As Object, e As EventArgs) Handles pbHeaderHelp.MouseLeave, pbDateNextCourtHearingHelp.MouseLeave
        ttHelp.Hide(CType(sender, Control))
    End Sub

End Class

End Namespace
