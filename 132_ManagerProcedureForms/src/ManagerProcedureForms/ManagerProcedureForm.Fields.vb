' Holds the state of the manager procedure form: the ids of the case, manager, procedure type and
' debtor, load and mode flags, tab data objects and the toolbar command tables, plus the two
' constructors that fill them. The parameterless constructor builds the designer controls, rebinds
' the toolbar image list and reports the screen to Google Analytics. The Guid constructor chains
' through another overload, then reads the case row from the data layer and copies its ids into
' the fields. Properties expose those ids through IManagerProcedurePropsExternal and derive the
' attached-files folder from _manProcId.
Imports OBVEVO.Analytics
Imports OBVEVO.Common.Common
Imports OBVEVO.Data
Imports OBVEVO.Domain.Procedures
Imports OBVEVO.ManagerProcedureSerialization
Imports OBVEVO.WebForms.Interfaces
Imports System.IO
Namespace ManagerProcedureForms
Partial Public Class ManagerProcedureForm
    Inherits System.Windows.Forms.Form
    Implements IManagerProcedurePropsExternal, IManagerProcedureForm

#Region " Windows Form Designer generated code "

    'Required by the Windows Form Designer

#End Region

#Region "Private Fields"
    Friend CurrentAction As ProcedureNotice = ProcedureNotice.None
    Private _copyPhotos As Boolean = True
    ''' <summary>
    ''' These four ids start as Guid.Empty; in this file only the Guid constructor sets them,
    ''' copying them from the loaded case row.
    ''' </summary>
    Private _managerId As Guid = Guid.Empty
    Private _procedureTypeId As Guid = Guid.Empty
    Private _deptorId As Guid = Guid.Empty
    Private _manProcId As Guid = Guid.Empty
    Private _movedProcedureIds As New List(Of Guid)

#Region "Закладки"

    ''' <summary>
    ''' Eleven tab captions, kept in this order.
    ''' </summary>
    Private _selectedKeys() As String = {"Общие", "Корреспонденция", "Договоры", "Приказы", "Исковые заявления", "Торги",
                                         "Собрания кредиторов", "Комитет кредиторов", "Собрания работников", "Отчеты",
                                         "Инвентаризация"}

#End Region

#Region "Флаги"

    Private _isDirty As Boolean = False

    Private HasUnsavedContinuation As Boolean = False

    Private _feeCleared As Boolean = False

    Private _isEditable As Boolean = False

#End Region

    Private _owningId As Guid = Guid.Empty
    Private _pageIndex As Integer = 0
#Region "Выбранный исполнитель"
    Private _teamDataSet As ManagerProcedureTeamDS = New ManagerProcedureTeamDS
#End Region

#Region "Приложения к исковым заявлениям"

    Private _userProcedureDataSet As UserProcedureDS = New UserProcedureDS
    Private _appealItems As New List(Of AppealItem)
    Private _measureItems As New List(Of MeasureInfo)
    ''' <summary> Список субсидиарных ответчиков </summary>
    Private _subsidiaryItems As New List(Of SubsidiaryInfo)
#End Region

#Region "Приложения к мероприятиям"
    Private _mailMeasures As New List(Of MeasureInfo)
#End Region

    Private MeasureBindingSource As New BindingSource
    Private _measuresBindingSource As New BindingSource

#Region "Флаги"

    Private _isGeneralLoaded As Boolean = False
    Private IsExtendedStatistics As Boolean = False
    Private IsBankruptcyMode As Boolean = False
    Private _isTeamLoaded As Boolean = False
    Private _isMeasureLoaded As Boolean = False
    Private IsRecoveryMode As Boolean = False
    Private IsSanationMode As Boolean = False
    Private ShouldRefreshOnLoad As Boolean = False
    Private _canMove As Boolean = False
    Private _canClose As Boolean = True

#End Region

    Private _generalTab2 As ManProcGeneralTab = New ManProcGeneralTab
    Private _publishInfoTab2 As ManProcPublishInfoTab = New ManProcPublishInfoTab
    Private _additionalTab As ManProcAdditionalTab = New ManProcAdditionalTab
    Private _teamTabData As ManProcTeamTab = New ManProcTeamTab

    Private _hasChanges As Boolean = False
    Private _additionalTabReady As Boolean = False
    Private _canDelete As Boolean = False
    Private _canMove2 As Boolean = False
#End Region

#Region "Folder Spouse"
    Friend _mode As SettingFlagsState = New SettingFlagsState
    Private _currentTitle As String = String.Empty
#End Region

    ''' <summary>
    ''' Stays 1 unless other code changes it; GetCurrentRatio returns it unchanged.
    ''' </summary>
    Private _dpiScale As Double = 1

#Region "Команды на форме"
    ''' <summary>
    ''' Each row pairs a toolbar command key with its caption; _subsidiaryNames lists all six keys
    ''' in the same order.
    ''' </summary>
    Private _gridValues(,) As String = {{"ViewRefresh", "Обновить"}, {"ViewSort", "Сортировать по"},
                                        {"AddCreditor", "Добавить кредитора предприятия из списка"},
                                        {"ShowCreditorProps", "Свойства кредитора"},
                                        {"CreditorDelete", "Удалить кредитора предприятия"},
                                        {"SumAssign", "Процентное распределение суммы по кредиторам третей очереди"}}
    ''' <summary>
    ''' One array element holding the keys joined by commas, with "-" entries among them, rather
    ''' than one element per key as in _subsidiaryNames.
    ''' </summary>
    Private _teamNames As String() = {"AddCreditor,-,ShowCreditorProps,CreditorDelete,-,SumAssign"}
    Private _measureNames As String() = {"name"}
    Private _subsidiaryNames As String() = {"ViewRefresh", "ViewSort", "AddCreditor", "ShowCreditorProps", "CreditorDelete",
                                            "SumAssign"}
#End Region

    Public Sub New()
        InitializeComponent()
        ' Setting the list to Nothing first makes the assignment of ilsCommands a real change,
        ' even when the designer code already set the same list.
        ctlToolBar.ImageList = Nothing
        ctlToolBar.ImageList = ilsCommands
        ' Uses the form caption set by InitializeComponent as the screen name.
        GoogleAnalytics.Instance().SendScreen(Text)
    End Sub

    Private ReadOnly Property GetAttacedFilesPath As String
        Get
            ' Built once: the first read combines the procedure folder for the current _manProcId
            ' with the attached-files subfolder and caches it in _currentTitle. A later change of
            ' _manProcId does not change the result, and a read before _manProcId is set builds
            ' the path for Guid.Empty.
            If String.IsNullOrEmpty(_currentTitle) Then
                _currentTitle = Path.Combine(BO.FileStorageBO.GetProcedureFolderPath(_manProcId),
                                             "Приложенные файлы")
            End If
            Return _currentTitle
        End Get
    End Property

    Private ReadOnly Property _isAllTabsReady As Boolean
        Get
            ' And, not AndAlso, checks all four flags; each starts False, so the result stays
            ' False until every one has been set True.
            Return _hasChanges And _additionalTabReady And _canDelete And _canMove2
        End Get
    End Property

#Region "Public Properties"

    Public ReadOnly Property ManProcId As Guid Implements IManagerProcedurePropsExternal.ManProcId
        Get
            Return _manProcId
        End Get
    End Property

    Public ReadOnly Property ProcedureId As Guid Implements IManagerProcedurePropsExternal.ProcedureId
        Get
            Return _procedureTypeId
        End Get
    End Property

    Public ReadOnly Property ManagerProcedurePropsRow() As ManagerProcedureDS.ManagerProcedureRow Implements IManagerProcedurePropsExternal.ManagerProcedurePropsRow
        Get
            ' Row 0 of the loaded data set; reading it before a case row is loaded fails.
            Return _procedureDataSet.ManagerProcedure(0)
        End Get
    End Property

    Public ReadOnly Property GetCurrentRatio As Double
        Get
            Return _dpiScale
        End Get
    End Property

#End Region

#Region " Access Functions "

    Public Sub New(ByVal manProcId As Guid, Optional ByVal settings As SettingFlagsState = Nothing)
        ' Runs the FormSettingFlagsState constructor first (it runs the parameterless one and sets _procedureId, _procedureState and _projectGroup), so the designer controls, the toolbar image
        ' list and the analytics call are all in place before the case is loaded.
        Me.New(manProcId, CType(Nothing, FormSettingFlagsState))

        ' The case is fetched by id and row 0 must exist; all four ids come from that row, so
        ' _manProcId ends up as the row's manproc_id.
        Dim procedureDS = BO.ManagerProcedureBO.GetByManProcId(manProcId)
        _managerId = procedureDS.ManagerProcedure(0).manager_id
        _procedureTypeId = procedureDS.ManagerProcedure(0).procedure_id
        _deptorId = procedureDS.ManagerProcedure(0).deptor_id
        _manProcId = procedureDS.ManagerProcedure(0).manproc_id
        ' Mode 1 when the case lacks a procedure type or a debtor (for example procedure_id is
        ' Guid.Empty), mode 2 only when both are set.
        If _procedureTypeId = Guid.Empty OrElse _deptorId = Guid.Empty Then
            _formMode = 1
        Else
            _formMode = 2
        End If

#Region "Получение CustomProjectGroupId"
        ' Only when g_IsProPlus is set; looks the group up by the id just read and replaces any
        ' _projectGroup the chained constructor assigned.
        If g_IsProPlus Then _projectGroup = GARTARO.Data.CS.UserPermission.ProjectGroupController.Instance.GetByManProcId(_manProcId, Nothing)
#End Region

        ' Without settings, _mode keeps the SettingFlagsState it was initialised with.
        If Not (settings Is Nothing) Then _mode = settings
    End Sub

#End Region


End Class
End Namespace
