Imports OBVEVO
Imports OBVEVO.UIBase

Namespace ManagerProcedureForms
Partial Class AnalyticsBrowserPage

    ''' <summary>
    ''' Панель поиска
    ''' </summary>
    Private WithEvents m_SearchPanel As New Windows.Forms.Integration.ElementHost
    Private components As System.ComponentModel.IContainer
    Private _browser As Analytics.Forms.Browser
    Private m_WaitingLabel As Label = New Label
    ''' <summary>
    ''' Иконка загрузки страницы
    ''' </summary>
    Private ReadOnly _loadPicture As PictureBox = New PictureBox

    Protected Overrides Sub Dispose(ByVal isDisposing As Boolean)
        RemoveHandler Browser.Navigating, New WebBrowserNavigatingEventHandler(AddressOf Browser_Navigating)
        RemoveHandler Resize, New EventHandler(AddressOf OnPanel1SizeChanged)
        RemoveHandler Browser.Navigated, New WebBrowserNavigatedEventHandler(AddressOf Browser_Navigated)
        Try
            If isDisposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(isDisposing)
        End Try
    End Sub

    Private Sub InitializeComponent()
        Me.SetStyle(ControlStyles.SupportsTransparentBackColor, True)
        _loadPicture.Image = IconList.GetImage("LoadBar.gif")
        _loadPicture.Size = _loadPicture.Image.Size
        _loadPicture.BackColor = Color.Transparent
        SetLoadBarVisible(False)
        m_WaitingLabel.BackColor = Color.Transparent
        m_WaitingLabel.Location = New Point(_loadPicture.Location.X, _loadPicture.Location.Y + _loadPicture.Image.Size.Height + _indent)
        m_WaitingLabel.AutoSize = True
        Me.Panel2.Controls.Add(_loadPicture)
        Me.Panel2.Controls.Add(m_WaitingLabel)
        Me.components = New System.ComponentModel.Container()
        Me.Browser = Analytics.Forms.Browser.BrowserInstance
        Me.Panel2.SuspendLayout()
        Me.SuspendLayout()
        ' 
        ' Browser
        ' 
        Me.Panel2.Controls.Add(Me.Browser)
        Me.Panel2.Name = "Panel2"
        Me.Browser.BackColor = SystemColors.Control
        Me.Browser.Dock = DockStyle.Fill
        Me.Browser.ForeColor = SystemColors.Control
        Me.Browser.Location = New Point(0, 0)
        Me.Browser.Name = "Browser"
        Me.Browser.Size = New Size(664, 406)
        Me.Browser.TabIndex = 4
        Me.Browser.ObjectForScripting = Me
        Analytics.Forms.Browser.ResetContent()
        'Инизиализация панели поиска
        Me.m_SearchPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PanelStatusBottom.Controls.Add(Me.m_SearchPanel)
        Me.PanelStatusBottom.Controls.SetChildIndex(Me.m_SearchPanel, 0)
        Me.Name = "BaseExtBrowserControl"
        Me.Controls.SetChildIndex(Me.Panel2, 0)
        Me.Panel2.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class

End Namespace
