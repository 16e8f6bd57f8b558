' Switches the template workspace between its procedure-template and action-template sections.
' Each Show method records the section key, puts a new section controller into the shared
' AMABaseController.m_Inst slot, assigns a new grid and sets toolbar visibility. RefreshSection
' then swaps the grid into the form panel and loads it. For action templates the procedure list is
' filled first, so ProcedureID is checked before the grid reads data.
Imports OBVEVO.UIBase
Imports OBVEVO.Common

Namespace CreditorClaims
Public Class TemplateSectionController
  Inherits MainController

  ''' <summary>
  ''' Shadows the base state with a typed cast of View.State.
  ''' </summary>
  Public Shadows ReadOnly Property AMAState() As TemplateState2
    Get
      Return CType(View.State, TemplateState2)
    End Get
  End Property

  Public Sub New(aView As IView)
    MyBase.New(aView)
    AMABaseController.m_Inst = Me
  End Sub

  ''' <summary>
  ''' Returns True for every id, so the guard in DoCommand never exits.
  ''' </summary>
  Public Overrides Function EnabledCommand(id As String) As Boolean
    Return True
  End Function

#Region "Do"
  Public Overrides Sub DoCommand(id As String)
    GAppContext.Instance.MainForm.Cursor = Windows.Forms.Cursors.WaitCursor
    Try
      If Not EnabledCommand(id) Then Exit Sub
      Select Case id
        Case SectionKeys.ProcedureTemplate
          ShowProcedureTemplates()
        Case SectionKeys.ActionTemplate
          ShowActionTemplates()
        Case Else
          MyBase.DoCommand(id)
      End Select
    Catch ex As Exception
      Alert.ShowErrorBox(ex)
    Finally
      GAppContext.Instance.MainForm.Cursor = Windows.Forms.Cursors.Default
    End Try
  End Sub


  Public Sub ShowProcedureTemplates()

    AMAState.CurrentSection = SectionKeys.ProcedureTemplate

    AMABaseController.m_Inst = New ProcedureTemplateController2(View)

    AMAState.ContentView = New ProcedureTemplateGrid()
    AMAState.FormActionTemplate.toolbarMain.Visible = False
    RefreshSection()
  End Sub


  Public Sub ShowActionTemplates()

    AMAState.CurrentSection = SectionKeys.ActionTemplate

    AMABaseController.m_Inst = New ActionTemplateController(View)

    AMAState.ContentView = New ActionTemplateGrid()
    AMAState.FormActionTemplate.toolbarMain.Visible = True

    AMABaseController.m_Inst.DoCommand("FillProcedureList")
    RefreshSection()
  End Sub

  Private Sub RefreshSection()
    AddHandler AMAState.GridContentView.ChangedSelectedRows, AddressOf UpdateToolbarActions
    RefreshView()
    RefreshContentView(AMAState.ContentView)
    AMAState.FormActionTemplate.UpdateProcedureName()
    OnViewLoaded()

  End Sub

  Private Sub RefreshContentView(aContentView As BaseContentView)

    ' Copies the children to an array before clearing and disposing them, so disposal does not
    ' change a collection while it is being iterated.
    Dim oldControls(AMAState.FormActionTemplate.pnlRightBottom.Controls.Count - 1) As Control
    AMAState.FormActionTemplate.pnlRightBottom.Controls.CopyTo(oldControls, 0)
    AMAState.FormActionTemplate.pnlRightBottom.Controls.Clear()
    For Each oldControl As Control In oldControls
      oldControl.Dispose()
    Next
    AMAState.FormActionTemplate.pnlRightBottom.Controls.Add(aContentView)
    aContentView.Dock = DockStyle.Fill

    aContentView.LoadData()

  End Sub

  Protected Sub RefreshView()
    UiCommandHelper.RefreshFormNavigation(AMAState)
  End Sub

  Protected Sub OnViewLoaded()
  End Sub

  Private Sub RefreshPanelActions()
  End Sub

  Private Sub UpdateToolbarActions()
    RefreshPanelActions()
  End Sub

#End Region

End Class
End Namespace
