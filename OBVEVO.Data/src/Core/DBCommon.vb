Imports System.Globalization

''' <summary>
''' Reference enums of the database and the helpers that move values between rows and forms.
''' The value of each enum member whose row lives in a reference table is the first group of
''' that row's fixed id unless the member carries an EnumGuid: GetGuid(ManagerProcedureType.DeceasedDebtor) is
''' {0000000B-0000-0000-0000-000000000000}. Schema/ama-pg.sql holds those rows.
''' </summary>
Public Module DBCommon

    ''' <summary>The database version this program works with (SystemTable VERSION).</summary>
    Public Const DBMasterVersion As String = "6.200.1"

    Public Function GetDBMasterVersion() As String
        Return DBMasterVersion
    End Function

#Region "Enums"

    ''' <summary>Kind of value in a row column, for SetDbValue and the *DBValue readers.</summary>
    Public Enum DBTypeEnum
        [Integer] = 0
        [Long] = 1
        [Double] = 2
        Currency = 3
        [Date] = 4
        [String] = 5
        [Boolean] = 6
        Number = 7
        DateTime = 8
        Guid = 9
        [Decimal] = 10
        SmallInt = 11
    End Enum

    ''' <summary>
    ''' Procedure types, rows of ProcedureList. 1-4 are the procedures of the earlier law, kept
    ''' for old data; 5-11 the ones a new procedure is created with.
    ''' </summary>
    Public Enum ManagerProcedureType
        Observation = 1
        CompetitiveProceedings = 2
        ExternalManagement = 3
        AbsentDebtor = 4
        ObservationNew = 5
        CompetitiveProceedingsNew = 6
        ExternalManagementNew = 7
        AbsentDebtorNew = 8
        DebtRestructuring = 9
        PropertyRealization = 10
        DeceasedDebtor = 11
    End Enum

    ''' <summary>Contact types, rows of ContactType.</summary>
    Public Enum ContactType
        Person = 1
        Court = 2
        Company = 3
        Press = 4
        Other = 5
        Bank = 6
        Tax = 7
        Commissioner = 8
        SelfRegulatoryOrganization = 9
    End Enum

    ''' <summary>The queues of current (post-petition) claims, as CreditorRegistry.queue stores them.</summary>
    Public Enum CreditorRegistryQueueType
        EleventhQueue = 11
        EleventhProlongQueue = 12
        TwelfthQueue = 13
        ThirteenthQueue = 14
        ThirdQueueWithoutRights = 15
    End Enum

#End Region

#Region "Ids"

    ''' <summary>
    ''' The fixed id of the reference row an enum member stands for: its EnumGuid where it has one,
    ''' else the value as the first group of the id.
    ''' </summary>
    Public Function GetGuid(ByVal value As [Enum]) As Guid
        Dim field As Reflection.FieldInfo = value.GetType().GetField(value.ToString())
        Dim attribute As EnumGuidAttribute = If(field Is Nothing, Nothing, CType(System.Attribute.GetCustomAttribute(field, GetType(EnumGuidAttribute)), EnumGuidAttribute))
        If attribute IsNot Nothing Then Return attribute.Guid
        Return New Guid(Convert.ToInt32(value), 0S, 0S, 0, 0, 0, 0, 0, 0, 0, 0)
    End Function

    ''' <summary>
    ''' The system procedure type of a ProcedureList row: the row's own id for the system types,
    ''' the parent's for a user-defined procedure.
    ''' </summary>
    Public Function GetProcedureType(ByVal procedureId As Guid, Optional ByVal transaction As IDbTransaction = Nothing) As ManagerProcedureType
        Dim systemType As ManagerProcedureType
        If TryGetSystemProcedureType(procedureId, systemType) Then Return systemType

        Dim connection As IDbConnection = If(transaction IsNot Nothing, transaction.Connection, DB.g_Connection)
        Using command As IDbCommand = connection.CreateCommand()
            command.Transaction = transaction
            command.CommandText = "SELECT parent_id FROM ProcedureList WHERE procedure_id = @procedure_id"
            Dim parameter As IDbDataParameter = command.CreateParameter()
            parameter.ParameterName = "@procedure_id"
            parameter.DbType = DbType.Guid
            parameter.Value = procedureId
            command.Parameters.Add(parameter)
            Dim parent As Object = command.ExecuteScalar()
            If parent IsNot Nothing AndAlso Not IsDBNull(parent) AndAlso TryGetSystemProcedureType(CType(parent, Guid), systemType) Then
                Return systemType
            End If
        End Using
        Throw New NotSupportedException("Данный тип процедуры не поддерживается")
    End Function

    Private Function TryGetSystemProcedureType(ByVal id As Guid, ByRef result As ManagerProcedureType) As Boolean
        For Each value As ManagerProcedureType In [Enum].GetValues(GetType(ManagerProcedureType))
            If GetGuid(value) = id Then
                result = value
                Return True
            End If
        Next
        Return False
    End Function

    ''' <summary>True for the procedures of a citizen's bankruptcy (restructuring, realization, deceased debtor).</summary>
    Public Function ProcedureForPhysical(ByVal procedureId As Guid) As Boolean
        Select Case GetProcedureType(procedureId)
            Case ManagerProcedureType.DebtRestructuring, ManagerProcedureType.PropertyRealization, ManagerProcedureType.DeceasedDebtor
                Return True
            Case Else
                Return False
        End Select
    End Function

    ''' <summary>The procedure's abbreviation, as debtor folders and report titles end with it ("…, КП").</summary>
    Public Function GetShortCurrentProcedureName(ByVal procedureType As ManagerProcedureType) As String
        Select Case procedureType
            Case ManagerProcedureType.Observation, ManagerProcedureType.ObservationNew : Return "Н"
            Case ManagerProcedureType.CompetitiveProceedings, ManagerProcedureType.CompetitiveProceedingsNew : Return "КП"
            Case ManagerProcedureType.ExternalManagement, ManagerProcedureType.ExternalManagementNew : Return "ВУ"
            Case ManagerProcedureType.AbsentDebtor, ManagerProcedureType.AbsentDebtorNew : Return "ОД"
            Case ManagerProcedureType.DebtRestructuring : Return "РД"
            Case ManagerProcedureType.PropertyRealization : Return "РИ"
            Case ManagerProcedureType.DeceasedDebtor : Return "УД"
            Case Else : Throw New NotSupportedException("Данный тип процедуры не поддерживается")
        End Select
    End Function

#End Region

#Region "Row values"

    ''' <summary>
    ''' Writes a value into a row column: Nothing, an empty string or the empty id store NULL,
    ''' a string is read as the given kind (the forms pass their text as is).
    ''' </summary>
    Public Sub SetDbValue(ByVal row As DataRow, ByVal column As String, ByVal value As Object, ByVal type As DBTypeEnum)
        If row Is Nothing OrElse String.IsNullOrEmpty(column) Then Return
        If value Is Nothing OrElse IsDBNull(value) Then
            row(column) = DBNull.Value
            Return
        End If
        Dim text As String = TryCast(value, String)
        If text IsNot Nothing AndAlso (text.Length = 0 OrElse text = Guid.Empty.ToString() OrElse text = Guid.Empty.ToString("B")) Then
            row(column) = DBNull.Value
            Return
        End If

        Select Case type
            Case DBTypeEnum.Integer : row(column) = Convert.ToInt32(value)
            Case DBTypeEnum.Long : row(column) = Convert.ToInt64(value)
            Case DBTypeEnum.SmallInt : row(column) = Convert.ToInt16(value)
            Case DBTypeEnum.Double, DBTypeEnum.Number : row(column) = Convert.ToDouble(value)
            Case DBTypeEnum.Currency, DBTypeEnum.Decimal
                If text IsNot Nothing Then
                    row(column) = Decimal.Parse(text, NumberStyles.Currency)
                Else
                    row(column) = Convert.ToDecimal(value)
                End If
            Case DBTypeEnum.Date : row(column) = Convert.ToDateTime(value).Date
            Case DBTypeEnum.DateTime : row(column) = Convert.ToDateTime(value)
            Case DBTypeEnum.Boolean
                If text IsNot Nothing Then
                    row(column) = (text = "1" OrElse String.Equals(text, Boolean.TrueString, StringComparison.OrdinalIgnoreCase) OrElse String.Equals(text, "Да", StringComparison.OrdinalIgnoreCase))
                Else
                    row(column) = Convert.ToBoolean(value)
                End If
            Case DBTypeEnum.Guid
                row(column) = If(text IsNot Nothing, New Guid(text), CType(value, Guid))
            Case Else
                row(column) = Convert.ToString(value)
        End Select
    End Sub

    ''' <summary>A column's value as the text a form shows; empty for NULL.</summary>
    Public Function StringDBValue(ByVal row As DataRow, ByVal column As String, Optional ByVal type As DBTypeEnum = DBTypeEnum.String) As String
        If row Is Nothing OrElse String.IsNullOrEmpty(column) OrElse row.IsNull(column) Then Return String.Empty
        Dim value As Object = row(column)
        Select Case type
            Case DBTypeEnum.Currency : Return Convert.ToDecimal(value).ToString("N2")
            Case DBTypeEnum.Date : Return Convert.ToDateTime(value).ToShortDateString()
            Case DBTypeEnum.Double, DBTypeEnum.Number : Return Convert.ToDouble(value).ToString()
            Case Else : Return Convert.ToString(value)
        End Select
    End Function

    Public Function BoolDBValue(ByVal row As DataRow, ByVal column As String) As Boolean
        If row Is Nothing OrElse row.IsNull(column) Then Return False
        Return Convert.ToBoolean(row(column))
    End Function

    Public Function IntDBValue(ByVal row As DataRow, ByVal column As String, Optional ByVal defaultValue As Integer = 0) As Integer
        If row Is Nothing OrElse row.IsNull(column) Then Return defaultValue
        Return Convert.ToInt32(row(column))
    End Function

    Public Function DoubleDBValue(ByVal row As DataRow, ByVal column As String, Optional ByVal defaultValue As Double = 0) As Double
        If row Is Nothing OrElse row.IsNull(column) Then Return defaultValue
        Return Convert.ToDouble(row(column))
    End Function

    ''' <summary>A date column; Date.MinValue for NULL.</summary>
    Public Function DateDBValue(ByVal row As DataRow, ByVal column As String) As Date
        If row Is Nothing OrElse row.IsNull(column) Then Return Date.MinValue
        Return Convert.ToDateTime(row(column))
    End Function

    Public Function GuidDBValue(ByVal row As DataRow, ByVal column As String) As Guid
        If row Is Nothing OrElse row.IsNull(column) Then Return Guid.Empty
        Return CType(row(column), Guid)
    End Function

    ''' <summary>A column's value, or the kind's empty value (0, "", False, Date.MinValue) for NULL.</summary>
    Public Function SafeDBValue(ByVal row As DataRow, ByVal column As String, ByVal type As DBTypeEnum) As Object
        If row Is Nothing OrElse String.IsNullOrEmpty(column) Then Return Nothing
        If Not row.IsNull(column) Then Return row(column)
        Select Case type
            Case DBTypeEnum.Integer, DBTypeEnum.Long, DBTypeEnum.SmallInt : Return 0
            Case DBTypeEnum.Double, DBTypeEnum.Number : Return 0.0R
            Case DBTypeEnum.Currency, DBTypeEnum.Decimal : Return 0D
            Case DBTypeEnum.Date, DBTypeEnum.DateTime : Return Date.MinValue
            Case DBTypeEnum.String : Return String.Empty
            Case DBTypeEnum.Boolean : Return False
            Case Else : Return Nothing
        End Select
    End Function

    ''' <summary>A value as a command parameter takes it: NULL for Nothing and the empty string.</summary>
    Public Function DBValue(ByVal value As Object) As Object
        If value Is Nothing OrElse (TypeOf value Is String AndAlso CStr(value).Length = 0) Then Return DBNull.Value
        Return value
    End Function

#End Region

End Module
