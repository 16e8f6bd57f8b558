Imports OBVEVO.Data
Imports MoveRow = GARTARO.MoveProcedure.RItoUD.Models.ManagerProcedureRow

Namespace ManagerProcedureForms
Partial Public Class ManagerProcedureForm
    ''' <summary>
    ''' The new procedure's row for MoveRItoUD on SaveProcedure's path: the form's values are written into
    ''' the procedure's row by FillProcedureRow, with the new procedure type, and copied over.
    ''' </summary>
    Private Function BuildMoveProcedureRow() As MoveRow
        Return ToMoveProcedureRow(FillProcedureRow(_procedureDataSet.ManagerProcedure(0)))
    End Function

    ''' <summary>The same for SaveClick's path, which keeps its row and tabs in other fields.</summary>
    Private Function GetMoveProcedureRow() As MoveRow
        Return ToMoveProcedureRow(FillManagerProcedureRow(_managerProcedureData.ManagerProcedure(0)))
    End Function

    ''' <summary>
    ''' Copies the filled row column by column; MoveRItoUD inserts it under a new manproc_id.
    ''' </summary>
    Private Shared Function ToMoveProcedureRow(row As ManagerProcedureDS.ManagerProcedureRow) As MoveRow
        Return New MoveRow With {
            .ManagerId = GuidValue(row, "manager_id").GetValueOrDefault(),
            .ProcedureId = GuidValue(row, "procedure_id").GetValueOrDefault(),
            .DeptorId = GuidValue(row, "deptor_id").GetValueOrDefault(),
            .DeclarationDate = row.Field(Of Date?)("declaration_date"),
            .Description = row.Field(Of String)("description"),
            .Notes = row.Field(Of String)("notes"),
            .VerdictDefId = row.Field(Of String)("verdict_def_id"),
            .VerdictId = row.Field(Of String)("verdict_id"),
            .ProcedureStart = row.Field(Of Date?)("procedure_start"),
            .ProcStartResolute = row.Field(Of Date?)("proc_start_resolute"),
            .AssignedManagerDate = row.Field(Of Date?)("assigned_manager_date"),
            .AssignedManagerResolute = row.Field(Of Date?)("assigned_manager_resolute"),
            .BeginFoundation = row.Field(Of Short?)("beginFoundation").GetValueOrDefault(),
            .BeginFoundationCourt = If(row.Field(Of String)("begin_foundation_court"), String.Empty),
            .AppointFoundation = row.Field(Of Short?)("appointFoundation").GetValueOrDefault(),
            .AppointFoundationCourt = If(row.Field(Of String)("appoint_foundation_court"), String.Empty),
            .ProcedureFinish = row.Field(Of Date?)("procedure_finish"),
            .DeceasedFoundation = row.Field(Of Short?)("deceased_foundation").GetValueOrDefault(),
            .DeceasedResolutionDate = row.Field(Of Date?)("deceased_resolution_date"),
            .DeceasedFoundationDate = row.Field(Of Date?)("deceased_foundation_date"),
            .DeceasedFoundationCourt = If(row.Field(Of String)("deceased_foundation_court"), String.Empty),
            .ProcedureContinue = row.Field(Of Date?)("procedure_continue"),
            .RegistryCloseDate = row.Field(Of Date?)("registryclose_date"),
            .OwnerContactId = GuidValue(row, "owner_contact_id"),
            .OwnerInfo = row.Field(Of String)("owner_info"),
            .ContactId = GuidValue(row, "contact_id"),
            .RosreestrId = GuidValue(row, "rosreestr_id"),
            .JudgeName = row.Field(Of String)("judge_name"),
            .DeclarantId = GuidValue(row, "declarant_id"),
            .DeclarantName = row.Field(Of String)("declarant_name"),
            .NewspaperNo = row.Field(Of String)("newspaper_no"),
            .PosterNo = row.Field(Of String)("poster_no"),
            .PublicationDate = row.Field(Of Date?)("publication_date"),
            .NewspaperContactId = GuidValue(row, "newspaper_contact_id"),
            .EnsurenceDopName = row.Field(Of String)("ensurence_dop_name"),
            .EnsurenceDopNumber = row.Field(Of String)("ensurence_dop_number"),
            .ManagerFee = row.Field(Of Decimal?)("managerfee").GetValueOrDefault(),
            .ManagerFeeDate = row.Field(Of Date?)("managerfee_date"),
            .MaskMailIn = row.Field(Of String)("mask_mail_in"),
            .MaskMailOut = row.Field(Of String)("mask_mail_out"),
            .FedresursDate = row.Field(Of Date?)("fedresurs_date"),
            .FedresursNumber = row.Field(Of String)("fedresurs_number"),
            .InventoryData = row.Field(Of String)("inventory_data"),
            .EstimateData = row.Field(Of String)("estimate_data"),
            .Appeals = row.Field(Of String)("appeals"),
            .Measure = row.Field(Of String)("measure"),
            .ProjectGroupId = row.Field(Of Integer?)("project_group_id"),
            .NextSessionDate = row.Field(Of Date?)("next_session_date"),
            .AssemblyDate = row.Field(Of Date?)("assembly_date"),
            .InfoAboutDeposit = If(row.Field(Of String)("info_about_deposit"), String.Empty),
            .IsDepositActionsFinished = row.Field(Of Boolean?)("is_deposit_actions_finished").GetValueOrDefault(),
            .ProcedureContinueHistoryJson = row.Field(Of String)("procedure_continue_history_json"),
            .ManagerEmail = row.Field(Of String)("manager_email"),
            .AccountsReportAuPeriodStart = row.Field(Of Date?)("accounts_report_au_period_start"),
            .AccountsReportAuPeriodEnd = row.Field(Of Date?)("accounts_report_au_period_end"),
            .DealJson = row.Field(Of String)("deal_json"),
            .EfrsbMessageSettingsJson = row.Field(Of String)("efrsb_message_settings_json")}
    End Function

    ''' <summary>The DataSet keeps ids as text; an empty or missing one gives Nothing.</summary>
    Private Shared Function GuidValue(row As DataRow, column As String) As Guid?
        Dim value As Guid
        If Guid.TryParse(row.Field(Of String)(column), value) Then Return value
        Return Nothing
    End Function

End Class
End Namespace
