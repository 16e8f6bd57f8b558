' Defines the editing form for a manager-procedure action, with its designer-created controls and
' its state. The constructor runs in a fixed order. InitializeComponent creates the controls, then
' ConfigureParamGrid restyles the parameter grid as a read-only, display-only list. Next a 20×20
' image list is attached to the toolbar, and the screen's DPI scale is measured for later sizing.
' The id fields, flags, datasets and the three parameter-id arrays are instance state that the
' class's other methods share. Dispose releases the designer's component container before the base
' form cleans up.
Imports OBVEVO.Common
Imports OBVEVO.Common.CS
Imports OBVEVO.Common.CS.USettings
Imports OBVEVO.Domain
Imports OBVEVO.Data
Imports OBVEVO.Data.Stores
Imports OBVEVO.Data.StoreProcedures
Imports OBVEVO.UIBase
Imports OBVEVO.Reports
Imports OBVEVO.UIBase.PropertyHelpers
Imports log4net
Imports OBVEVO.Data.DBHelpers
Namespace ManagerProcedureForms
Partial Public Class ActionEditForm
    Inherits System.Windows.Forms.Form
    ''' <summary>
    ''' The logger is Shared, so every instance of the form writes through one logger keyed to the
    ''' ActionEditForm type.
    ''' </summary>
    Private Shared _log As ILog = LogManager.GetLogger(GetType(ActionEditForm))
#Region " Windows Form Designer generated code "

    'Required by the Windows Form Designer
    Private _components As System.ComponentModel.IContainer

    ''' <summary>
    ''' These are designer-managed controls; WithEvents lets methods attach to their events through
    ''' Handles clauses.
    ''' </summary>
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents tabProps As System.Windows.Forms.TabControl
    Friend WithEvents btnOk As StandardImageButton
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents txtName As System.Windows.Forms.TextBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents txtDescription As System.Windows.Forms.TextBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents txtDeadline As System.Windows.Forms.TextBox
    Friend WithEvents lblDeadlineDescription As System.Windows.Forms.Label
    Friend WithEvents chkDone As System.Windows.Forms.CheckBox
    Friend WithEvents tabArchive As System.Windows.Forms.TabPage
    Friend WithEvents Panel3 As System.Windows.Forms.Panel
    Friend WithEvents mnuSortPopup As System.Windows.Forms.ContextMenu
    Friend WithEvents ctlToolBar As System.Windows.Forms.ToolBar
    Friend WithEvents btnSort As System.Windows.Forms.ToolBarButton
    Friend WithEvents btnRefresh As System.Windows.Forms.ToolBarButton
    Friend WithEvents Panel7 As System.Windows.Forms.Panel
    Friend WithEvents Panel8 As System.Windows.Forms.Panel
    Friend WithEvents _docHeaderPanel As System.Windows.Forms.Panel
    Friend WithEvents _docFooterPanel As System.Windows.Forms.Panel
    Friend WithEvents _docToolbarPanel As System.Windows.Forms.Panel
    Friend WithEvents _docSearchPanel As System.Windows.Forms.Panel
    Friend WithEvents _docStatusPanel As System.Windows.Forms.Panel
    Friend WithEvents _docIconPanel As System.Windows.Forms.Panel
    Friend WithEvents _docDetailPanel As System.Windows.Forms.Panel
    Friend WithEvents _docSummaryPanel As System.Windows.Forms.Panel
    Friend WithEvents _docAttachPanel As System.Windows.Forms.Panel
    Friend WithEvents _docSignPanel As System.Windows.Forms.Panel
    Friend WithEvents _docNotePanel As System.Windows.Forms.Panel
    Friend WithEvents _docLinkPanel As System.Windows.Forms.Panel
    Friend WithEvents _paramsPanel As System.Windows.Forms.Panel
    Friend WithEvents _docsPanel As System.Windows.Forms.Panel

    Friend WithEvents _docsParamsFlow As System.Windows.Forms.FlowLayoutPanel
    Friend WithEvents _copyFileCheck As System.Windows.Forms.CheckBox
    Friend WithEvents _mailOutCheck As System.Windows.Forms.CheckBox
    Friend WithEvents _recommendationTab As System.Windows.Forms.TabPage
    Friend WithEvents _recommendationBox As System.Windows.Forms.TextBox
    Friend WithEvents _reportTab As System.Windows.Forms.TabPage
    Friend WithEvents _reportHeaderPanel As System.Windows.Forms.Panel
    Friend WithEvents _reportBodyPanel As System.Windows.Forms.Panel
    Friend WithEvents _reportFooterPanel As System.Windows.Forms.Panel
    Friend WithEvents _reportLabel As System.Windows.Forms.Label
    Friend WithEvents _doneCloneCheck As System.Windows.Forms.CheckBox
    Friend WithEvents _doneDatePanel As System.Windows.Forms.Panel
    Friend WithEvents _doneActionPanel As System.Windows.Forms.Panel
    Friend WithEvents _actionReportLabel As System.Windows.Forms.Label
    Friend WithEvents _actionReportBox As System.Windows.Forms.TextBox
    Friend WithEvents _generalTab As System.Windows.Forms.TabPage
    Friend WithEvents _documentTab As System.Windows.Forms.TabPage
    Friend WithEvents _archiveGrid As SingleClickEditGrid
    Friend WithEvents _openDocumentButton As System.Windows.Forms.ToolBarButton
    Friend WithEvents _deleteDocumentButton As System.Windows.Forms.ToolBarButton
    Friend WithEvents _renameDocumentButton As System.Windows.Forms.ToolBarButton
    Friend WithEvents _createMailOutButton As System.Windows.Forms.ToolBarButton
    Friend WithEvents _exportToolButton As System.Windows.Forms.ToolBarButton
    Friend WithEvents _copyDocumentButton As System.Windows.Forms.ToolBarButton
    Friend WithEvents _printToolButton As System.Windows.Forms.ToolBarButton
    Friend WithEvents _documentListView As ActionDocumentList
    Friend WithEvents _deadlineModLink As System.Windows.Forms.LinkLabel
    Friend WithEvents _deadlineDatePicker As OBVEVO.Common.DatePicker
    Friend WithEvents _validationTip As System.Windows.Forms.ToolTip
    Friend WithEvents _dateDoneLabel As System.Windows.Forms.Label
    Friend WithEvents _dateDoneTextBox As System.Windows.Forms.TextBox
    Friend WithEvents _hiddenLabel As System.Windows.Forms.Label
    Friend WithEvents _openButton As StandardImageButton
    Friend WithEvents _docsHost As System.Windows.Forms.Integration.ElementHost
    Friend WithEvents _paramGrid As OBVEVO.UIBase.BaseXceedListControl
    Friend WithEvents _hiddenCheck As System.Windows.Forms.CheckBox
    Friend WithEvents _addManagerSignCheck As System.Windows.Forms.CheckBox
    Friend WithEvents _dateDoneDatePicker As OBVEVO.Common.DatePicker
#End Region
    Friend State As DocumentComboBox = New DocumentComboBox()
    ''' <summary>
    ''' This placeholder text is also the starting value of ContinueReasonText, so the two stay
    ''' equal until a reason is assigned.
    ''' </summary>
    Protected Const SelectLabel As String = "Выбрать…"
    ''' <summary>
    ''' The Guid ids start as Guid.Empty and stay so until the form is given an action, procedure or
    ''' context.
    ''' </summary>
    Private _procedureId As Guid
    Private _managerId As Guid
    Private _procedureId2 As Guid
    Private ContextId As Guid
    Private _actionId As Guid
    Private ItemId As Guid
    Private FolderId As Guid
    Private IsBuilder As Boolean = False
    Private _selectedCount As Integer = 0
    Private PortalAssigned As Boolean
    ''' <summary>
    ''' Unlike the other flags, _isLoaded starts as True rather than False.
    ''' </summary>
    Private _isLoaded As Boolean = True
    Private _acceptOnClose As Boolean
    Private _isDone As Boolean
    Private _doneChanged As Boolean
    Private _deadlineModified As Boolean
    Private _deadlineModified2 As Boolean
    Private _isEditing As Boolean
    Private _actionData As ActionDS
    Private _viewActionData As ViewMngProcActionDS
    ''' <summary>
    ''' _archiveData, _internalData, _documentItems and _generationContext are created with the
    ''' instance, so they are never Nothing after construction. _actionData, _viewActionData and
    ''' _managerProcedureData stay Nothing until assigned.
    ''' </summary>
    Private _archiveData As DocumentArchiveDS = New DocumentArchiveDS()
    Private _managerProcedureData As ManagerProcedureDS
    Private _documentItems As List(Of DocumentComboBoxItem) = New List(Of DocumentComboBoxItem)()
    Private _viewActionRow As ViewMngProcActionDS.ViewMngProcActionRow
    Protected Shadows ParentForm As System.Windows.Forms.Form
    Private _generationContext As GenerationContext = New GenerationContext()
    Private _generator As BaseGenerator
    ''' <summary>
    ''' The completion callback defaults to Nothing, so any code that invokes it has to test for
    ''' that first.
    ''' </summary>
    Private _onCompleted As Action(Of ActionEditForm) = Nothing
    ''' <summary>
    ''' Because the field is ReadOnly, it can only be set in its declaration or in a constructor,
    ''' and the reference cannot be replaced afterwards.
    ''' </summary>
    Private ReadOnly _tracker As MailOutCreator
    Private _descriptionChanged As Boolean = False
    Private _doneManuallySet As Boolean = False
    Private _dpiScale As Double
    Private _internalData As InternalDS = New InternalDS()
    Private _selectedPropsRow As InternalDS.PropsRow
    Private _editingPropsRow As InternalDS.PropsRow
    Private _originalPropsRow As InternalDS.PropsRow
    Private _hasRequestDataParam As Boolean = False
    Private _hasSpouseParam As Boolean = False
    Private _hasRequestParam As Boolean = False
    Private _hasOtherParam As Boolean = False
    Private MailOutChosen As Boolean = False
    Private ContactEmailSelected As Boolean = False
    Private PostalAddressSelected As Boolean = False
    ''' <summary>
    ''' ReadOnly fixes only the array reference, not its elements. Ids such as 274, 411, 10057 and
    ''' 10373 occur both here and in _paramIds, so one id can belong to both sets.
    ''' </summary>
    Private ReadOnly _activeParamIds As Long() = New Long() {10373L, 10056L, 10376L, 10325L, 10439L, 10438L, 10436L, 10057L, 274L, 10313L, 411L, 10446L, 390L, 10260L, 10100L, 10130L, 10410L, 10428L, 10391L, 10055L, 272L, 10067L, 284L, 10225L, 406L, 10244L, 373L, 10218L, 349L, 10455L, 10457L, 10473L, 10476L, 495L}
    ''' <summary>
    ''' The list is mostly ascending but not fully sorted: 465 comes before 464, and 10557 comes
    ''' before 10550. A membership test on it therefore has to scan the array rather than rely on a
    ''' binary search.
    ''' </summary>
    Private ReadOnly _paramIds As Long() = New Long() {10L, 11L, 50L, 47L, 51L, 186L, 214L, 274L, 365L, 411L, 423L, 424L, 425L, 426L, 427L, 428L, 431L, 432L, 435L, 436L, 444L, 445L, 453L, 454L, 455L, 456L, 457L, 458L, 459L, 460L, 461L, 465L, 464L, 470L, 471L, 472L, 473L, 474L, 478L, 479L, 480L, 496L, 10050L, 10057L, 10163L, 10313L, 10325L, 10373L, 10376L, 10392L, 10422L, 10436L, 10438L, 10439L, 10443L, 10444L, 10446L, 10508L, 10509L, 10510L, 10511L, 10523L, 10524L, 10525L, 10526L, 10527L, 10528L, 10529L, 10530L, 10531L, 10532L, 10533L, 10534L, 10540L, 10541L, 10542L, 10543L, 10555L, 10557L, 10550L, 10551L, 10596L, 10597L, 10598L, 10599L, 10600L, 10601L, 10602L, 10603L, 10604L, 10605L, 10606L}
    ''' <summary>
    ''' This is a separate set of seven ids that appears in neither of the other two arrays.
    ''' </summary>
    Private ReadOnly _hiddenParamIds As Long() = New Long() {10621L, 10622L, 10624L, 10625L, 10631L, 10632L, 10633L}
    Private ReadOnly _projectGroup As GARTARO.Domain.ProjectGroup
    Private _contextName As String = String.Empty
    Private ContinueCustomText As String = String.Empty
    Private ContinueReasonText As String = SelectLabel
    Private SelectedMailOut As MailOutDS.MailOutRow = Nothing
    Private _hasLinkedDocs As Boolean = False
    ''' <summary>
    ''' This stays Nothing until a list of hidden property rows is built.
    ''' </summary>
    Private _hiddenProps As List(Of InternalDS.PropsRow) = Nothing
    Private _currentDocument As DocumentDS.DocumentRow = Nothing
    Private _gridSettings As GridSettings
    Private _uiController As DocumentGridController
    Private _sorter As DocumentGridView
    Private _archiveHelper As DocumentGridState

    Public Sub New()
        InitializeComponent()
        ' This must run after InitializeComponent, because it uses ctlParamGrid and its header rows,
        ' which exist only once the designer code has built them.
        ConfigureParamGrid()
        ' An image's position in this list is its ImageIndex for toolbar buttons: 0 refresh, 1
        ' sort, 2 open, 3 del, 4 outcome, 5 SaveTo, 6 edit. Inserting or reordering images shifts
        ' every button that uses a later index.
        Dim images As New ImageList()
        ' Pixels in Magenta are drawn as transparent, so the toolbar background shows through
        ' them.
        images.ColorDepth = ColorDepth.Depth16Bit
        images.ImageSize = New Size(20, 20)
        images.TransparentColor = Color.Magenta
        images.Images.Add(IconList.GetImage("refresh.gif"))
        images.Images.Add(IconList.GetImage("sort.gif"))
        images.Images.Add(IconList.GetImage("open.gif"))
        images.Images.Add(IconList.GetImage("del.gif"))
        images.Images.Add(IconList.GetImage("outcome.gif"))
        images.Images.Add(IconList.GetImage("SaveTo.png"))
        images.Images.Add(IconList.GetImage("edit.gif"))
        ' Clearing the property first detaches whatever list is currently attached before the new
        ' one is set.
        ctlToolBar.ImageList = Nothing
        ctlToolBar.ImageList = images
        ' Using disposes the Graphics object even if reading DpiX throws. The scale is the screen
        ' DPI divided by 96, so 96 DPI gives 1.0, 120 gives 1.25 and 144 gives 1.5.
        Using g As Graphics = Me.CreateGraphics()
            Dim dpiX As Single = g.DpiX
            Dim baseDpi As Single = 96.0F
            _dpiScale = dpiX / baseDpi
        End Using
    End Sub

    ''' <summary>
    ''' The grid is made display-only: cell navigation is off, it is read-only, and it has no row
    ''' selectors, tree lines or border. Every row the grid adds passes through OnAddingParamRow,
    ''' because that handler is attached here.
    ''' </summary>
    Private Sub ConfigureParamGrid()
        AddHandler ctlParamGrid.Grid.AddingDataRow, AddressOf OnAddingParamRow
        ctlParamGrid.Grid.Font = New Font("Segoe UI", 10.25F, FontStyle.Regular, GraphicsUnit.Point, CByte(204))
        ctlParamGrid.Grid.AllowCellNavigation = False
        ctlParamGrid.Grid.[ReadOnly] = True
        ctlParamGrid.Grid.RowSelectorPane.Visible = False
        ctlParamGrid.Grid.RowSelectorPane.Width = 0
        ctlParamGrid.Grid.ShowTreeLines = False
        ctlParamGrid.Grid.BorderStyle = BorderStyle.None
        ' The CType cast throws InvalidCastException if the first fixed header row is not a
        ' MyColumnManagerRow, and indexing fails if the grid has no fixed header rows at all.
        Dim headerRow As MyColumnManagerRow = CType(ctlParamGrid.Grid.FixedHeaderRows(0), MyColumnManagerRow)
        ' Header clicks cannot re-sort the grid, so rows keep the order in which they were added.
        headerRow.AllowSort = False
        headerRow.Height = 30
        headerRow.VerticalAlignment = Xceed.Grid.VerticalAlignment.Center
        headerRow.ForeColor = Color.Black
        headerRow.Font = New Font("Segoe UI", 10.25F, FontStyle.Regular, GraphicsUnit.Point, CByte(204))
    End Sub

    ''' <summary>
    ''' Managed components are disposed only when disposing is True, meaning Dispose was called
    ''' explicitly rather than from finalization. MyBase.Dispose always runs, so the form's own
    ''' resources are still released.
    ''' </summary>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso _components IsNot Nothing Then
            _components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub
End Class
End Namespace
