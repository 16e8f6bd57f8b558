' Configures a contacts grid on top of a base grid control: the base class reads the grouping
' options, column layout, default group column and grid name through the overridden properties
' here, and gets its controller from the shared contact controller instance. A separate class
' holds the command name strings for contact actions.
Imports OBVEVO.Common.CS.UI.Grids
Imports OBVEVO.UIBase

Namespace CreditorClaims
Public Class ContactGridConfig
    Inherits ExtGridControl

#Region "Defaults"
    ''' <summary>
    ''' Each option pairs a display caption with a key; "region1" and "city" match field names in
    ''' the column list below.
    ''' </summary>
    Private Shared Default_Groups As GroupingInfo() =
        {
            New GroupingInfo("Одним списком", "WithoutGroupingSettings"),
            New GroupingInfo("По региону", "region1"),
            New GroupingInfo("По населенному пункту", "city")
        }

    ''' <summary>
    ''' Arguments start with field name, caption and width; only the full-name column sets a sort
    ''' direction (ascending), and "attach" is typed as a Boolean column. DefaultColumns hands out
    ''' this shared array itself, so changing it affects every instance.
    ''' </summary>
    Private Shared _Default_Columns As ColumnInfo() =
        {
            New ColumnInfo("ContactFullName", "Контрагент", 250, True, True, Xceed.Grid.SortDirection.Ascending),
            New ColumnInfo("shortname", "Контрагент (сокр.)", 150, True),
            New ColumnInfo("city", "Город", 150, True, True),
            New ColumnInfo("phone", "Телефон", 100, True, True),
            New ColumnInfo("_desc", "Примечание", 100, True, True),
            New ColumnInfo("ContactTypeName", "Тип", 170),
            New ColumnInfo("phone_code", "Тел. код", 80),
            New ColumnInfo("celphone", "Сотовый", 100),
            New ColumnInfo("fax", "Факс", 100),
            New ColumnInfo("inn", "ИНН", 100),
            New ColumnInfo("kpp", "КПП", 100),
            New ColumnInfo("ogrn", "ОГРН", 100),
            New ColumnInfo("bank_name", "Банк", 100),
            New ColumnInfo("post_index", "Индекс", 100),
            New ColumnInfo("region1", "Регион", 100),
            New ColumnInfo("a_address", "Адрес", 150),
            New ColumnInfo("fulladdress", "Полный адрес", 150),
            New ColumnInfo("attach", "Привязан", 70, True, False, GridColumnTypes.Boolean),
            New ColumnInfo("deptorname", "Наименование должника (сокр.)", 150),
            New ColumnInfo("deptorfullname", "Наименование должника (полн.)", 150)
        }

#End Region
    ''' <summary>
    ''' Конструктор класса
    ''' </summary>
    Public Sub New()
        IsShowInstruction = True
    End Sub

    ''' <summary>
    ''' The getter always returns the shared ContactController instance, whatever was last passed to
    ''' the setter.
    ''' </summary>
    Public Overrides Property Controller As IController
        Get
            Return ContactController.ContactControllerInstance
        End Get
        Set(ByVal value As IController)
            MyBase.Controller = value
        End Set
    End Property

    Public Overrides ReadOnly Property ContentViewState As GridViewState
        Get
            Return State
        End Get
    End Property

    Public Overrides ReadOnly Property DefaultGroups As IList
        Get
            Return Default_Groups
        End Get
    End Property

    Public Overrides ReadOnly Property DefaultGroupColumn As String
        Get
            ' This column is in the default column list but is not one of the grouping options
            ' above.
            Return "ContactTypeName"
        End Get
    End Property

    Public Overrides ReadOnly Property DefaultColumns As IList
        Get
            Return _Default_Columns
        End Get
    End Property

    Public Overrides ReadOnly Property GridName As String
        Get
            Return "Contacts grid"
        End Get
    End Property
End Class

''' <summary>
''' Commands are matched by these string values; BindToDeptor's value is "ContactBindToDeptor", not
''' its constant name, so callers should compare against the constant.
''' </summary>
Public NotInheritable Class ContactCommands

    Public Const NewContact As String = "NewContact"

    Public Const ShowContactProps As String = "ShowContactProps"

    Public Const CloneContact As String = "CloneContact"

    Public Const ContactDelete As String = "ContactDelete"

    Public Const BindToDeptor As String = "ContactBindToDeptor"

    Public Const OtherMenu As String = "OtherMenu"

    Public Const UpdateCourts As String = "UpdateCourts"

End Class
End Namespace
