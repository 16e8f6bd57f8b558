' Declares the per-instance state of the manager procedure form: identifiers, Boolean flags, lists
' of appeals, measures and subsidiaries, tab control instances and fixed string tables for
' attachment folders and creditor commands. Every field gets its initial value when the form
' object is constructed.
Option Explicit On
Option Infer Off
Option Strict On

Imports OBVEVO.ManagerProcedureSerialization

Namespace ManagerProcedureForms
Partial Public Class ManagerProcedureForm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Starts as ProcedureChange.None, so it reads None until some code assigns a different value.
    ''' </summary>
    Public LastAction As ProcedureChange = ProcedureChange.None
    ''' <summary>
    ''' The only Boolean flag here that starts True; every other Boolean field starts False.
    ''' </summary>
    Private CopyPhotos As Boolean = True
    Private _procedureId As Guid = Guid.Empty
    ''' <summary>
    ''' Eleven fixed Russian category labels, held in this order.
    ''' </summary>
    Private _attachmentPaths As String() = {"Общие", "Корреспонденция", "Договоры", "Приказы", "Исковые заявления", "Торги", "Собрания кредиторов", "Комитет кредиторов", "Собрания работников", "Отчеты", "Инвентаризация"}
    Private ContinuationChanged As Boolean = False
    Private ContinueDatesChanged As Boolean = False
    Private HasFee As Boolean = False
    Private SkipIoStatistics As Boolean = False
    Private _currentId As Guid = Guid.Empty
    Private _currentTabIndex As Integer = 0
    ''' <summary>
    ''' These four lists start empty rather than Nothing, so they can be enumerated before any data
    ''' is loaded into them.
    ''' </summary>
    Private _appeals As New List(Of OBVEVO.Domain.Procedures.AppealItem)()
    Private _measures As New List(Of OBVEVO.Domain.Procedures.MeasureInfo)()
    Private _subsidiaries As New List(Of OBVEVO.Domain.Procedures.SubsidiaryInfo)()
    Private _otherMeasures As New List(Of OBVEVO.Domain.Procedures.MeasureInfo)()
    Private MeasureBindings As New BindingSource()
    Private _allowsAppeals As Boolean = False
    Private HasExtendedStatistics As Boolean = False
    Private UseBrowserHistoryEditor As Boolean = False
    Private _allowsAbuse As Boolean = False
    Private _allowsMemo As Boolean = False
    Private CanMove As Boolean = False
    Private IsReadOnlyMode As Boolean = False
    Private ShouldOpenMeasures As Boolean = False
    Private _isAdditionalChanged As Boolean = False
    Private _generalTab As New ManProcGeneralTab()
    Private _teamTab2 As New ManProcTeamTab()
    Private _generalTabReady As Boolean = False
    Private _isSubsidiaryLoaded As Boolean = False
    Private _additionalTabReady2 As Boolean = False
    Friend ViewState As New FormSettingFlagsState()
    Private _attachedFilesPath As String = String.Empty
    Private _currentRatio As Double = 1.0
    ''' <summary>
    ''' Six rows, each pairing a key with a Russian caption; the keys are the same six names, in the
    ''' same order, as in _columnNames.
    ''' </summary>
    Private _teamRoles As String(,) = {{"ViewRefresh", "Обновить"}, {"ViewSort", "Сортировать по"}, {"AddCreditor", "Добавить кредитора предприятия из списка"}, {"ShowCreditorProps", "Свойства кредитора"}, {"CreditorDelete", "Удалить кредитора предприятия"}, {"SumAssign", "Процентное распределение суммы по кредиторам третей очереди"}}
    ''' <summary>
    ''' A single element holding one comma-separated string whose names are keys from _teamRoles,
    ''' with "-" tokens between groups.
    ''' </summary>
    Private _sortFields As String() = {"AddCreditor,-,ShowCreditorProps,CreditorDelete,-,SumAssign"}
    Private _sortDirections As String() = {"name"}
    Private _columnNames As String() = {"ViewRefresh", "ViewSort", "AddCreditor", "ShowCreditorProps", "CreditorDelete", "SumAssign"}

    ''' <summary>
    ''' Инициализация объекта формы
    ''' </summary>
    ''' <remarks></remarks>

#Region "Поля"

#End Region
End Class
End Namespace
