Imports OBVEVO.Common.CS.DataMap

''' <summary>Questions about a procedure type, item groups and the names lists and reports show.</summary>
Partial Module DBCommon

#Region "Procedure types"

    ''' <summary>True when the procedure (or the system type a user-defined one is based on) is of the given type.</summary>
    Public Function CheckProcedureType(ByVal procedureId As Guid, ByVal type As ManagerProcedureType) As Boolean
        Return GetProcedureType(procedureId) = type
    End Function

    ''' <summary>The id of the system type the procedure is or is based on.</summary>
    Public Function GetProcedureTypeID(ByVal procedureId As Guid) As Guid
        Return GetGuid(GetProcedureType(procedureId))
    End Function

    ''' <summary>True for a user-defined procedure: its id is none of the system types.</summary>
    Public Function IsUserProcedureType(ByVal procedureId As Guid) As Boolean
        Dim systemType As ManagerProcedureType
        Return Not TryGetSystemProcedureType(procedureId, systemType)
    End Function

    Public Function IsProcedureCustom(ByVal procedureId As Guid) As Boolean
        Return IsUserProcedureType(procedureId)
    End Function

    ''' <summary>Packet requests belong to the procedures of the current law (types 5-11).</summary>
    Public Function ProcedureWithPacketRequest(ByVal procedureId As Guid) As Boolean
        Return GetProcedureType(procedureId) >= ManagerProcedureType.ObservationNew
    End Function

    ''' <summary>The procedure's stage name, lower case, for "в ходе …" texts.</summary>
    Public Function GetCurrentProcedureName(ByVal procedureId As Guid) As String
        Return GetCurrentProcedureName(GetProcedureType(procedureId))
    End Function

    Public Function GetCurrentProcedureName(ByVal type As ManagerProcedureType) As String
        Select Case type
            Case ManagerProcedureType.Observation, ManagerProcedureType.ObservationNew : Return "наблюдение"
            Case ManagerProcedureType.ExternalManagement, ManagerProcedureType.ExternalManagementNew : Return "внешнее управление"
            Case ManagerProcedureType.DebtRestructuring : Return "реструктуризация долгов"
            Case ManagerProcedureType.PropertyRealization, ManagerProcedureType.DeceasedDebtor : Return "реализация имущества"
            Case Else : Return "конкурсное производство"
        End Select
    End Function

    ''' <summary>The name of the stage before this procedure, for claims that arose before its start.</summary>
    Public Function GetPastProcedureName(ByVal procedureId As Guid) As String
        Return GetPastProcedureName(GetProcedureType(procedureId))
    End Function

    Public Function GetPastProcedureName(ByVal type As ManagerProcedureType) As String
        Select Case type
            Case ManagerProcedureType.DebtRestructuring, ManagerProcedureType.PropertyRealization, ManagerProcedureType.DeceasedDebtor
                Return "реструктуризация долгов"
            Case Else
                Return "наблюдение"
        End Select
    End Function

    ''' <summary>The title of the manager of the procedure ("Конкурсный управляющий"…).</summary>
    Public Function GetManagerTypeText(ByVal procedureId As Guid) As String
        Select Case GetProcedureType(procedureId)
            Case ManagerProcedureType.Observation, ManagerProcedureType.ObservationNew : Return "Временный управляющий"
            Case ManagerProcedureType.ExternalManagement, ManagerProcedureType.ExternalManagementNew : Return "Внешний управляющий"
            Case ManagerProcedureType.DebtRestructuring, ManagerProcedureType.PropertyRealization, ManagerProcedureType.DeceasedDebtor : Return "Финансовый управляющий"
            Case Else : Return "Конкурсный управляющий"
        End Select
    End Function

#End Region

#Region "Item groups"

    ''' <summary>The system group with this id; None for a user group.</summary>
    Public Function GetItemGroup(ByVal groupId As Guid) As SystemItemGroups
        For Each group As SystemItemGroups In [Enum].GetValues(GetType(SystemItemGroups))
            If group <> SystemItemGroups.None AndAlso GetGuid(group) = groupId Then Return group
        Next
        Return SystemItemGroups.None
    End Function

    Public Function IsSystemGroup(ByVal groupId As Guid) As Boolean
        Return GetItemGroup(groupId) <> SystemItemGroups.None
    End Function

    ''' <summary>The citizen's property group with this id; 0 for any other group.</summary>
    Public Function GetPersonalItemGroup(ByVal groupId As Guid) As SystemPersonalItemGroups
        For Each group As SystemPersonalItemGroups In [Enum].GetValues(GetType(SystemPersonalItemGroups))
            If GetGuid(group) = groupId Then Return group
        Next
        Return CType(0, SystemPersonalItemGroups)
    End Function

    Public Function GetPersonalItemGroupId(ByVal group As SystemPersonalItemGroups) As Guid
        Return GetGuid(group)
    End Function

    Public Function GetPersonalItemGroupName(ByVal groupId As Guid) As String
        Dim group As SystemPersonalItemGroups = GetPersonalItemGroup(groupId)
        If group = 0 Then Return String.Empty
        Return CodeAndDescriptionAttribute.GetDescription(group)
    End Function

    Public Function GetImmovableItemGroupName(ByVal type As Integer) As String
        Select Case CType(type, ImmovableItemType)
            Case ImmovableItemType.Land : Return "Земельный участок"
            Case ImmovableItemType.House : Return "Жилой дом"
            Case ImmovableItemType.Apartment : Return "Квартира"
            Case ImmovableItemType.Garage : Return "Гараж"
            Case Else : Return "Иное недвижимое имущество"
        End Select
    End Function

    Public Function GetMovableItemGroupName(ByVal type As Integer) As String
        Select Case CType(type, MovableItemType)
            Case MovableItemType.Car : Return "Автомобиль легковой"
            Case MovableItemType.Truck : Return "Автомобиль грузовой"
            Case MovableItemType.Agricultural : Return "Сельскохозяйственная техника"
            Case MovableItemType.Moto : Return "Мототранспортное средство"
            Case MovableItemType.Air : Return "Воздушное судно"
            Case MovableItemType.Water : Return "Водный транспорт"
            Case Else : Return "Иное транспортное средство"
        End Select
    End Function

    Public Function GetValuablePropertyItemGroupName(ByVal type As Integer) As String
        Select Case CType(type, ValuablePropertyItemType)
            Case ValuablePropertyItemType.Jewelry : Return "Драгоценности"
            Case ValuablePropertyItemType.Art : Return "Предметы искусства"
            Case ValuablePropertyItemType.ProfessionalEquipment : Return "Имущество для профессиональной деятельности"
            Case Else : Return "Иное ценное имущество"
        End Select
    End Function

#End Region

#Region "Names of list values"

    Private ReadOnly PaymentTypeTexts As String() = {"Фиксированная сумма", "Почасовая оплата", "В зависимости от выполненных работ, согласно актам", "В зависимости от оказанных услуг, согласно актам", "Безвозмездно", "Процент"}

    Public Function PaymentTypeName(ByVal type As PaymentType) As String
        Return PaymentTypeTexts(CInt(type))
    End Function

    Public Function PaymentTypeNames() As String()
        Return CType(PaymentTypeTexts.Clone(), String())
    End Function

    Private ReadOnly ContractRegularityTexts As String() = {"единовременно", "ежемесячно", "ежеквартально"}

    Public Function ContractRegularityName(ByVal regularity As ContractRegularity) As String
        Return ContractRegularityTexts(CInt(regularity))
    End Function

    Public Function ContractRegularityNames() As String()
        Return CType(ContractRegularityTexts.Clone(), String())
    End Function

    Private ReadOnly SecurityLevelTexts As String() = {"Не задан", "Зелёный", "Оранжевый", "Красный", "Серый"}

    Public Function SecurityLevelNames() As String()
        Return CType(SecurityLevelTexts.Clone(), String())
    End Function

    ''' <summary>The level a list text stands for; NotSet for any other text.</summary>
    Public Function SecurityLevelByName(ByVal name As String) As SecurityLevels
        Dim index As Integer = Array.IndexOf(SecurityLevelTexts, name)
        Return If(index < 0, SecurityLevels.NotSet, CType(index, SecurityLevels))
    End Function

    ''' <summary>Currency codes of the exchange files (RUB, USD, EUR) as forms show them.</summary>
    Public Function ValutaNameByCode(ByVal code As String) As String
        Select Case code
            Case "RUB" : Return "Рубль"
            Case "USD" : Return "Доллар"
            Case "EUR" : Return "Евро"
            Case Else : Return code
        End Select
    End Function

    ''' <summary>Bank account kinds of the exchange files as forms show them.</summary>
    Public Function BankAccountTypeName(ByVal code As String) As String
        Select Case code
            Case "Deposit" : Return "Депозитный"
            Case "Current" : Return "Текущий"
            Case "Settlement" : Return "Расчетный"
            Case "Loan" : Return "Ссудный"
            Case Else : Return code
        End Select
    End Function

    ''' <summary>Kinds of securities of the exchange files as forms show them.</summary>
    Public Function SecurityTypeNameByCode(ByVal code As String) As String
        Select Case code
            Case "Bond" : Return "Облигации"
            Case "Bill" : Return "Векселя"
            Case Else : Return code
        End Select
    End Function

    Private ReadOnly LegalFormCodes As String() = {"JSC", "PJSC", "LLC", "GeneralPartnership", "LimitedPartnership", "Farm", "Cooperative", "Partnership"}

    ''' <summary>The index of a legal form code of the exchange files (JSC 0 … Partnership 7); -1 for any other.</summary>
    Public Function SharesTypeByName(ByVal code As String) As Integer
        Return Array.IndexOf(LegalFormCodes, code)
    End Function

#End Region

    ''' <summary>The first month (1, 4, 7 or 10) of the quarter the date falls in; callers build the quarter's first day from it.</summary>
    Public Function GetMonthPeriodStart(ByVal value As Date) As Integer
        Return ((value.Month - 1) \ 3) * 3 + 1
    End Function

    ''' <summary>Escapes the characters a DataView row filter treats as wildcards or quotes.</summary>
    Public Function DisableSystemCharsInSelectText(ByVal text As String) As String
        If String.IsNullOrEmpty(text) Then Return String.Empty
        Dim builder As New Text.StringBuilder(text.Length)
        For Each c As Char In text
            Select Case c
                Case "*"c, "%"c, "["c, "]"c : builder.Append("["c).Append(c).Append("]"c)
                Case "'"c : builder.Append("''")
                Case Else : builder.Append(c)
            End Select
        Next
        Return builder.ToString()
    End Function

End Module
