Namespace CreditorClaims
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class BudgetSettingsControl
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents panelMain As System.Windows.Forms.Panel
    Friend WithEvents BudgetSettingsList As CreditorClaims.BudgetGridControl

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.panelMain = New System.Windows.Forms.Panel()
        Me.BudgetSettingsList = New CreditorClaims.BudgetGridControl()
        Me.panelMain.SuspendLayout()
        Me.SuspendLayout()
        '
        'panelMain
        '
        Me.panelMain.Controls.Add(Me.BudgetSettingsList)
        Me.panelMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.panelMain.Location = New System.Drawing.Point(0, 0)
        Me.panelMain.Name = "panelMain"
        Me.panelMain.Size = New System.Drawing.Size(544, 336)
        Me.panelMain.TabIndex = 15
        '
        'BudgetSettingsList
        '
        Me.BudgetSettingsList.Dock = System.Windows.Forms.DockStyle.Fill
        Me.BudgetSettingsList.Location = New System.Drawing.Point(0, 0)
        Me.BudgetSettingsList.Name = "BudgetSettingsList"
        Me.BudgetSettingsList.Size = New System.Drawing.Size(544, 336)
        Me.BudgetSettingsList.TabIndex = 6
        '
        'BudgetSettings
        '
        Me.Controls.Add(Me.panelMain)
        Me.Name = "BudgetSettings"
        Me.Size = New System.Drawing.Size(544, 336)
        Me.panelMain.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
End Namespace
