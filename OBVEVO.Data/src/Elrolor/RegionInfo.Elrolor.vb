''' <summary>A subject of the Russian Federation: its code, name and time zone (the offset from Moscow time).</summary>
Public Class RegionInfo

    ''' <summary>Offsets from Moscow time; Empty for an unknown region.</summary>
    Public Enum RegionTimeZoneType
        Empty = 0
        TimeZoneMinusOne
        TimeZoneZero
        TimeZoneOne
        TimeZoneTwo
        TimeZoneThree
        TimeZoneFour
        TimeZoneFive
        TimeZoneSix
        TimeZoneSeven
        TimeZoneEight
        TimeZoneNine
    End Enum

    Public Sub New(ByVal code As String, ByVal name As String, ByVal timeZone As RegionTimeZoneType)
        Me.Code = code
        Me.Name = name
        Me.TimeZone = timeZone
    End Sub

    Public ReadOnly Property Code As String
    Public ReadOnly Property Name As String
    Public ReadOnly Property TimeZone As RegionTimeZoneType

    ''' <summary>The region's code and name in the EFRSB's list, which uses the same two-digit codes.</summary>
    Public ReadOnly Property EfrsbRegionCode As String
        Get
            Return Code
        End Get
    End Property

    Public ReadOnly Property EfrsbRegionName As String
        Get
            Return Name
        End Get
    End Property

End Class

Partial Public NotInheritable Class RegionAddressHelper

    ''' <summary>The regions off Moscow time, by their offset (MSK-1 … MSK+9); the others keep Moscow time.</summary>
    Private Shared ReadOnly s_timeZones As New Dictionary(Of RegionInfo.RegionTimeZoneType, String()) From {
        {RegionInfo.RegionTimeZoneType.TimeZoneMinusOne, {"39"}},
        {RegionInfo.RegionTimeZoneType.TimeZoneOne, {"18", "30", "63", "64", "73"}},
        {RegionInfo.RegionTimeZoneType.TimeZoneTwo, {"02", "45", "56", "59", "66", "72", "74", "86", "89"}},
        {RegionInfo.RegionTimeZoneType.TimeZoneThree, {"55"}},
        {RegionInfo.RegionTimeZoneType.TimeZoneFour, {"04", "17", "19", "22", "24", "42", "54", "70"}},
        {RegionInfo.RegionTimeZoneType.TimeZoneFive, {"03", "38"}},
        {RegionInfo.RegionTimeZoneType.TimeZoneSix, {"14", "28", "75"}},
        {RegionInfo.RegionTimeZoneType.TimeZoneSeven, {"25", "27", "79"}},
        {RegionInfo.RegionTimeZoneType.TimeZoneEight, {"49", "65"}},
        {RegionInfo.RegionTimeZoneType.TimeZoneNine, {"41", "87"}}}

    ''' <summary>The region with the code (1 and "01" alike), or Nothing.</summary>
    Public Shared Function GetRegionInfo(ByVal code As Object) As RegionInfo
        Dim name As String = RegionByCode(code)
        If name = String.Empty Then Return Nothing
        Dim key As String = CodeByRegion(name)
        Dim zone As RegionInfo.RegionTimeZoneType = s_timeZones.Where(Function(z) z.Value.Contains(key)).Select(Function(z) z.Key).
            DefaultIfEmpty(RegionInfo.RegionTimeZoneType.TimeZoneZero).First()
        Return New RegionInfo(key, name, zone)
    End Function

    ''' <summary>
    ''' The debtor's region: of registration (id_region, else region1) or, not registration, the
    ''' actual one (id_region_fact, else region2); Nothing when neither names a region.
    ''' </summary>
    Public Shared Function GetRegionInfo(ByVal row As DeptorDS.DeptorRow, Optional ByVal registration As Boolean = True) As RegionInfo
        Dim codeColumn As String = If(registration, "id_region", "id_region_fact")
        Dim nameColumn As String = If(registration, "region1", "region2")
        If Not row.IsNull(codeColumn) Then
            Dim byCode As RegionInfo = GetRegionInfo(row(codeColumn))
            If byCode IsNot Nothing Then Return byCode
        End If
        Return If(row.IsNull(nameColumn), Nothing, GetRegionInfo(CodeByRegion(row(nameColumn).ToString())))
    End Function

    ''' <summary>The region of the procedure's debtor.</summary>
    Public Shared Function GetRegionInfo(ByVal row As ManagerProcedureDS.ManagerProcedureRow) As RegionInfo
        Dim debtor As DeptorDS.DeptorRow = BO.DeptorBO.GetById(row.deptor_id).Deptor.FirstOrDefault()
        Return If(debtor Is Nothing, Nothing, GetRegionInfo(debtor))
    End Function

    ''' <summary>Whether the name is of a city of federal significance (Москва, Санкт-Петербург, Севастополь).</summary>
    Public Shared Function IsFederalCity(ByVal region As String) As Boolean
        Return {"77", "78", "92"}.Contains(CodeByRegion(region))
    End Function

End Class
