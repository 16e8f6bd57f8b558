Imports System.Windows.Forms.Integration

Namespace CreditorClaims
Partial Class ExtBrowserControl
    Inherits BaseContentView

    Private components As System.ComponentModel.IContainer
    Private WithEvents m_SearchPanel As New ElementHost
    Private _statusLabel As New Label
    Private ReadOnly _progressBar As New PictureBox

    Protected Overrides Sub Dispose(disposing As Boolean)
        RemoveHandler Browser.Navigating, AddressOf Browser_Navigating
        RemoveHandler Me.Resize, AddressOf BaseExtBrowserControl_Resize
        RemoveHandler Browser.Navigated, AddressOf Browser_Navigated
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    Private Sub InitializeComponent()

        Me.SetStyle(ControlStyles.SupportsTransparentBackColor, True)

        Me._progressBar.Image = OBVEVO.UIBase.IconList.GetImage("LoadBar.gif")
        Me._progressBar.Size = Me._progressBar.Image.Size
        Me._progressBar.BackColor = Color.Transparent
        Me.SetProgressVisible(False)
        Me._statusLabel.BackColor = Color.Transparent
        Me._statusLabel.Location = New Point(Me._progressBar.Location.X, Me._progressBar.Location.Y + Me._progressBar.Image.Size.Height + Me._statusIndent)
        Me._statusLabel.AutoSize = True

        Me.Panel2.Controls.Add(Me._progressBar)
        Me.Panel2.Controls.Add(Me._statusLabel)

        components = New System.ComponentModel.Container
        Browser = OBVEVO.Analytics.Forms.Browser.BrowserInstance()

        Me.Panel2.SuspendLayout()

        Me.SuspendLayout()

        Panel2.Controls.Add(Browser)
        Panel2.Name = "Panel2"
        Browser.BackColor = System.Drawing.SystemColors.Control
        Browser.Dock = System.Windows.Forms.DockStyle.Fill
        Browser.ForeColor = System.Drawing.SystemColors.Control
        Browser.Location = New System.Drawing.Point(0, 0)
        Browser.Name = "Browser"
        Browser.Size = New System.Drawing.Size(664, 406)
        Browser.TabIndex = 4
        Browser.ObjectForScripting = Me
        OBVEVO.Analytics.Forms.Browser.ResetContent()
        Me.m_SearchPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PanelStatusBottom.Controls.Add(m_SearchPanel)
        Me.PanelStatusBottom.Controls.SetChildIndex(m_SearchPanel, 0)
        Me.Name = "BaseExtBrowserControl"
        Me.Controls.SetChildIndex(Me.Panel2, 0)
        Me.Panel2.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
End Namespace
