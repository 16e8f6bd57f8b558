Imports Newtonsoft.Json
Imports OBVEVO.Data.ManagerProcedureTeamDSTableAdapters
Imports OBVEVO.Domain.ManagerProcedureTeam
Imports OBVEVO.Domain.Procedures

Namespace BO

    ''' <summary>
    ''' The specialists the manager engaged in a procedure (ManagerProcedureTeam: the contractor,
    ''' the contract with its additional agreements and termination, the pay and its source) and
    ''' the lines the reports print of them.
    ''' </summary>
    Public NotInheritable Class ManagerProcedureTeamBO

        ''' <summary>expiration_type of a contract that ends on a date (else it ends with an event).</summary>
        Private Const StrictExpiration As Integer = 0

        Private Sub New()
        End Sub

        Private Shared Function Adapter(Optional ByVal transaction As IDbTransaction = Nothing, Optional ByVal connection As IDbConnection = Nothing) As ManagerProcedureTeamTableAdapter
            Return New ManagerProcedureTeamTableAdapter() With {.Transaction = transaction, .Connection = connection}
        End Function

#Region "Rows"

        Public Shared Function GetAll(ByVal manProcId As Guid, Optional ByVal connection As IDbConnection = Nothing) As ManagerProcedureTeamDS
            Dim result As New ManagerProcedureTeamDS()
            Adapter(Nothing, connection).FillByManProcId(result.ManagerProcedureTeam, manProcId)
            Return result
        End Function

        Public Shared Function GetById(ByVal teamId As Guid) As ManagerProcedureTeamDS
            Dim result As New ManagerProcedureTeamDS()
            Adapter().FillById(result.ManagerProcedureTeam, teamId)
            Return result
        End Function

        ''' <summary>A new row of the data set (not yet added) with a new id.</summary>
        Public Shared Function NewManagerProcedureTeamRow(ByVal ds As ManagerProcedureTeamDS) As ManagerProcedureTeamDS.ManagerProcedureTeamRow
            Dim row As ManagerProcedureTeamDS.ManagerProcedureTeamRow = ds.ManagerProcedureTeam.NewManagerProcedureTeamRow()
            row.team_id = Guid.NewGuid()
            Return row
        End Function

        ''' <summary>The data of a specialist copied onto another row, its id aside; the target is returned.</summary>
        Public Shared Function CloneManProcTeam(ByVal source As ManagerProcedureTeamDS.ManagerProcedureTeamRow, ByVal target As ManagerProcedureTeamDS.ManagerProcedureTeamRow) As ManagerProcedureTeamDS.ManagerProcedureTeamRow
            Dim id As Guid = target.team_id
            For Each column As DataColumn In target.Table.Columns
                If source.Table.Columns.Contains(column.ColumnName) Then target(column) = source(column.ColumnName)
            Next
            target.team_id = id
            Return target
        End Function

        ''' <summary>Saves the new rows of the data set and returns the id of the first one.</summary>
        Public Shared Function Create(ByVal ds As ManagerProcedureTeamDS, Optional ByVal transaction As IDbTransaction = Nothing) As Guid
            Dim row As ManagerProcedureTeamDS.ManagerProcedureTeamRow = ds.ManagerProcedureTeam(0)
            If row.RowState = DataRowState.Detached Then ds.ManagerProcedureTeam.AddManagerProcedureTeamRow(row)
            Adapter(transaction).Update(ds.ManagerProcedureTeam)
            Return row.team_id
        End Function

        Public Shared Sub Update(ByVal ds As ManagerProcedureTeamDS, Optional ByVal transaction As IDbTransaction = Nothing)
            Adapter(transaction).Update(ds.ManagerProcedureTeam)
        End Sub

        ''' <summary>The additional agreements of the contract (JSON list of AdditionalContractInfo).</summary>
        Public Shared Sub UpdateAdditionalContract(ByVal teamId As Guid, ByVal agreementsJson As String)
            Adapter().UpdateColumn(teamId, "additional_contract", DBCommon.DBValue(agreementsJson))
        End Sub

        ''' <summary>Deletes a specialist; False for an empty id or one not found.</summary>
        Public Shared Function Delete(ByVal teamId As Guid) As Boolean
            If teamId = Guid.Empty Then Return False
            Dim ds As ManagerProcedureTeamDS = GetById(teamId)
            If ds.ManagerProcedureTeam.Count = 0 Then Return False
            ds.ManagerProcedureTeam(0).Delete()
            Adapter().Update(ds.ManagerProcedureTeam)
            Return True
        End Function

#End Region

#Region "Texts"

        Private Shared Function Text(ByVal row As DataRow, ByVal column As String) As String
            If row.IsNull(column) Then Return String.Empty
            Return If(TypeOf row(column) Is Date, CDate(row(column)).ToString("dd.MM.yyyy"), Convert.ToString(row(column)).Trim())
        End Function

        Private Shared Function Parts(ByVal ParamArray items As String()) As String
            Return String.Join(", ", items.Where(Function(i) Not String.IsNullOrWhiteSpace(i)))
        End Function

        Private Shared Function Labeled(ByVal label As String, ByVal value As String) As String
            Return If(String.IsNullOrWhiteSpace(value), String.Empty, label & " " & value.Trim())
        End Function

        ''' <summary>
        ''' The contract in one line: "Договор, № 5, от 01.02.2024, с 05.02.2024, по 31.12.2024",
        ''' the last part "до &lt;event&gt;" for a contract that ends with an event.
        ''' </summary>
        Public Shared Function GenerateContract(ByVal kind As String, ByVal number As String, ByVal contractDate As String, ByVal startDate As String, ByVal endsOnDate As Boolean, ByVal finalDate As String, ByVal endEvent As String) As String
            Return Parts(kind, Labeled("№", number), Labeled("от", contractDate), Labeled("с", startDate), If(endsOnDate, Labeled("по", finalDate), Labeled("до", endEvent)))
        End Function

        ''' <summary>The contract in one line as changed by additional agreements: it ends on finishDate; suffix follows.</summary>
        Public Shared Function GenerateContractWithAdditionalContract(ByVal kind As String, ByVal number As String, ByVal contractDate As String, ByVal startDate As String, ByVal finishDate As String, ByVal suffix As String) As String
            Return Parts(kind, Labeled("№", number), Labeled("от", contractDate), Labeled("с", startDate), Labeled("по", finishDate)) & suffix
        End Function

        ''' <summary>The contract line kept with the specialist, or the one made from its data.</summary>
        Public Shared Function SafeGetContractLine(ByVal row As ManagerProcedureTeamDS.ManagerProcedureTeamRow) As String
            Dim kept As String = Text(row, "contract")
            If kept <> "" Then Return kept
            Return GenerateContract(Text(row, "doc_kind"), Text(row, "doc_number"), Text(row, "doc_date"), Text(row, "starting_date"),
                row.Isexpiration_typeNull() OrElse row.expiration_type = StrictExpiration, Text(row, "expiration_date"), Text(row, "expiration_desc"))
        End Function

        ''' <summary>The contract line, ending on the latest end of its additional agreements when it has any.</summary>
        Public Shared Function SafeGetContractWithAdditionalContractLine(ByVal row As ManagerProcedureTeamDS.ManagerProcedureTeamRow) As String
            Dim agreements As List(Of AdditionalContractInfo) = GetAdditionalContracts(row)
            If agreements.Count = 0 Then Return SafeGetContractLine(row)
            Dim finish As String = agreements.Select(Function(a) a.DateFinish).Where(Function(d) Not String.IsNullOrWhiteSpace(d)).
                OrderBy(Function(d) Convert.ToDateTime(d, Globalization.CultureInfo.GetCultureInfo("ru-RU"))).LastOrDefault()
            Return GenerateContractWithAdditionalContract(Text(row, "doc_kind"), Text(row, "doc_number"), Text(row, "doc_date"), Text(row, "starting_date"), finish,
                If(agreements.Count = 1, " (с учетом дополнительного соглашения)", " (с учетом дополнительных соглашений)"))
        End Function

        Private Shared Function GetAdditionalContracts(ByVal row As ManagerProcedureTeamDS.ManagerProcedureTeamRow) As List(Of AdditionalContractInfo)
            Dim json As String = Text(row, "additional_contract")
            If json = "" Then Return New List(Of AdditionalContractInfo)()
            Return If(JsonConvert.DeserializeObject(Of List(Of AdditionalContractInfo))(json), New List(Of AdditionalContractInfo)())
        End Function

        ''' <summary>The specialist: the organization's name or the person's full name, with the INN when withInn.</summary>
        Public Shared Function SafeGetContractor(ByVal row As ManagerProcedureTeamDS.ManagerProcedureTeamRow, Optional ByVal withInn As Boolean = False) As String
            Dim name As String = Text(row, "fullname")
            If name = "" OrElse (Not row.Isis_organizationNull() AndAlso Not row.is_organization AndAlso Text(row, "lastname") <> "") Then
                name = String.Join(" ", {Text(row, "lastname"), Text(row, "firstname"), Text(row, "middlename")}.Where(Function(p) p <> ""))
            End If
            Return If(withInn, Parts(name, Labeled("ИНН", Text(row, "inn"))), name)
        End Function

        ''' <summary>The pay of the contract: "10 000,00 руб. ежемесячно", "500,00 руб. в час"; empty for other kinds of pay.</summary>
        Public Shared Function SafeGetContractAmount(ByVal row As ManagerProcedureTeamDS.ManagerProcedureTeamRow) As String
            If row.IsamountNull() OrElse row.amount <= 0D Then Return String.Empty
            Dim kind As Integer = If(row.Ispayment_typeNull(), 0, row.payment_type)
            Select Case kind
                Case 0
                    Dim regularity As Long = If(row.IsregularityNull(), 1, row.regularity)
                    Return Money(row.amount) & If(regularity = 0, " единовременно", If(regularity = 2, " ежеквартально", " ежемесячно"))
                Case 1
                    Return Money(row.amount) & " в час"
                Case Else
                    Return String.Empty
            End Select
        End Function

        ''' <summary>The pay of an additional agreement (its amount as text and the names of its kind of pay and regularity).</summary>
        Public Shared Function SafeGetAdditionalContractAmount(ByVal amount As String, ByVal paymentType As String, ByVal regularity As String) As String
            Dim value As Decimal
            If String.IsNullOrWhiteSpace(amount) OrElse Not Decimal.TryParse(amount, value) Then Return String.Empty
            Return (Money(value) & " " & If(regularity, String.Empty).Trim().ToLower()).Trim()
        End Function

        Private Shared Function Money(ByVal amount As Decimal) As String
            Return amount.ToString("N2", Globalization.CultureInfo.GetCultureInfo("ru-RU")) & " руб."
        End Function

        ''' <summary>Where the pay comes from (founding_source).</summary>
        Public Shared Function SafeGetPaymentSource(ByVal row As ManagerProcedureTeamDS.ManagerProcedureTeamRow) As String
            Return Text(row, "founding_source")
        End Function

        ''' <summary>"Расторгнут 01.06.2024 (Соглашение о расторжении № 3 от 25.05.2024)" for a terminated contract; empty otherwise.</summary>
        Public Shared Function GetInfoOnTerminationOfContract(ByVal row As ManagerProcedureTeamDS.ManagerProcedureTeamRow) As String
            If row.Isis_terminatedNull() OrElse Not row.is_terminated Then Return String.Empty
            Dim result As String = ("Расторгнут " & Text(row, "terminated_date")).Trim()
            Dim json As String = Text(row, "termination_agreement")
            If json <> "" Then
                Dim agreement As TerminationAgreementInfo = JsonConvert.DeserializeObject(Of TerminationAgreementInfo)(json)
                If agreement IsNot Nothing Then
                    result &= " (" & String.Join(" ", {agreement.Name, Labeled("№", agreement.Number),
                        If(agreement.AgreementDate.HasValue, "от " & agreement.AgreementDate.Value.ToString("dd.MM.yyyy"), "")}.Where(Function(p) Not String.IsNullOrWhiteSpace(p))) & ")"
                End If
            End If
            Return result
        End Function

#End Region

    End Class

End Namespace
