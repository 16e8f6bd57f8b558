Imports System.IO
Imports GARTARO.NameDeclension.Core
Imports Newtonsoft.Json
Imports OBVEVO.Common
Imports OBVEVO.Data.ManagerProcedureDSTableAdapters
Imports OBVEVO.Domain.Declension
Imports OBVEVO.Domain.ManagerProcedure
Imports OBVEVO.Domain.Procedures

Namespace BO

    ''' <summary>The procedures of the managers (ManagerProcedure rows): reading, creating, saving, moving, closing, deleting.</summary>
    Public NotInheritable Class ManagerProcedureBO

        Private Sub New()
        End Sub

        Private Shared Function Adapter(ByVal transaction As IDbTransaction, Optional ByVal connection As IDbConnection = Nothing) As ManagerProcedureTableAdapter
            Return New ManagerProcedureTableAdapter() With {.Transaction = transaction, .Connection = connection}
        End Function

#Region "Reading"

        Public Shared Function GetByManProcId(ByVal manProcId As Guid) As ManagerProcedureDS
            Return GetByManProcId(manProcId, CType(Nothing, IDbTransaction))
        End Function

        Public Shared Function GetByManProcId(ByVal manProcId As Guid, ByVal transaction As IDbTransaction) As ManagerProcedureDS
            Dim result As New ManagerProcedureDS()
            Adapter(transaction).FillByManProcId(result.ManagerProcedure, manProcId)
            Return result
        End Function

        Public Shared Function GetByManProcId(ByVal manProcId As Guid, ByVal connection As IDbConnection) As ManagerProcedureDS
            Dim result As New ManagerProcedureDS()
            Adapter(Nothing, connection).FillByManProcId(result.ManagerProcedure, manProcId)
            Return result
        End Function

        ''' <summary>The procedure of one manager, procedure type and debtor.</summary>
        Public Shared Function GetById(ByVal managerId As Guid, ByVal procedureId As Guid, ByVal deptorId As Guid, Optional ByVal transaction As IDbTransaction = Nothing) As ManagerProcedureDS
            Dim result As New ManagerProcedureDS()
            Adapter(transaction).FillById(result.ManagerProcedure, managerId, procedureId, deptorId)
            Return result
        End Function

        ''' <summary>The id of the procedure of one manager, procedure type and debtor; Guid.Empty when there is none.</summary>
        Public Shared Function GetManProcID(ByVal managerId As Guid, ByVal procedureId As Guid, ByVal deptorId As Guid, Optional ByVal transaction As IDbTransaction = Nothing) As Guid
            Dim row As ManagerProcedureDS.ManagerProcedureRow = GetById(managerId, procedureId, deptorId, transaction).ManagerProcedure.FirstOrDefault()
            Return If(row Is Nothing, Guid.Empty, row.manproc_id)
        End Function

        Public Shared Function GetAll() As ManagerProcedureDS
            Return GetAll(True, Nothing)
        End Function

        Public Shared Function GetAll(ByVal connection As IDbConnection) As ManagerProcedureDS
            Return GetAll(True, connection)
        End Function

        Public Shared Function GetAll(ByVal showClosed As Boolean) As ManagerProcedureDS
            Return GetAll(showClosed, Nothing)
        End Function

        ''' <summary>All procedures, or only those not closed.</summary>
        Public Shared Function GetAll(ByVal showClosed As Boolean, ByVal connection As IDbConnection) As ManagerProcedureDS
            Dim result As New ManagerProcedureDS()
            Adapter(Nothing, connection).Fill(result.ManagerProcedure, showClosed)
            Return result
        End Function

        Public Shared Function GetByManagerId(ByVal managerId As Guid, Optional ByVal showClosed As Boolean = True, Optional ByVal connection As IDbConnection = Nothing) As ManagerProcedureDS
            Dim result As New ManagerProcedureDS()
            Adapter(Nothing, connection).FillByManagerId(result.ManagerProcedure, managerId, showClosed)
            Return result
        End Function

        ''' <summary>The procedures of a manager, only the open ones when onlyOpen.</summary>
        Public Shared Function GetByManagerIdWithOpenFilter(ByVal managerId As Guid, ByVal onlyOpen As Boolean, Optional ByVal connection As IDbConnection = Nothing) As ManagerProcedureDS
            Return GetByManagerId(managerId, Not onlyOpen, connection)
        End Function

        Public Shared Function GetByDeptorId(ByVal deptorId As Guid, Optional ByVal showClosed As Boolean = True, Optional ByVal transaction As IDbTransaction = Nothing) As ManagerProcedureDS
            Dim result As New ManagerProcedureDS()
            Adapter(transaction).FillByDeptorId(result.ManagerProcedure, deptorId, showClosed)
            Return result
        End Function

        ''' <summary>The procedures of one procedure type (or template).</summary>
        Public Shared Function GetByProcedureId(ByVal procedureId As Guid) As ManagerProcedureDS
            Dim result As New ManagerProcedureDS()
            Adapter(Nothing).FillByProcedureId(result.ManagerProcedure, procedureId)
            Return result
        End Function

        Public Shared Function GetByDeptorProcId(ByVal deptorId As Guid, ByVal procedureId As Guid) As ManagerProcedureDS
            Dim result As New ManagerProcedureDS()
            Adapter(Nothing).FillByDeptorProcId(result.ManagerProcedure, deptorId, procedureId)
            Return result
        End Function

        ''' <summary>The procedures whose debtor's name holds the query's text, of its manager when one is
        ''' given (as the search page lists them).</summary>
        Public Shared Function FindByDebtorName(ByVal query As OBVEVO.Domain.Efrsb.CreditorSelectForEfsrb.QueryManagerProcedure) As List(Of Object)
            Dim ds As New ManagerProcedureDS()
            Adapter(Nothing).FillByDebtorName(ds.ManagerProcedure, If(query.QueryText, String.Empty).Trim())
            Return ds.ManagerProcedure.Where(Function(row) Not query.ManagerId.HasValue OrElse (Not row.Ismanager_idNull() AndAlso row.manager_id = query.ManagerId.Value)).Select(Function(row) CObj(New With {
                .ManProcId = row.manproc_id,
                .DebtorName = If(row.Isd_nameNull(), String.Empty, row.d_name),
                .ProcedureType = If(row.Isp_shortnameNull(), String.Empty, row.p_shortname)})).ToList()
        End Function

        Public Shared Function GetCountNotClosedProcedures(Optional ByVal connection As IDbConnection = Nothing) As Integer
            Return Adapter(Nothing, connection).CountByClosed(False)
        End Function

        Public Shared Function GetCountClosed(Optional ByVal connection As IDbConnection = Nothing) As Integer
            Return Adapter(Nothing, connection).CountByClosed(True)
        End Function

        ''' <summary>True when the manager has procedures (and so may not be deleted).</summary>
        Public Shared Function ContainsManager(ByVal managerId As Guid) As Boolean
            Return Adapter(Nothing).CountByManagerId(managerId) > 0
        End Function

        ''' <summary>True when every procedure of the debtor is closed.</summary>
        Public Shared Function CheckDeptorClosed(ByVal deptorId As Guid) As Boolean
            Return GetByDeptorId(deptorId, True).ManagerProcedure.All(Function(row) Not row.IsclosedNull() AndAlso row.closed)
        End Function

        ''' <summary>The procedures of the managers in the form the licence check reads them.</summary>
        Public Shared Function GetManagerProcedureForLicense(ByVal managerId As Guid) As viewManagerProcedureForLicenseDS
            Dim result As New viewManagerProcedureForLicenseDS()
            Dim query As New BOQuery()
            query.Fill(result.viewManagerProcedureForLicense,
                "SELECT MP.manproc_id, MP.procedure_id, MP.verdict_id, D.name AS fullname, D.inn, D.ogrn, D.snils " &
                "FROM ManagerProcedure AS MP LEFT JOIN Deptor AS D ON D.deptor_id = MP.deptor_id WHERE MP.manager_id = @p0", managerId)
            Return result
        End Function

#End Region

#Region "Writing"

        ''' <summary>A new procedure row of the data set (not yet added): new id, open, not closed.</summary>
        Public Shared Function NewManagerProcedureRow(ByVal ds As ManagerProcedureDS) As ManagerProcedureDS.ManagerProcedureRow
            Dim row As ManagerProcedureDS.ManagerProcedureRow = ds.ManagerProcedure.NewManagerProcedureRow()
            row.manproc_id = Guid.NewGuid()
            row.closed = False
            Return row
        End Function

        ''' <summary>
        ''' Saves the new procedure of the data set (its first row; one without an id gets one)
        ''' and returns its id. The user who creates it is handed on by the callers in the form
        ''' they keep it; the procedure row holds no author.
        ''' </summary>
        Public Shared Function Create(ByVal ds As ManagerProcedureDS, ByVal user As Object, Optional ByVal transaction As IDbTransaction = Nothing) As Guid
            Dim row As ManagerProcedureDS.ManagerProcedureRow = ds.ManagerProcedure(0)
            If row.RowState = DataRowState.Detached Then ds.ManagerProcedure.AddManagerProcedureRow(row)
            If row.manproc_id = Guid.Empty Then row.manproc_id = Guid.NewGuid()
            Update(ds, transaction)
            Return row.manproc_id
        End Function

        ''' <summary>Writes the changed procedure rows.</summary>
        Public Shared Sub Update(ByVal ds As ManagerProcedureDS, Optional ByVal transaction As IDbTransaction = Nothing)
            Adapter(transaction).Update(ds.ManagerProcedure)
        End Sub

        ''' <summary>Writes the changed procedure rows (the update of the data to 3.94 uses it).</summary>
        Public Shared Sub Update394(ByVal ds As ManagerProcedureDS)
            Update(ds)
        End Sub

        Public Shared Sub UpdateInfoAboutDeposit(ByVal manProcId As Guid, ByVal infoAboutDeposit As String, Optional ByVal transaction As IDbTransaction = Nothing)
            Adapter(transaction).UpdateColumns(manProcId, "info_about_deposit", DBCommon.DBValue(infoAboutDeposit))
        End Sub

        ''' <summary>The deposit details as the form returns them, stored as their JSON.</summary>
        Public Shared Sub UpdateInfoAboutDeposit(ByVal manProcId As Guid, ByVal infoAboutDeposit As OBVEVO.Domain.ManagerProcedure.InfoAboutDeposit, Optional ByVal transaction As IDbTransaction = Nothing)
            UpdateInfoAboutDeposit(manProcId, JsonConvert.SerializeObject(infoAboutDeposit), transaction)
        End Sub

        Public Shared Sub UpdateRegistryReportInfo(ByVal manProcId As Guid, ByVal registryReport As String, Optional ByVal transaction As IDbTransaction = Nothing)
            Adapter(transaction).UpdateColumns(manProcId, "registry_report_data", DBCommon.DBValue(registryReport))
        End Sub

        Public Shared Sub UpdateEfrsbMessageSettings(ByVal manProcId As Guid, ByVal settingsJson As String, Optional ByVal transaction As IDbTransaction = Nothing)
            Adapter(transaction).UpdateColumns(manProcId, "efrsb_message_settings_json", DBCommon.DBValue(settingsJson))
        End Sub

        ''' <summary>The documents attached to the manager's report (JSON).</summary>
        Public Shared Sub UpdateAttachedDocs(ByVal manProcId As Guid, ByVal attachedDocsJson As String, Optional ByVal transaction As IDbTransaction = Nothing)
            Adapter(transaction).UpdateColumns(manProcId, "attached_report_docs", DBCommon.DBValue(attachedDocsJson))
        End Sub

        ''' <summary>The documents attached to the report of a citizen's procedure (JSON).</summary>
        Public Shared Sub UpdateAttachedDocsPersonal(ByVal manProcId As Guid, ByVal attachedDocsJson As String, Optional ByVal transaction As IDbTransaction = Nothing)
            Adapter(transaction).UpdateColumns(manProcId, "attached_report_docs_personal", DBCommon.DBValue(attachedDocsJson))
        End Sub

        ''' <summary>The publication of the procedure in the newspaper: its number, the notice's number and date, the newspaper.</summary>
        Public Shared Sub UpdateMassMediaInfo(ByVal manProcId As Guid, ByVal newspaperNumber As String, ByVal publicationNumber As String, ByVal publicationDate As Date?, ByVal newspaperId As Guid, Optional ByVal transaction As IDbTransaction = Nothing)
            Adapter(transaction).UpdateColumns(manProcId,
                "newspaper_no", DBCommon.DBValue(newspaperNumber),
                "poster_no", DBCommon.DBValue(publicationNumber),
                "publication_date", If(publicationDate.HasValue, CObj(publicationDate.Value), DBNull.Value),
                "newspaper_contact_id", If(newspaperId = Guid.Empty, DBNull.Value, CObj(newspaperId)))
        End Sub

        ''' <summary>The period the manager's report on the accounts covers (the first row of the data set).</summary>
        Public Shared Sub UpdateAccountsPeriod(ByVal ds As ManagerProcedureDS)
            Dim row As ManagerProcedureDS.ManagerProcedureRow = ds.ManagerProcedure(0)
            Adapter(Nothing).UpdateColumns(row.manproc_id,
                "accounts_report_au_period_start", row("accounts_report_au_period_start"),
                "accounts_report_au_period_end", row("accounts_report_au_period_end"))
        End Sub

        ''' <summary>When the user last switched to the procedure.</summary>
        Public Shared Sub UpdateAMAProcedureSwitchDate(ByVal manProcId As Guid, ByVal switchDate As Date, Optional ByVal connection As IDbConnection = Nothing)
            Adapter(Nothing, connection).UpdateColumns(manProcId, "gartaro_procedure_switch_date", switchDate)
        End Sub

        ''' <summary>
        ''' The current meeting of a kind: creditors' meetings (kinds 0 and 1), the committee's (2),
        ''' the workers' (3) or the building participants' (4).
        ''' </summary>
        Public Shared Sub SetCurrentAssemblyIdByType(ByVal managerId As Guid, ByVal procedureId As Guid, ByVal deptorId As Guid, ByVal assemblyId As Guid, ByVal assemblyType As [Enum])
            Dim column As String
            Select Case Convert.ToInt32(assemblyType)
                Case 2 : column = "comm_assembly_id"
                Case 3 : column = "worker_assembly_id"
                Case 4 : column = "builder_assembly_id"
                Case Else : column = "assembly_id"
            End Select
            Adapter(Nothing).UpdateColumnById(managerId, procedureId, deptorId, column, If(assemblyId = Guid.Empty, DBNull.Value, CObj(assemblyId)))
        End Sub

        ''' <summary>
        ''' The date of the current meeting (of the building participants when forBuilders); a date
        ''' not after 1900 clears it.
        ''' </summary>
        Public Shared Sub SetCurrentAssemblyDate(ByVal managerId As Guid, ByVal procedureId As Guid, ByVal deptorId As Guid, ByVal assemblyDate As Date, Optional ByVal forBuilders As Boolean = False)
            Adapter(Nothing).UpdateColumnById(managerId, procedureId, deptorId, If(forBuilders, "assembly_builder_date", "assembly_date"),
                If(assemblyDate.Year <= 1900, DBNull.Value, CObj(assemblyDate.Date)))
        End Sub

        ''' <summary>
        ''' Closes or reopens a procedure; its folder moves into the manager's "Архив" or back out
        ''' of it.
        ''' </summary>
        Public Shared Sub CloseProcedure(ByVal managerId As Guid, ByVal procedureId As Guid, ByVal deptorId As Guid, ByVal closed As Boolean)
            Dim oldFolder As String = FileStorageBO.GetProcedureFolderPath(managerId, deptorId, procedureId)
            Adapter(Nothing).UpdateColumnById(managerId, procedureId, deptorId, "closed", closed)
            Dim newFolder As String = FileStorageBO.ProcedureFolderPath(managerId, deptorId, procedureId, closed, Nothing)
            If oldFolder <> newFolder AndAlso Directory.Exists(oldFolder) AndAlso Not Directory.Exists(newFolder) Then
                Directory.CreateDirectory(Path.GetDirectoryName(newFolder))
                Directory.Move(oldFolder, newFolder)
            End If
        End Sub

        ''' <summary>
        ''' Moves a procedure to the next one: a new procedure of the new type with the data of the
        ''' current one, started today; the current one stays as it is. Returns the new row.
        ''' </summary>
        Public Shared Function Move(ByVal managerId As Guid, ByVal procedureId As Guid, ByVal deptorId As Guid, ByVal newProcedureId As Guid) As ManagerProcedureDS.ManagerProcedureRow
            Dim ds As ManagerProcedureDS = GetById(managerId, procedureId, deptorId)
            Dim current As ManagerProcedureDS.ManagerProcedureRow = ds.ManagerProcedure(0)
            Dim moved As ManagerProcedureDS.ManagerProcedureRow = ds.ManagerProcedure.NewManagerProcedureRow()
            moved.ItemArray = current.ItemArray
            moved.manproc_id = Guid.NewGuid()
            moved.procedure_id = newProcedureId
            moved.procedure_start = Date.Today
            moved.closed = False
            For Each column As String In {"procedure_finish", "procedure_continue", "registryclose_date", "info_about_deposit", "assembly_id", "assembly_date"}
                moved(column) = DBNull.Value
            Next
            ds.ManagerProcedure.RemoveManagerProcedureRow(current)
            ds.ManagerProcedure.AddManagerProcedureRow(moved)
            Create(ds, Nothing)
            Return GetByManProcId(moved.manproc_id).ManagerProcedure(0)
        End Function

        ''' <summary>
        ''' Turns a citizen's property realization into a debt restructuring: the procedure row of
        ''' the data set (already of the new type) is written over the stored one, its end and the
        ''' close of its register cleared, and the procedure's folder renamed for the new type.
        ''' When writing fails the folder is moved back; when that fails too,
        ''' onFolderRestoreFailed gets the folder the files belong in and the one they are in.
        ''' </summary>
        Public Shared Sub MoveRIToRD(ByVal ds As ManagerProcedureDS, ByVal user As Object, ByVal onFolderRestoreFailed As Action(Of String, String))
            Dim row As ManagerProcedureDS.ManagerProcedureRow = ds.ManagerProcedure.FirstOrDefault()
            If row Is Nothing OrElse DBCommon.GetProcedureType(row.procedure_id) <> DBCommon.ManagerProcedureType.DebtRestructuring Then
                Throw New ArgumentException("Процедура для перевода в реструктуризацию долгов не задана")
            End If
            Dim stored As ManagerProcedureDS.ManagerProcedureRow = GetByManProcId(row.manproc_id).ManagerProcedure(0)
            Dim oldFolder As String = FileStorageBO.GetProcedureFolderPath(stored.manager_id, stored.deptor_id, stored.procedure_id)
            Dim newFolder As String = FileStorageBO.ProcedureFolderPath(row.manager_id, row.deptor_id, row.procedure_id, False, Nothing)
            row.Setprocedure_finishNull()
            row.Setregistryclose_dateNull()
            row.closed = False
            Dim moved As Boolean = False
            If Directory.Exists(oldFolder) AndAlso oldFolder <> newFolder Then
                If Directory.Exists(newFolder) Then Throw New InvalidOperationException(String.Format("Папка ""{0}"" уже существует", newFolder))
                Directory.Move(oldFolder, newFolder)
                moved = True
            End If
            Try
                BOQuery.InTransaction(Nothing, Sub(tr) Update(ds, tr))
            Catch
                If moved Then
                    Try
                        Directory.Move(newFolder, oldFolder)
                    Catch
                        If onFolderRestoreFailed IsNot Nothing Then onFolderRestoreFailed(oldFolder, newFolder)
                    End Try
                End If
                Throw
            End Try
        End Sub

        ''' <summary>The procedures a procedure can move to, with the types the debtor has not had with the manager yet.</summary>
        Public Shared Function GetProceduresForMove(ByVal managerId As Guid, ByVal deptorId As Guid, ByVal procedureId As Guid) As List(Of ItemList)
            Dim systemType As DBCommon.ManagerProcedureType = DBCommon.GetProcedureType(procedureId)
            Dim targets As DBCommon.ManagerProcedureType()
            Select Case systemType
                Case DBCommon.ManagerProcedureType.Observation, DBCommon.ManagerProcedureType.ObservationNew
                    targets = {DBCommon.ManagerProcedureType.ExternalManagementNew, DBCommon.ManagerProcedureType.CompetitiveProceedingsNew}
                Case DBCommon.ManagerProcedureType.ExternalManagement, DBCommon.ManagerProcedureType.ExternalManagementNew,
                     DBCommon.ManagerProcedureType.AbsentDebtor, DBCommon.ManagerProcedureType.AbsentDebtorNew
                    targets = {DBCommon.ManagerProcedureType.CompetitiveProceedingsNew}
                Case DBCommon.ManagerProcedureType.CompetitiveProceedings, DBCommon.ManagerProcedureType.CompetitiveProceedingsNew
                    targets = {DBCommon.ManagerProcedureType.ExternalManagementNew}
                Case DBCommon.ManagerProcedureType.DebtRestructuring
                    targets = {DBCommon.ManagerProcedureType.PropertyRealization}
                Case DBCommon.ManagerProcedureType.PropertyRealization
                    targets = {DBCommon.ManagerProcedureType.DebtRestructuring, DBCommon.ManagerProcedureType.DeceasedDebtor}
                Case Else
                    targets = {}
            End Select
            Dim existing As List(Of Guid) = GetByDeptorId(deptorId).ManagerProcedure.Where(Function(r) r.manager_id = managerId).
                Select(Function(r) DefineParentId(r.procedure_id)).ToList()
            Return targets.Select(Function(t) DBCommon.GetGuid(t)).Where(Function(id) Not existing.Contains(id)).
                Select(Function(id) New ItemList(ProcedureBO.GetProcedureName(id), id)).ToList()
        End Function

        ''' <summary>Gives every procedure the states of the actions of its type that it lacks (ActionStatusBO.InsertActionStatuses), each procedure in one transaction.</summary>
        Public Shared Sub RecreateActionForAllProcedures()
            For Each procedure As ManagerProcedureDS.ManagerProcedureRow In GetAll().ManagerProcedure
                Dim manProcId As Guid = procedure.manproc_id
                Dim actions As ActionDS = ActionBO.GetByProcedureId(procedure.procedure_id)
                BOQuery.InTransaction(Nothing, Sub(tr) ActionStatusBO.InsertActionStatuses(tr, actions, manProcId))
            Next
        End Sub

        ''' <summary>
        ''' Deletes a procedure with everything kept for it (claims and their history, accounts and
        ''' their operations, meetings, mail, documents, actions, property …) in one transaction.
        ''' </summary>
        Public Shared Sub CascadeDelete(ByVal managerId As Guid, ByVal procedureId As Guid, ByVal deptorId As Guid, Optional ByVal transaction As IDbTransaction = Nothing)
            Dim manProcId As Guid = GetManProcID(managerId, procedureId, deptorId, transaction)
            If manProcId = Guid.Empty Then Return
            BOQuery.InTransaction(transaction,
                Sub(tr)
                    Dim mp As ManagerProcedureTableAdapter = Adapter(tr)
                    mp.DeleteDependent("CreditorClaimHistory", "claim_id IN (SELECT claim_id FROM CreditorClaim WHERE manproc_id = @p0)", manProcId)
                    mp.DeleteDependent("CreditorClaimPawn", "claim_id IN (SELECT claim_id FROM CreditorClaim WHERE manproc_id = @p0)", manProcId)
                    mp.DeleteDependent("ItemListCreditorClaim", "claim_id IN (SELECT claim_id FROM CreditorClaim WHERE manproc_id = @p0)", manProcId)
                    mp.DeleteDependent("AccountTransaction", "account_id IN (SELECT account_id FROM Account WHERE manproc_id = @p0)", manProcId)
                    For Each table As String In DependentTables
                        mp.DeleteDependent(table, "manproc_id = @p0", manProcId)
                    Next
                    mp.DeleteDependent("ManagerProcedure", "manproc_id = @p0", manProcId)
                End Sub)
        End Sub

        ''' <summary>The tables whose rows belong to one procedure (manproc_id).</summary>
        Private Shared ReadOnly DependentTables As String() = {
            "CreditorClaim", "CreditorRegistry", "Account", "ActionStatus", "ActionList", "Appointments", "AssemblyRepresentative", "Assembly",
            "Building", "DataExchange", "DeptorsDebt", "DeptorsProperty", "CourtDocuments", "DocumentArchive", "Finanaliz", "ItemList",
            "ItemGroup", "PersonalItem", "MailAgreement", "MailIn", "MailOrder", "MailOther", "MailOut", "MailRegistry", "Logs",
            "ManagerProcedureTeam"}

#End Region

#Region "Duplicating"

        ''' <summary>
        ''' The tables whose rows a procedure hands on to the one it moves to, in the order they
        ''' refer to each other, with the rows' key (Nothing where it keeps its key) and the
        ''' condition (on @p0, the old procedure's id) that finds them.
        ''' </summary>
        Private Shared ReadOnly DuplicatedTables As String()() = {
            ({"Building", "building_id", "manproc_id = @p0"}),
            ({"ManagerProcedureTeam", "team_id", "manproc_id = @p0"}),
            ({"CreditorRegistry", "registry_id", "manproc_id = @p0"}),
            ({"CreditorClaim", "claim_id", "manproc_id = @p0"}),
            ({"CreditorClaimHistory", "hist_id", "claim_id IN (SELECT claim_id FROM CreditorClaim WHERE manproc_id = @p0)"}),
            ({"CreditorClaimPawn", "pawn_id", "claim_id IN (SELECT claim_id FROM CreditorClaim WHERE manproc_id = @p0)"}),
            ({"ItemGroup", "group_id", "manproc_id = @p0"}),
            ({"ItemList", Nothing, "manproc_id = @p0"}),
            ({"ItemListCreditorClaim", Nothing, "claim_id IN (SELECT claim_id FROM CreditorClaim WHERE manproc_id = @p0)"}),
            ({"DeptorsDebt", "ID", "manproc_id = @p0"}),
            ({"DeptorsProperty", Nothing, "manproc_id = @p0"}),
            ({"PersonalItem", "item_id", "manproc_id = @p0"})}

        ''' <summary>Inserts the rows of a table as they are.</summary>
        Private NotInheritable Class TableWriter
            Inherits TableAdapterBase

            Public Sub New(ByVal table As String, ByVal transaction As IDbTransaction)
                MyBase.New(table, Nothing)
                Me.Transaction = transaction
            End Sub

        End Class

        ''' <summary>
        ''' Copies what the procedure moved from kept (its registry of claims with their history
        ''' and pledges, the estate and its groups, receivables, buildings, specialists) to the new
        ''' procedure in one transaction: the copies get new ids, belong to the new procedure and
        ''' refer to each other as the originals did.
        ''' </summary>
        Public Shared Sub DuplicateRelated(ByVal oldManProcId As Guid, ByVal newManProcId As Guid, ByVal newProcedure As ManagerProcedureDS.ManagerProcedureRow)
            Dim ids As New Dictionary(Of Guid, Guid)
            BOQuery.InTransaction(Nothing,
                Sub(tr)
                    Dim tables As New List(Of DataTable)
                    For Each spec As String() In DuplicatedTables
                        Dim table As New DataTable(spec(0))
                        Call New BOQuery(tr).Fill(table, "SELECT * FROM " & spec(0) & " WHERE " & spec(2), oldManProcId)
                        If spec(1) IsNot Nothing Then
                            For Each row As DataRow In table.Rows
                                Dim newId As Guid = Guid.NewGuid()
                                ids(CType(row(spec(1)), Guid)) = newId
                                row(spec(1)) = newId
                            Next
                        End If
                        tables.Add(table)
                    Next
                    ids(oldManProcId) = newManProcId
                    For Each table As DataTable In tables
                        Dim guidColumns = table.Columns.Cast(Of DataColumn)().Where(Function(c) c.DataType Is GetType(Guid)).ToList()
                        For Each row As DataRow In table.Rows
                            For Each column As DataColumn In guidColumns
                                Dim newId As Guid
                                If Not row.IsNull(column) AndAlso ids.TryGetValue(CType(row(column), Guid), newId) Then row(column) = newId
                            Next
                        Next
                        table.AcceptChanges()
                        For Each row As DataRow In table.Rows
                            row.SetAdded()
                        Next
                        Call New TableWriter(table.TableName, tr).Update(table)
                    Next
                End Sub)
        End Sub

#End Region

#Region "Procedure types"

        ''' <summary>The system procedure type a type stands for: its parent, or the type itself.</summary>
        Public Shared Function DefineParentId(ByVal procedureId As Guid, Optional ByVal connection As IDbConnection = Nothing) As Guid
            Dim parent As Object = Adapter(Nothing, connection).GetProcedureTypeParentId(procedureId)
            Return If(parent Is Nothing, procedureId, DirectCast(parent, Guid))
        End Function

        ''' <summary>The title of the manager in a procedure of the type ("конкурсный управляющий" …).</summary>
        Friend Shared Function ManagerTitle(ByVal procedureId As Guid) As String
            Select Case DBCommon.GetProcedureType(procedureId)
                Case DBCommon.ManagerProcedureType.Observation, DBCommon.ManagerProcedureType.ObservationNew
                    Return "временный управляющий"
                Case DBCommon.ManagerProcedureType.ExternalManagement, DBCommon.ManagerProcedureType.ExternalManagementNew
                    Return "внешний управляющий"
                Case DBCommon.ManagerProcedureType.DebtRestructuring, DBCommon.ManagerProcedureType.PropertyRealization, DBCommon.ManagerProcedureType.DeceasedDebtor
                    Return "финансовый управляющий"
                Case Else
                    Return "конкурсный управляющий"
            End Select
        End Function

#End Region

#Region "Dates and texts"

        ''' <summary>A column of a row as text (dates as dd.MM.yyyy), or the given text when it is empty.</summary>
        Public Shared Function CheckDBNull(ByVal row As DataRow, ByVal column As String, ByVal defaultValue As String) As String
            If row Is Nothing OrElse row.IsNull(column) Then Return defaultValue
            Dim value As Object = row(column)
            Dim text As String = If(TypeOf value Is Date, DirectCast(value, Date).ToString("dd.MM.yyyy"), value.ToString())
            Return If(String.IsNullOrEmpty(text.Trim()), defaultValue, text)
        End Function

        ''' <summary>The SNILS written 123-456-789 01.</summary>
        Public Shared Function GetSnilsWithMask(ByVal snils As String) As String
            Return StringUtils.FormatSnils(snils)
        End Function

        ''' <summary>
        ''' The day the register of claims closes: the date kept for the procedure, else one month
        ''' after the publication for an observation and two months after it for the other
        ''' procedures; Date.MinValue without a publication.
        ''' </summary>
        Public Shared Function GetRegistryDateClosed(ByVal row As ManagerProcedureDS.ManagerProcedureRow) As Date
            If Not row.Isregistryclose_dateNull() Then Return row.registryclose_date
            If row.Ispublication_dateNull() OrElse row.publication_date.Year <= 1900 Then Return Date.MinValue
            Select Case DBCommon.GetProcedureType(row.procedure_id)
                Case DBCommon.ManagerProcedureType.Observation, DBCommon.ManagerProcedureType.ObservationNew
                    Return row.publication_date.AddMonths(1)
                Case Else
                    Return row.publication_date.AddMonths(2)
            End Select
        End Function

        ''' <summary>The date the procedure's budget is counted from: the later of its start and its extension.</summary>
        Public Shared Function GetDataForBudget(ByVal ds As ManagerProcedureDS) As Date
            Dim row As ManagerProcedureDS.ManagerProcedureRow = ds.ManagerProcedure(0)
            Dim start As Date = If(row.Isprocedure_startNull(), Date.MinValue, row.procedure_start)
            If Not row.Isprocedure_continueNull() AndAlso row.procedure_continue > start Then Return row.procedure_continue
            Return start
        End Function

        ''' <summary>The day the procedure ends: its finish, else the extension, else Date.MinValue.</summary>
        Public Shared Function GetEndingDate(ByVal row As ManagerProcedureDS.ManagerProcedureRow) As Date
            If Not row.Isprocedure_finishNull() Then Return row.procedure_finish
            If Not row.Isprocedure_continueNull() Then Return row.procedure_continue
            Return Date.MinValue
        End Function

        ''' <summary>The extensions of the procedure (procedure_continue_history_json), earliest first.</summary>
        Public Shared Function GetProcedureContinueHistorySortedAsc(ByVal row As ManagerProcedureDS.ManagerProcedureRow) As IEnumerable(Of ProcedureContinueInfo)
            If row.Isprocedure_continue_history_jsonNull() OrElse String.IsNullOrWhiteSpace(row.procedure_continue_history_json) Then Return New List(Of ProcedureContinueInfo)()
            Dim history = JsonConvert.DeserializeObject(Of List(Of ProcedureContinueInfo))(row.procedure_continue_history_json)
            Return If(history, New List(Of ProcedureContinueInfo)()).OrderBy(Function(item) item.ProcedureContinueDate).ToList()
        End Function

        ''' <summary>The complaints about the manager kept for the procedure (JSON).</summary>
        Public Shared Function GetAppealsJsonByManprocId(ByVal manProcId As Guid) As String
            Return Convert.ToString(Adapter(Nothing).GetColumn(manProcId, "appeals"))
        End Function

        ''' <summary>The arbitration court of the procedure (its contact), Nothing when none is set.</summary>
        Public Shared Function GetCourt(ByVal manProcId As Guid) As ContactDS.ContactRow
            Dim row As ManagerProcedureDS.ManagerProcedureRow = GetByManProcId(manProcId).ManagerProcedure.FirstOrDefault()
            If row Is Nothing OrElse row.Iscontact_idNull() Then Return Nothing
            Return ContactBO.GetById(row.contact_id).Contact.FirstOrDefault()
        End Function

        ''' <summary>The name of the arbitration court of a manager's procedure of a debtor.</summary>
        Public Shared Function GetCourtTitle(ByVal managerId As Guid, ByVal procedureId As Guid, ByVal deptorId As Guid, Optional ByVal transaction As IDbTransaction = Nothing) As String
            Dim row As ManagerProcedureDS.ManagerProcedureRow = GetById(managerId, procedureId, deptorId, transaction).ManagerProcedure.FirstOrDefault()
            If row Is Nothing OrElse row.Iscontact_idNull() Then Return String.Empty
            Dim court As ContactDS.ContactRow = ContactBO.GetById(row.contact_id, transaction).Contact.FirstOrDefault()
            Return If(court Is Nothing, String.Empty, ContactBO.GetFullName(court))
        End Function

        ''' <summary>The tax service of the debtor (Deptor.ifns_id): short name, address and contact id; Nothing without one.</summary>
        Public Shared Function GetIFNSInfo(ByVal manProcId As Guid) As Object
            Dim row As ManagerProcedureDS.ManagerProcedureRow = GetByManProcId(manProcId).ManagerProcedure.FirstOrDefault()
            If row Is Nothing Then Return Nothing
            Return ContactInfo(New BOQuery().Value("SELECT ifns_id FROM Deptor WHERE deptor_id = @p0", row.deptor_id))
        End Function

        ''' <summary>The office of the registry of property rights of the procedure (rosreestr_id), as GetIFNSInfo.</summary>
        Public Shared Function GetRosreestInfo(ByVal manProcId As Guid) As Object
            Return ContactInfo(Adapter(Nothing).GetColumn(manProcId, "rosreestr_id"))
        End Function

        Private Shared Function ContactInfo(ByVal contactId As Object) As Object
            If Not TypeOf contactId Is Guid Then Return Nothing
            Dim contact As ContactDS.ContactRow = ContactBO.GetById(DirectCast(contactId, Guid)).Contact.FirstOrDefault()
            If contact Is Nothing Then Return Nothing
            Return New With {
                .shortname = ContactBO.GetFullName(contact),
                .address = StringUtils.Address(ContactText(contact, "post_index"), ContactText(contact, "region1"), ContactText(contact, "city"), ContactText(contact, "a_address")),
                .contact_id = contact.contact_id}
        End Function

        Private Shared Function ContactText(ByVal row As DataRow, ByVal column As String) As String
            Return If(row.IsNull(column), String.Empty, Convert.ToString(row(column)))
        End Function

        ''' <summary>
        ''' The court act the procedure rests on: "Решением (Определением) Арбитражного суда … от …
        ''' по делу № … в отношении … введена процедура …", with the manager it appoints when
        ''' withManager, and without the case number unless withCase.
        ''' </summary>
        Public Shared Function GetLongFoundation(ByVal manProcId As Guid, ByVal deptorId As Guid, ByVal managerId As Guid, Optional ByVal withManager As Boolean = False, Optional ByVal withCase As Boolean = True) As String
            Dim row As ManagerProcedureDS.ManagerProcedureRow = GetByManProcId(manProcId).ManagerProcedure(0)
            Dim debtor As String = DeptorBO.GetDeptorName(deptorId)
            Dim text As New System.Text.StringBuilder(ActOfCourt(row, withCase))
            text.AppendFormat(" в отношении {0} введена процедура {1}", debtor, If(row.Isp_nameNull(), "", row.p_name.ToLowerInvariant()))
            If withManager Then
                text.AppendFormat(", {0} утвержден {1}", ManagerTitle(row.procedure_id), ManagerBO.GetManagerName(managerId))
            End If
            Return text.Append(".").ToString()
        End Function

        ''' <summary>
        ''' What happened to a deceased citizen debtor: the court act and "признан(а)
        ''' несостоятельным(ой) (банкротом) и введена процедура реализации имущества гражданина".
        ''' </summary>
        Public Shared Function GetDeceasedFoundation(ByVal row As ManagerProcedureDS.ManagerProcedureRow, ByVal deptor As DeptorDS.DeptorRow) As String
            Dim male As Boolean = deptor Is Nothing OrElse deptor.IssexNull() OrElse deptor.sex
            Dim court As String = If(row.Isdeceased_foundation_courtNull(), "", row.deceased_foundation_court.Trim())
            Dim act As String = If(court = "" OrElse row.Isdeceased_foundation_dateNull(), ActOfCourt(row, True),
                String.Format("Определением {0} от {1:dd.MM.yyyy}", court, row.deceased_foundation_date))
            Return String.Format("{0} в отношении умершего гражданина {1} {2} (банкротом) и введена процедура реализации имущества гражданина",
                act, If(deptor Is Nothing, "", DeptorBO.GetDeptorName(deptor.deptor_id)), If(male, "признан несостоятельным", "признана несостоятельной"))
        End Function

        ''' <summary>The text of the EFRSB message about the start of the procedure.</summary>
        Public Shared Function GetProcedureMessageForElrolor(ByVal row As ManagerProcedureDS.ManagerProcedureRow) As String
            Dim manager As ManagerDS.ManagerRow = ManagerBO.GetById(row.manager_id).Manager.FirstOrDefault()
            Dim text As New System.Text.StringBuilder(GetLongFoundation(row.manproc_id, row.deptor_id, row.manager_id, True, True))
            If manager IsNot Nothing Then
                text.AppendFormat(" {0} {1}", Capitalized(ManagerTitle(row.procedure_id)), ManagerBO.GetManagerName(manager))
                If Not manager.IsinnNull() Then text.AppendFormat(" (ИНН {0}", manager.inn).Append(If(manager.IssnilsNull(), ")", ", СНИЛС " & GetSnilsWithMask(manager.snils) & ")"))
                If Not manager.IsmemberofNull() Then text.AppendFormat(", член {0}", GetSroNameGenitive(manager.memberof))
                text.Append(".")
                Dim address As String = ManagerBO.GetManagerAddress(manager.manager_id)
                If address <> "" Then text.AppendFormat(" Адрес для направления корреспонденции: {0}.", address)
            End If
            Return text.ToString()
        End Function

        Private Shared Function GetSroNameGenitive(ByVal name As String) As String
            Return ManagerBO.GetSroNameToPadezh(name, Padezh.Genitive)
        End Function

        Private Shared Function Capitalized(ByVal text As String) As String
            Return If(String.IsNullOrEmpty(text), text, Char.ToUpper(text(0)) & text.Substring(1))
        End Function

        ''' <summary>"Решением (Определением) Арбитражного суда … от dd.MM.yyyy по делу № …".</summary>
        Private Shared Function ActOfCourt(ByVal row As ManagerProcedureDS.ManagerProcedureRow, ByVal withCase As Boolean) As String
            Dim isDecision As Boolean = DBCommon.GetProcedureType(row.procedure_id) = DBCommon.ManagerProcedureType.CompetitiveProceedings OrElse
                                        DBCommon.GetProcedureType(row.procedure_id) = DBCommon.ManagerProcedureType.CompetitiveProceedingsNew OrElse
                                        DBCommon.GetProcedureType(row.procedure_id) = DBCommon.ManagerProcedureType.PropertyRealization
            Dim text As New System.Text.StringBuilder(If(isDecision, "Решением", "Определением"))
            Dim court As String = If(row.Iscontact_idNull(), "", GetCourtTitle(row.manager_id, row.procedure_id, row.deptor_id))
            If court <> "" Then text.Append(" ").Append(DeclensionUtils.GetTextToPadezh(court, Padezh.Genitive))
            If Not row.Isproc_start_resoluteNull() Then
                text.AppendFormat(" от {0:dd.MM.yyyy}", row.proc_start_resolute)
            ElseIf Not row.Isprocedure_startNull() Then
                text.AppendFormat(" от {0:dd.MM.yyyy}", row.procedure_start)
            End If
            If withCase AndAlso Not row.Isverdict_idNull() Then text.AppendFormat(" по делу № {0}", row.verdict_id)
            Return text.ToString()
        End Function

        ''' <summary>The procedure's data in the form the web pages and documents take it.</summary>
        Public Shared Function GetManagerProcedureInfo(ByVal manProcId As Guid) As ManagerProcedureInfo
            Dim row As ManagerProcedureDS.ManagerProcedureRow = GetByManProcId(manProcId).ManagerProcedure.FirstOrDefault()
            If row Is Nothing Then Return Nothing
            Dim court As ContactDS.ContactRow = GetCourt(manProcId)
            Dim courtName As String = If(court Is Nothing, String.Empty, ContactBO.GetFullName(court))
            Dim procedureName As String = If(row.Isp_nameNull(), String.Empty, row.p_name)
            Dim title As String = ManagerTitle(row.procedure_id)
            Return New ManagerProcedureInfo() With {
                .номерОпределения = If(row.Isverdict_idNull(), Nothing, row.verdict_id),
                .датаВведенияПроцедуры = DateText(row, "procedure_start"),
                .датаЗаседания = DateText(row, "next_session_date"),
                .датаПриемаЗаявления = DateText(row, "declaration_date"),
                .датаУтвержденияАУ = DateText(row, "assigned_manager_date"),
                .датаЗакрытияРеестра = If(GetRegistryDateClosed(row) = Date.MinValue, Nothing, GetRegistryDateClosed(row).ToString("dd.MM.yyyy")),
                .датаОкончанияПроцедуры = If(GetEndingDate(row) = Date.MinValue, Nothing, GetEndingDate(row).ToString("dd.MM.yyyy")),
                .времяЗаседания = If(row.Isnext_session_dateNull(), String.Empty, row.next_session_date.ToString("HH:mm")),
                .видПроцедуры = procedureName,
                .видПроцедурыРодПадеж = DeclensionUtils.GetTextToPadezh(procedureName, Padezh.Genitive),
                .наименованиеСуда = courtName,
                .наименованиеСудРодитПадеж = DeclensionUtils.GetTextToPadezh(courtName, Padezh.Genitive),
                .наименованиеСудТворПадеж = DeclensionUtils.GetTextToPadezh(courtName, Padezh.Ablative),
                .адресСуд = If(court Is Nothing, String.Empty, StringUtils.Address(ContactText(court, "post_index"), ContactText(court, "region1"), ContactText(court, "city"), ContactText(court, "a_address"))),
                .managerTitle = title,
                .isIOManager = Not row.Isis_iomanagerNull() AndAlso row.is_iomanager,
                .managerTitleRodPad = DeclensionUtils.GetTextToPadezh(title, Padezh.Genitive)}
        End Function

        Private Shared Function DateText(ByVal row As DataRow, ByVal column As String) As Object
            Return If(row.IsNull(column), Nothing, CDate(row(column)).ToString("dd.MM.yyyy"))
        End Function

#End Region

    End Class

End Namespace
