Imports OBVEVO.Common.CS.DataMap
Imports OBVEVO.Data.AssemblyDSTableAdapters
Imports OBVEVO.Domain.CreditorMeetings.Agenda

Namespace BO

    ''' <summary>
    ''' The kinds of meeting a procedure holds, as Assembly.type stores them. Each kind has its
    ''' current meeting in the procedure (ManagerProcedure.assembly_id for both creditors' kinds,
    ''' comm_assembly_id, worker_assembly_id, builder_assembly_id) and its own group of document
    ''' templates.
    ''' </summary>
    Public Enum AssemblyType
        ''' <summary>Собрание кредиторов.</summary>
        Creditors = 0
        ''' <summary>Собрание кредиторов застройщика, with the participants of construction among the creditors.</summary>
        BuilderCreditors = 1
        ''' <summary>Заседание комитета кредиторов.</summary>
        Committee = 2
        ''' <summary>Собрание работников должника.</summary>
        Workers = 3
        ''' <summary>Собрание участников строительства (of one building).</summary>
        Builders = 4
        ''' <summary>Kinds 132's AssemblyController compares with and no section sets (absentee rules, notification copy,
        ''' the electronic meeting platforms' statistics); no stored meeting has them.</summary>
        FarmAssembly = 5
        SroAssembly = 6
        OutOfCourtAssembly = 7
        RETP = 8
        RSKS = 9
    End Enum

    ''' <summary>
    ''' The statuses of the participants of a meeting (AssemblyRepresentative.status), with the
    ''' text the meeting forms and documents show for each.
    ''' </summary>
    Public Enum StatusRepr
        <CodeAndDescription("Конкурсный кредитор", "Конкурсный кредитор")>
        КонкурсныйКредитор = 1
        <CodeAndDescription("Уполномоченный орган", "Уполномоченный орган")>
        УполномоченныйОрган = 2
        <CodeAndDescription("Представитель собственника имущества должника – унитарного предприятия", "Представитель собственника имущества должника – унитарного предприятия")>
        ПредставительУнитарногоПредприятия = 3
        <CodeAndDescription("Представитель учредителей (участников) должника", "Представитель учредителей (участников) должника")>
        ПредставительУчредителей = 4
        <CodeAndDescription("Представитель работников должника", "Представитель работников должника")>
        ПредставительРаботников = 5
        <CodeAndDescription("Участник строительства", "Участник строительства")>
        УчастникСтроительства = 6
        <CodeAndDescription("СРО", "СРО")>
        СРО = 7
        <CodeAndDescription("Орган по контролю (надзору)", "Орган по контролю (надзору)")>
        ОрганПоКонтролю = 8
        <CodeAndDescription("Иной", "Иной")>
        Иной = 9
        <CodeAndDescription("Председатель комитета кредиторов", "Председатель комитета кредиторов")>
        CM_Chairman = 10
        <CodeAndDescription("Член комитета кредиторов", "Член комитета кредиторов")>
        CM_Member = 11
        ''' <summary>
        ''' The participation states 140's RepresentativeForm offers (the first three, with the text its list shows)
        ''' and switches on.
        ''' </summary>
        <CodeAndDescription("Участвует", "Участвует")>
        Uchastvuet = 12
        <CodeAndDescription("Передал голос", "Передал голос")>
        Peredal_golos = 13
        <CodeAndDescription("Участвует в голосовании", "Участвует в голосовании")>
        Uchastvuet_v_vot = 14
        Net_Svedeniy = 15
        Prisoedinilsya = 16
        Proigral_Vibori = 17
        Sniat_targ_upravlyausheho = 18
        Konkursn_nabludateli = 19
        Vremen_uprav_n_sobran_kreditorov = 20
    End Enum

    ''' <summary>
    ''' The meetings of the procedures (Assembly): the current meeting of each kind, the first held
    ''' one, the flags the manager's report reads, and the voting sums of their participants.
    ''' </summary>
    Public NotInheritable Class AssemblyBO

        ''' <summary>A question of a meeting's agenda as the ballots and documents take it.</summary>
        Public Class AgendaItem
            Public Title As String
            Public Number As String
            Public InAgenda As Boolean
            Public IsWithSecuredCreditorVotes As Boolean
            Public BulletinType As BulletinTypes
            ''' <summary>The template document of a user's ballot (BulletinType BulletinUser).</summary>
            Public IdBulletinUser As Guid
            ''' <summary>The decision taken.</summary>
            Public Result As String
            ''' <summary>The variants of decision a ballot offers, one a line.</summary>
            Public Variants As String
        End Class

        Private Sub New()
        End Sub

        Private Shared Function Adapter(Optional ByVal transaction As IDbTransaction = Nothing, Optional ByVal connection As IDbConnection = Nothing) As AssemblyTableAdapter
            Return New AssemblyTableAdapter() With {.Transaction = transaction, .Connection = connection}
        End Function

        Private Shared Function Read(ByVal fill As Func(Of AssemblyTableAdapter, AssemblyDS.AssemblyDataTable, Integer), Optional ByVal connection As IDbConnection = Nothing) As AssemblyDS
            Dim result As New AssemblyDS()
            fill(Adapter(Nothing, connection), result.Assembly)
            Return result
        End Function

        ''' <summary>The ManagerProcedure column that holds the current meeting of a kind.</summary>
        Private Shared Function CurrentColumn(ByVal type As AssemblyType) As String
            Select Case type
                Case AssemblyType.Builders : Return "builder_assembly_id"
                Case AssemblyType.Committee : Return "comm_assembly_id"
                Case AssemblyType.Workers : Return "worker_assembly_id"
                Case Else : Return "assembly_id"
            End Select
        End Function

        ''' <summary>A new meeting row of the data set (not yet added): new id, held today.</summary>
        Public Shared Function NewAssemblyDatesRow(ByVal ds As AssemblyDS) As AssemblyDS.AssemblyRow
            Dim row As AssemblyDS.AssemblyRow = ds.Assembly.NewAssemblyRow()
            row.assembly_id = Guid.NewGuid()
            row.assembly_date = Date.Today
            Return row
        End Function

        ''' <summary>Saves the new meetings of the data set and returns the first (AssemblyAdapter.CreateToDB hands it on).</summary>
        Public Shared Function Create(ByVal ds As AssemblyDS) As AssemblyDS.AssemblyRow
            SaveNew(Adapter(), ds.Assembly, "assembly_id")
            Return ds.Assembly(0)
        End Function

        Public Shared Sub Update(ByVal ds As AssemblyDS)
            Adapter().Update(ds.Assembly)
        End Sub

        ''' <summary>Deletes a meeting, and with its participants' votes when asked; True when it was there.</summary>
        Public Shared Function Delete(ByVal row As AssemblyDS.AssemblyRow, ByVal withCurrentLinks As Boolean) As Boolean
            Dim id As Guid = If(row.RowState = DataRowState.Deleted, DirectCast(row("assembly_id", DataRowVersion.Original), Guid), row.assembly_id)
            Dim query As New BOQuery()
            If withCurrentLinks Then
                For Each column As String In {"assembly_id", "comm_assembly_id", "worker_assembly_id", "builder_assembly_id"}
                    query.Run("UPDATE ManagerProcedure SET " & column & " = NULL WHERE " & column & " = @p0", id)
                Next
            End If
            Return query.Run("DELETE FROM Assembly WHERE assembly_id = @p0", id) > 0
        End Function

        Public Shared Function GetAll() As AssemblyDS
            Return Read(Function(a, t) a.Fill(t))
        End Function

        Public Shared Function GetByID(ByVal assemblyId As Guid) As AssemblyDS
            Return Read(Function(a, t) a.FillById(t, assemblyId))
        End Function

        ''' <summary>The meetings of a kind of a procedure, by date.</summary>
        Public Shared Function GetByID(ByVal manProcId As Guid, ByVal type As AssemblyType) As AssemblyDS
            Return GetByManProcIDByType(manProcId, type)
        End Function

        Public Shared Function GetByManProcIDByType(ByVal manProcId As Guid, ByVal type As AssemblyType) As AssemblyDS
            Return Read(Function(a, t) a.FillByType(t, manProcId, type))
        End Function

        ''' <summary>The meetings of a kind of a procedure as a table keyed by assembly_id.</summary>
        Public Shared Function GetAssembliesByTypeAndManProcID(ByVal manProcId As Guid, ByVal type As AssemblyType) As DataTable
            Dim table As AssemblyDS.AssemblyDataTable = GetByManProcIDByType(manProcId, type).Assembly
            table.PrimaryKey = {table.assembly_idColumn}
            Return table
        End Function

        Public Shared Function GetAssembliesByManProcID(ByVal manProcId As Guid, Optional ByVal connection As IDbConnection = Nothing) As AssemblyDS
            Return Read(Function(a, t) a.FillByManProcId(t, manProcId), connection)
        End Function

        ''' <summary>All meetings of the procedure by date.</summary>
        Public Shared Function GetByManProcIDByOrder(ByVal manProcId As Guid) As AssemblyDS
            Return GetAssembliesByManProcID(manProcId)
        End Function

        ''' <summary>The held meetings of the procedure, latest first.</summary>
        Public Shared Function GetDone(ByVal manProcId As Guid) As AssemblyDS
            Return Read(Function(a, t) a.FillByManProcIdWhere(t, manProcId, "AS1.done = TRUE"))
        End Function

        ''' <summary>The meetings of a kind of all procedures, each with its procedure in manprocID.</summary>
        Public Shared Function GetAllByTypeForAgenda(ByVal type As AssemblyType) As AssemblyDS
            Dim result As AssemblyDS = Read(Function(a, t) a.FillByType(t, Guid.Empty, type))
            For Each row As AssemblyDS.AssemblyRow In result.Assembly
                If Not row.Ismanproc_idNull() Then row.manprocID = row.manproc_id
            Next
            result.AcceptChanges()
            Return result
        End Function

        ''' <summary>The meetings of a kind of a procedure held on the day of the date.</summary>
        Public Shared Function GetByDate(ByVal manProcId As Guid, ByVal assemblyDate As Date, ByVal type As AssemblyType, Optional ByVal transaction As IDbTransaction = Nothing) As AssemblyDS
            Dim result As New AssemblyDS()
            Adapter(transaction).FillByType(result.Assembly, manProcId, type, "AS1.assembly_date >= @p2 AND AS1.assembly_date < @p3", False, {assemblyDate.Date, assemblyDate.Date.AddDays(1)})
            Return result
        End Function

        ''' <summary>The first held meeting of a kind (at most one row).</summary>
        Public Shared Function GetFirstDoneAssembly(ByVal manProcId As Guid, ByVal type As AssemblyType) As AssemblyDS
            Return First(Read(Function(a, t) a.FillByType(t, manProcId, type, "AS1.done = TRUE")))
        End Function

        ''' <summary>The first meeting of a kind that was held or did not take place (at most one row).</summary>
        Public Shared Function GetFirstDoneOrIncompleteAssembly(ByVal manProcId As Guid, ByVal type As AssemblyType, Optional ByVal connection As IDbConnection = Nothing) As AssemblyDS
            Return First(Read(Function(a, t) a.FillByType(t, manProcId, type, "(AS1.done = TRUE OR AS1.incomplete = TRUE)"), connection))
        End Function

        Private Shared Function First(ByVal ds As AssemblyDS) As AssemblyDS
            While ds.Assembly.Count > 1
                ds.Assembly.RemoveAssemblyRow(ds.Assembly(ds.Assembly.Count - 1))
            End While
            Return ds
        End Function

        ''' <summary>The current meeting of a kind of the procedure (Guid.Empty when it has none).</summary>
        Public Shared Function GetCurrentAssemblyID(ByVal manProcId As Guid, ByVal type As AssemblyType) As Guid
            Dim id As Object = New BOQuery().Value("SELECT " & CurrentColumn(type) & " FROM ManagerProcedure WHERE manproc_id = @p0", manProcId)
            Return If(id Is Nothing, Guid.Empty, DirectCast(id, Guid))
        End Function

        Public Shared Function GetCurrentAssemblyDS(ByVal manProcId As Guid, ByVal type As AssemblyType) As AssemblyDS
            Return GetByID(GetCurrentAssemblyID(manProcId, type))
        End Function

        Public Shared Function GetCurrentAssemblyDS(ByVal procedure As ManagerProcedureDS.ManagerProcedureRow, ByVal type As AssemblyType) As AssemblyDS
            Dim column As String = CurrentColumn(type)
            Return GetByID(If(procedure.IsNull(column), Guid.Empty, DirectCast(procedure(column), Guid)))
        End Function

        ''' <summary>The current meeting of a kind, Nothing when there is none.</summary>
        Public Shared Function GetCurrentAssembly(ByVal manProcId As Guid, ByVal type As AssemblyType) As AssemblyDS.AssemblyRow
            Return GetCurrentAssemblyDS(manProcId, type).Assembly.FirstOrDefault()
        End Function

        ''' <summary>The meeting of a kind held on a day, else the current meeting of that kind.</summary>
        Public Shared Function GetCurrentAssembly(ByVal manProcId As Guid, ByVal assemblyDate As Date, ByVal type As AssemblyType) As AssemblyDS
            Dim onDay As AssemblyDS = GetByDate(manProcId, assemblyDate, type)
            Return If(onDay.Assembly.Count > 0, onDay, GetCurrentAssemblyDS(manProcId, type))
        End Function

        ''' <summary>The current creditors' meeting of the procedure, whatever its kind; Nothing when there is none.</summary>
        Public Shared Function GetCurrentAssemblyWithoutType(ByVal manProcId As Guid) As AssemblyDS.AssemblyRow
            Return GetCurrentAssembly(manProcId, AssemblyType.Creditors)
        End Function

        Public Shared Function GetAssemblyType(ByVal assemblyId As Guid) As AssemblyType
            Dim type As Object = Adapter().GetColumn(assemblyId, "type")
            Return If(type Is Nothing, AssemblyType.Creditors, CType(Convert.ToInt32(type), AssemblyType))
        End Function

        Public Shared Function GetShowInManagerReportValue(ByVal assemblyId As Guid) As Boolean
            Dim show As Object = Adapter().GetColumn(assemblyId, "show_in_manager_report")
            Return show IsNot Nothing AndAlso CBool(show)
        End Function

        Public Shared Sub UpdateShowInManagerReportValue(ByVal show As Boolean, ByVal assemblyId As Guid)
            Adapter().UpdateColumn(assemblyId, "show_in_manager_report", show)
        End Sub

        ''' <summary>Marks the procedure's earliest held creditors' meeting as its first meeting, and no other.</summary>
        Public Shared Sub UpdateIsFirstMeeting(ByVal manProcId As Guid)
            Dim first As AssemblyDS = GetFirstDoneOrIncompleteAssembly(manProcId, AssemblyType.Creditors)
            Dim firstId As Guid = If(first.Assembly.Count = 0, Guid.Empty, first.Assembly(0).assembly_id)
            Call New BOQuery().Run("UPDATE Assembly SET is_first_assembly = (assembly_id = @p0) WHERE manproc_id = @p1", firstId, manProcId)
        End Sub

        ''' <summary>The variants of decision the ballot of a question offers.</summary>
        Public Shared Function GetAgendaVariants(ByVal agenda As AgendaItem) As String
            Return If(agenda Is Nothing OrElse agenda.Variants Is Nothing, String.Empty, agenda.Variants)
        End Function

        ''' <summary>
        ''' The sum of the claims a creditor votes with at the procedure's meetings: its claims in
        ''' the registry queues 1-3 that are included, not archived and not kept from the vote.
        ''' </summary>
        Public Shared Function GetReprSumma(ByVal manProcId As Guid, ByVal assemblyId As Guid, ByVal contactId As Guid) As Decimal
            Return VotingSum(manProcId, contactId)
        End Function

        ''' <summary>The voting claims (see GetReprSumma) of the procedure's creditor, of all its creditors for Nothing.</summary>
        Friend Shared Function VotingSum(ByVal manProcId As Guid, ByVal contactId As Guid?) As Decimal
            Dim sum As Object = New BOQuery().Value("SELECT SUM(CC.claim_sum) FROM CreditorClaim AS CC INNER JOIN CreditorRegistry AS CR ON CR.registry_id = CC.registry_id" &
                " WHERE CR.manproc_id = @p0 AND (@p1 OR CR.contact_id = @p2) AND CR.queue BETWEEN 1 AND 3" &
                " AND CC.is_archive IS NOT TRUE AND CC.include IS NOT FALSE AND CC.canvote IS NOT FALSE", manProcId, Not contactId.HasValue, If(contactId, Guid.Empty))
            Return If(sum Is Nothing OrElse TypeOf sum Is DBNull, 0D, Convert.ToDecimal(sum))
        End Function

    End Class

End Namespace
