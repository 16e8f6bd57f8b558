' Shows every procedure from ProcedureBO.GetAll in a read-only, single-selection grid so the user
' can pick one. On Load the form creates its controller and state, builds the column settings,
' binds the data and adds a search box to the toolbar. It then fits its height to the row count
' and preselects the workspace's current procedure. Typing in the search box highlights matching
' rows and jumps to the first match. Each current-row change is copied into the state, and
' ProcedureID is read from that state.
Imports OBVEVO.Data
Imports OBVEVO.Data.BO
Imports OBVEVO.Common.CS.USettings
Imports Xceed.Grid

Imports OBVEVO.UIBase
Imports OBVEVO.Common.CS
Imports OBVEVO.Analytics
Imports OBVEVO.Common.CS.UI
Imports OBVEVO.Common.CS.UI.Helpers
Imports Xceed.SmartUI.Controls.ToolBar

Namespace CreditorClaims
Public Class ProcedureListLookupForm

   Public Sub New()
      MyBase.New()
      'This call is required by the Windows Form Designer.
      InitializeComponent()
      'Add any initialization after the InitializeComponent() call
      GoogleAnalytics.Instance().SendScreen(Text)
   End Sub

   ''' <summary>
   ''' Keeps the given control so that Load can place the form against it.
   ''' </summary>
   Public Sub New(ByVal anchorControl As Control)
      Me.New()
      m_eEfrsbSetting = anchorControl
   End Sub
#Region "PROPERTIES"
   Private m_eEfrsbSetting As Control

   Private m_oController As ProcedureTemplateController

   Public Property Controller() As IController Implements IView.Controller
      Get
         Return Me.m_oController
      End Get

      Set(ByVal oValue As IController)
         ' CType throws InvalidCastException if the value is not a ProcedureTemplateController.
         Me.m_oController = CType(oValue, ProcedureTemplateController)
      End Set
   End Property

   Private m_oState As ProcedureTemplateState

   Public Property State() As IState Implements IView.State
      Get
         Return Me.m_oState
      End Get

      Set(ByVal oValue As IState)
         Me.m_oState = CType(oValue, ProcedureTemplateState)
      End Set
   End Property
   ''' <summary>
   ''' Возвращает выбранный шаблон процедуры.
   ''' </summary>
   Public ReadOnly Property ProcedureID() As Guid

      Get
         ' The state is only created in Load, so reading this before the form has loaded throws
         ' NullReferenceException.
         Return m_oState.ProcedureID
      End Get
   End Property

   Private m_procedureDS As ProcedureDS = Nothing

   Private ReadOnly Property AMAState() As WorkspaceState
      Get
         ' Used only to learn which procedure the workspace is on, so ShowNeedObject can preselect
         ' it.
         Return DirectCast(OBVEVO.UIBase.AMABaseController.Instance, MainController).AMAState
      End Get
   End Property

   Private m_gridSettings As GridSettings

#End Region

   Private m_oSearchControl As SearchControl


   Private Sub ProcedureListLookupForm_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
      m_oController = New ProcedureTemplateController(Me)
      m_oState = New ProcedureTemplateState(Me)

      ' The order matters. InitializeList builds m_gridSettings, and both DataLoad and AddSearch
      ' read it. AddSearch creates m_oSearchControl, which ResizeSelf then sizes.
      Me.m_procedureDS = ProcedureBO.GetAll()

      InitializeList()

      '' вешаем данные на грид
      ProcedureSelectorGrid.DataLoad(m_gridSettings, Controller, Me.m_procedureDS.Procedure, False)

      AddSearch()

      ProcedureSelectorGrid.RefreshView()

      ResizeSelf()

      ShowNeedObject()

      ' When the constructor that takes a control is used, that control places the form. The offset
      ' 460 matches the form's fixed width, so both right edges line up. For example, a 600 px
      ' wide control puts the form at x = 140, top = 0 in the control's coordinates.
      If m_eEfrsbSetting IsNot Nothing Then
         Me.DesktopLocation = m_eEfrsbSetting.PointToScreen(New Point(m_eEfrsbSetting.Width - 460, 0))
      End If
   End Sub

   Private Sub AddSearch()
      m_oSearchControl = New SearchControl
      ProcedureSelectorToolbar.Items.Add(Me.m_oSearchControl)
      ' The search box offers one choice for each visible column, keyed by column name, which
      ' tbSearch_OnTextChanged later uses to pick the cell.
      For Each colSetting As ColumnSettings In m_gridSettings.GetVisibleColumns()
         Me.m_oSearchControl.AddItem(colSetting.Title, colSetting.Name)
      Next
      ' The cast reaches the inner text box, so every keystroke runs the search again.
      AddHandler CType(Me.m_oSearchControl, TextBoxTool).VirtualTextBox.TextChanged, AddressOf Me.tbSearch_OnTextChanged
   End Sub

   Private Sub InitializeList()
      ProcedureSelectorGrid.StartLoading()

      '' Создаем гриду колонки
      CreateGridSettings()
      ' настраиваем внешний вид грида
      SetupGrid()

      ProcedureSelectorGrid.EndLoading()
   End Sub

   Private Sub ResizeSelf()
      ' Each row counts as 18 px. For example, 5 rows give 90, and with a 25 px toolbar the client
      ' height becomes 25 + 90 + 14 = 129; the width is unchanged.
      Dim realGridHeight As Integer = 18 * ProcedureSelectorGrid.Grid.DataRows.Count
      Me.ClientSize = New Size(Me.ClientSize.Width, ProcedureSelectorToolbar.Height + realGridHeight + 14)
      Me.m_oSearchControl.SetWidth(ProcedureSelectorToolbar.Width - 8)
   End Sub

   Private Sub ShowNeedObject()
      For Each dRC As DataRow In ProcedureSelectorGrid.Grid.DataRows
         Dim currentProcedureId As Guid = CType(dRC.Cells("procedure_id").Value, Guid)
         ' The first row whose id matches is selected, made current and scrolled into view. If no
         ' row matches, the selection is left as the grid set it.
         If currentProcedureId = AMAState.ProcedureID Then
            ProcedureSelectorGrid.Grid.SelectedRows.Clear()
            ProcedureSelectorGrid.Grid.SelectedRows.Add(dRC)
            ProcedureSelectorGrid.Grid.CurrentRow = dRC
            dRC.BringIntoView()
            Return
         End If
      Next
   End Sub

   Private Sub tbSearch_OnTextChanged(ByVal sender As Object, ByVal e As EventArgs)
      ' Every row is reset first so earlier matches don't stay lit. When search is off or the text
      ' is blank, nothing is highlighted and the current row stays.
      Me.ClearHighLightRows()
      If m_oSearchControl.IsSearch Then
         If CType(Me.m_oSearchControl, TextBoxTool).VirtualTextBox.Text.Trim() <> String.Empty Then
            Dim normalRows As New ArrayList()
            For Each dRC As DataRow In ProcedureSelectorGrid.Grid.DataRows
               ' The match is a case-insensitive substring test on the painted text of the chosen
               ' column. For example, "obs" matches a cell showing "Observation", because both
               ' sides are upper-cased.
               If dRC.Cells(m_oSearchControl.SelectItemName).GetTextToPaint.ToUpper.IndexOf(CType(Me.m_oSearchControl, TextBoxTool).VirtualTextBox.Text.ToUpper) <> -1 Then
                  dRC.BackColor = SystemColors.Highlight
                  dRC.ForeColor = SystemColors.ActiveCaptionText
                  normalRows.Add(dRC)
               End If
            Next
            ' Matches are collected in grid order, so the topmost match becomes current.
            ChangeActiveRow(normalRows)
         End If
      End If
   End Sub


   Private Sub ClearHighLightRows()
      For Each dRC As DataRow In ProcedureSelectorGrid.Grid.DataRows
         dRC.BackColor = SystemColors.Window
         dRC.ForeColor = SystemColors.ControlText
      Next
   End Sub

   Private Sub CreateGridSettings()
      m_gridSettings = New GridSettings("Procedure Selector", "", "", True)
      ' These names must match the columns of the Procedure table. ShowNeedObject reads
      ' "procedure_id" back as a Guid, so renaming it breaks the preselection.
      GridHelper.MakeColumn(m_gridSettings, "procedure_id", "id", 0, True, False)
      GridHelper.MakeColumn(m_gridSettings, "readablename", "Наименование", 370, False, True)
      GridHelper.MakeColumn(m_gridSettings, "shortname", "Сокращенное наименование", 65, False, True)
   End Sub

#Region "UI Grid's Logic"

   Private Sub SetupGrid()
      '' Disabling cell navigation indicator below the grid
      ProcedureSelectorGrid.Grid.AllowCellNavigation = False
      ProcedureSelectorGrid.Grid.Font = New Font("Tahoma", 9.75!, FontStyle.Regular, GraphicsUnit.Point, CType(204, Byte))
      ProcedureSelectorGrid.Grid.GridLineBackColor = Color.WhiteSmoke
      ProcedureSelectorGrid.Grid.GridLineColor = Color.WhiteSmoke
      ProcedureSelectorGrid.Grid.ReadOnly = True
      ProcedureSelectorGrid.Grid.RowSelectorPane.Visible = False
      ProcedureSelectorGrid.Grid.RowSelectorPane.Width = 0
      ProcedureSelectorGrid.Grid.SelectionMode = System.Windows.Forms.SelectionMode.One
      ProcedureSelectorGrid.Grid.ShowTreeLines = False
      ProcedureSelectorGrid.Grid.BorderStyle = System.Windows.Forms.BorderStyle.None

      With Me.ProcedureSelectorGrid.Grid
         ' Removing the fixed header rows means no header row sits above the list. ResizeSelf's
         ' height formula counts only the toolbar and the data rows.
         .FixedHeaderRows.Clear()
      End With

      AddHandler ProcedureSelectorGrid.Grid.CurrentRowChanged, AddressOf Me.ProcedureEnterTemplate_CurrentRowChanged
   End Sub

   Private Sub ProcedureEnterTemplate_CurrentRowChanged(ByVal Sender As Object, ByVal e As EventArgs)
      ' A missing current row clears SelectedRow, so the state never keeps a row that is no longer
      ' current.
      If ProcedureSelectorGrid.Grid.CurrentRow Is Nothing Then
         m_oState.SelectedRow = Nothing
      Else
         m_oState.SelectedRow = CType(ProcedureSelectorGrid.Grid.CurrentRow, DataRow)
      End If
   End Sub

   Private Sub ChangeActiveRow(ByVal normalRows As ArrayList)
      ' With no matches, the current row and the selection stay as they were.
      If normalRows.Count <> 0 Then
         ProcedureSelectorGrid.Grid.CurrentRow = CType(normalRows.Item(0), DataRow)
         ProcedureSelectorGrid.Grid.SelectedRows.Clear()
         ProcedureSelectorGrid.Grid.SelectedRows.Add(ProcedureSelectorGrid.Grid.CurrentRow)
         ' Scrolls so that the first match is the top visible row.
         ProcedureSelectorGrid.Grid.FirstVisibleRow = ProcedureSelectorGrid.Grid.CurrentRow
      End If
   End Sub
#End Region

End Class
End Namespace
