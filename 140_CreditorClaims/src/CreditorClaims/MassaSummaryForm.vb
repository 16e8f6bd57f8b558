' Shows a summary for one proceeding ID in an embedded web browser, with a toolbar above it. The
' constructor stores the ID, writes a waiting-message page into the browser, builds the toolbar
' from the view's current controller and reports the screen to Google Analytics. The view is
' created lazily from the ID and browser, so the ID must be set first. Real content is written
' only when the form loads.
Imports OBVEVO
Imports OBVEVO.UIBase
Imports Xceed.SmartUI
Imports Xceed.SmartUI.Controls.ToolBar

Namespace CreditorClaims
Public Class MassaSummaryForm

  Private Overloads ReadOnly Property View As AssetsView
    Get
      ' Created on first read, so it captures whatever _manProcId holds at that moment; the
      ' constructor assigns the ID before SetToolbarImages first reads View.
      If _view Is Nothing Then _view = New AssetsView(_manProcId, _webBrowser)
      Return _view
    End Get
  End Property

  Public Sub New(ByVal manProcId As Guid)
    InitializeComponent()
    _manProcId = manProcId
    InitToolbar()
    SetToolbarImages()
    Analytics.GoogleAnalytics.Instance().SendScreen(Text)
  End Sub

  Private Sub DisplayContent()
    View.WriteToBrowser()
  End Sub

  Private _view As AssetsView
  Private _manProcId As Guid

  Private Sub InitToolbar()
    pnlBody.SuspendLayout()
    ' Navigating to about:blank gives a document that can be opened and written to, so the
    ' centered waiting message shows until Load writes the view's content.
    _webBrowser.Navigate("about:blank")
    _webBrowser.Document.OpenNew(False)
    _webBrowser.Document.Write("<!DOCTYPE HTML PUBLIC '-//W3C//DTD HTML 4.0 Transitional//EN'><html xmlns='http://www.w3.org/1999/xhtml'><head><meta content='text/html; charset=utf-8' http-equiv='Content-Type'/><title>Подождите, идет загрузка...</title><style type='text/css'>div {font-size:      10pt; font-family:    Tahoma; color:          #000000; height:         100%; width:          100%; text-align:     center; display:        table-cell; vertical-align: middle;} </style></head><body><div><span>Подождите, идет загрузка...</span></div></body></html>")
    _webBrowser.Refresh()
    pnlBody.ResumeLayout(False)
  End Sub

  Private Sub SetToolbarImages()
    ' Привязка кнопок к событиям меню
    ContentViewToolbar = New SmartToolBar(components)

    CType(ContentViewToolbar, SmartControl).BackColor = Color.White
    CType(ContentViewToolbar, Control).Location = New Point(0, 0)
    CType(ContentViewToolbar, Control).Name = "ContentViewToolbar"
    CType(ContentViewToolbar, Control).Size = New Size(664, 30)
    CType(ContentViewToolbar, Control).TabIndex = 0
    CType(ContentViewToolbar, Control).Text = "ContentViewToolbar"
    pnlTop.Controls.Clear()
    pnlTop.Controls.Add(ContentViewToolbar)

    ' Toolbar buttons come from the actions of the view's current controller, with the view passed
    ' along as well, which forces the view to be created here.
    ToolBarHelper.SetUpToolBar(ContentViewToolbar, View.CurController.ToolbarActions, View, New IconList().GetType())
  End Sub

  Private Sub MassaSummaryForm_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
    ' Replaces the waiting page written during construction.
    DisplayContent()
  End Sub
End Class
End Namespace
