' Builds a Windows Forms dialog for an action document, with a parameter grid, a sort and refresh
' toolbar and an archive tab, and holds the form's data sets, id lists and editing flags as
' fields. The constructor runs designer setup first, then styles the parameter grid and hooks its
' row-adding event, gives the toolbar its image list, and stores the screen's DPI scale. Dispose
' releases the designer's component container before handing off to the base form.
Imports log4net

Imports OBVEVO.Data
Imports OBVEVO.UIBase
Imports OBVEVO.Reports
Imports OBVEVO.Common.CS

Namespace CreditorClaims
Partial Public Class ActionDocumentForm
    Inherits System.Windows.Forms.Form

    Private _components As System.ComponentModel.IContainer
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents tabProps As System.Windows.Forms.TabControl
    Friend WithEvents btnOk As ImageActionButton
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

    ''' <summary>
    ''' Created when the field is initialised, so it is never Nothing by the time the constructor
    ''' body runs.
    ''' </summary>
    Friend _state As DocumentComboBox = New DocumentComboBox()

    Protected Const SelectPrompt As String = "Выбрать…"

    Private _managerProcedureId As Guid
    Private _managerId As Guid
    Private _procedureId As Guid
    Private ObjectId As Guid
    Private _actionId As Guid
    Private DocumentId As Guid
    Private _linkedObjectId As Guid
    Private IgnoreBuildings As Boolean = False
    Private _counter As Integer = 0
    Private _allowEdit As Boolean
    Private IsLoaded As Boolean = True
    Private DoneChanged As Boolean
    Private WasDone As Boolean
    Private DeadlineChanged As Boolean
    Private DeadlineModified As Boolean
    Private ClearDeadlineText As Boolean
    Private WasHided As Boolean

    Private ActionData As ActionDS
    Private ViewData As ViewMngProcActionDS
    Private ArchiveData As DocumentArchiveDS = New DocumentArchiveDS
    Private _managerProcedureData As ManagerProcedureDS
    Private ActionEntries As List(Of DocumentItem) = New List(Of DocumentItem)()
    Private ActionRow As ViewMngProcActionDS.ViewMngProcActionRow
    ''' <summary>
    ''' Shadows hides the inherited Form.ParentForm property behind this field, so code in this
    ''' class reads the field, while callers holding a plain Form reference still get the base
    ''' property.
    ''' </summary>
    Protected Shadows ParentForm As Form
    Private _generationContext As GenerationContext = New GenerationContext()
    Private _generator As BaseGenerator
    Private _onCompleted As Action(Of ActionDocumentForm) = Nothing
    Private ReadOnly MailSender As MailOutManager
    Private DocumentsChanged As Boolean = False
    Private IsLoading As Boolean = False
    Private _dpiScale As Double

    Private InternalData As InternalDS = New InternalDS()
    Private FirstPropsRow, SecondPropsRow, ThirdPropsRow As InternalDS.PropsRow

    Private RequestDataAdded As Boolean = False
    Private HasPropsOne As Boolean = False
    Private HasPropsTwo As Boolean = False
    Private HasPropsThree As Boolean = False
    Private _isRecommendationSet As Boolean = False
    Private _emailChanged As Boolean = False
    Private _isReportReady As Boolean = False

    ''' <summary>
    ''' ReadOnly fixes only the array reference; its elements can still be assigned.
    ''' </summary>
    Private ReadOnly _archiveFieldIds As Long() = New Long() {10373, 10056, 10376, 10325, 10439, 10438, 10436, 10057, 274, 10313, 411, 10446, 390, 10260, 10100, 10130, 10410, 10428, 10391, 10055, 272, 10067, 284, 10225, 406, 10244, 373, 10218, 349, 10455, 10457, 10473, 10476, 495}
    Private ReadOnly ExemptDocumentIds As Long() = New Long() {10, 11, 50, 47, 51, 186, 214, 274, 365, 411, 423, 424, 425, 426, 427, 428, 431, 432, 435, 436, 444, 445, 453, 454, 455, 456, 457, 458, 459, 460, 461, 465, 464, 470, 471, 472, 473, 474, 478, 479, 480, 496, 10050, 10057, 10163, 10313, 10325, 10373, 10376, 10392, 10422, 10436, 10438, 10439, 10443, 10444, 10446, 10508, 10509, 10510, 10511, 10523, 10524, 10525, 10526, 10527, 10528, 10529, 10530, 10531, 10532, 10533, 10534, 10540, 10541, 10542, 10543, 10555, 10557, 10550, 10551, 10596, 10597, 10598, 10599, 10600, 10601, 10602, 10603, 10604, 10605, 10606}
    Private ReadOnly _hiddenFieldIds As Long() = New Long() {10621, 10622, 10624, 10625, 10631, 10632, 10633}

    Private ReadOnly _projectGroup As GARTARO.Domain.ProjectGroup

    Private DealJson As String = String.Empty
    Private _continueReasonText As String = String.Empty
    ''' <summary>
    ''' Starts out holding the same text as SelectPrompt, but it is a separate mutable field, not a
    ''' reference to that constant.
    ''' </summary>
    Private ContinueReasonNote As String = "Выбрать…"

    Private _mailOutRecord As MailOutDS.MailOutRow = Nothing

    Private HasFilteredProps As Boolean = False
    Private FilteredProps As List(Of InternalDS.PropsRow) = Nothing
    Private _documentRow As DocumentDS.DocumentRow = Nothing

    Private ParamGridSettings As USettings.GridSettings

    Private ParamGridController As DocumentGridController
    Private _reportState As DocumentGridView
    Private _dataState As DocumentGridState

    ''' <summary>
    ''' Shared, so every instance of the form logs through one logger named after this type.
    ''' </summary>
    Private Shared _logger As ILog = LogManager.GetLogger(GetType(ActionDocumentForm))

    Public Sub New()

        MyBase.New()
        'This call is required by the Windows Form Designer.
        InitializeComponent()
        'Add any initialization after the InitializeComponent() call.
        ConfigureParamGrid()
        ' Toolbar buttons pick images by position, so the Add order sets each index: refresh is 0,
        ' sort is 1 and edit is 6. Inserting an image shifts every index after it.
        Dim iml As New ImageList
        With iml
            .ColorDepth = ColorDepth.Depth16Bit
            .ImageSize = New Size(20, 20)
            .TransparentColor = Color.Magenta
            .Images.Add(IconList.GetImage("refresh.gif"))
            .Images.Add(IconList.GetImage("sort.gif"))
            .Images.Add(IconList.GetImage("open.gif"))
            .Images.Add(IconList.GetImage("del.gif"))
            .Images.Add(IconList.GetImage("outcome.gif"))
            .Images.Add(IconList.GetImage("SaveTo.png"))
            .Images.Add(IconList.GetImage("edit.gif"))
        End With
        ctlToolBar.ImageList = Nothing
        ctlToolBar.ImageList = iml

        ' The Using block disposes the Graphics object as soon as the DPI has been read.
        Using g = CreateGraphics()
            Dim dpiX = g.DpiX
            Const STANDARD_DPI = 96.0F
            ' The value is a ratio to 96 DPI. For example, a 144 DPI screen gives 144 / 96 = 1.5,
            ' and a 96 DPI screen gives 1.0.
            _dpiScale = dpiX / STANDARD_DPI
        End Using
    End Sub

    Private Sub ConfigureParamGrid()
        ' The handler is attached in the constructor, so OnAddingParamRow is in place for every
        ' data row the grid adds later.
        AddHandler ctlParamGrid.Grid.AddingDataRow, AddressOf OnAddingParamRow

        ctlParamGrid.Grid.Font = New System.Drawing.Font("Segoe UI", 10.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        ' With cell navigation off and the grid read-only, it can only display parameters; users
        ' cannot edit them in place.
        ctlParamGrid.Grid.AllowCellNavigation = False
        ctlParamGrid.Grid.ReadOnly = True

        ' Hiding the selector pane and setting its width to 0 lets the rows start at the grid's
        ' left edge.
        ctlParamGrid.Grid.RowSelectorPane.Visible = False
        ctlParamGrid.Grid.RowSelectorPane.Width = 0
        ctlParamGrid.Grid.ShowTreeLines = False
        ctlParamGrid.Grid.BorderStyle = System.Windows.Forms.BorderStyle.None

        ' DirectCast throws InvalidCastException unless the first fixed header row is a
        ' MyColumnManagerRow, so the grid must be built with that row type.
        With DirectCast(ctlParamGrid.Grid.FixedHeaderRows(0), MyColumnManagerRow)
            ' Turning off sorting keeps the header from reordering rows when it is clicked.
            .AllowSort = False
            .Height = 30
            .VerticalAlignment = Xceed.Grid.VerticalAlignment.Center
            .ForeColor = Color.Black
            .Font = New Font("Segoe UI", 10.25, FontStyle.Regular, GraphicsUnit.Point, 204)
        End With

    End Sub

    'Форма переопределяет метод Dispose для очистки списка компонентов.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' disposing is False when the call comes from the finalizer, and then the managed
        ' components must not be touched.
        If disposing Then
            If Not (_components Is Nothing) Then
                _components.Dispose()
            End If
        End If
        ' The base Dispose runs in both cases, so the form's own resources are released whatever
        ' disposing is.
        MyBase.Dispose(disposing)
    End Sub

End Class
End Namespace
