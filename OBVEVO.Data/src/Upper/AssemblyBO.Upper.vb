Imports OBVEVO.Common.CS.DataMap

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
    End Enum

    Partial Public NotInheritable Class AssemblyBO

        ''' <summary>A question of a meeting's agenda as the ballots and documents take it.</summary>
        Public Class AgendaItem
            Public Title As String
            Public Number As String
            Public InAgenda As Boolean
            Public IsWithSecuredCreditorVotes As Boolean
            Public BulletinType As OBVEVO.Domain.CreditorMeetings.Agenda.BulletinTypes
        End Class

        Private Shared Function Adapter(Optional ByVal transaction As IDbTransaction = Nothing) As UpperTableAdapter
            Return New UpperTableAdapter("Assembly", "SELECT AS1.* FROM Assembly AS AS1", "assembly_id") With {.Transaction = transaction}
        End Function

        ''' <summary>The meetings of one kind of a procedure held on the day of the date.</summary>
        Public Shared Function GetByDate(ByVal manProcId As Guid, ByVal assemblyDate As Date, ByVal type As AssemblyType, Optional ByVal transaction As IDbTransaction = Nothing) As AssemblyDS
            Dim result As New AssemblyDS()
            Adapter(transaction).Fill(result.Assembly, "AS1.manproc_id = @p0 AND AS1.type = @p1 AND AS1.assembly_date >= @p2 AND AS1.assembly_date < @p3 ORDER BY AS1.assembly_date",
                                      manProcId, CInt(type), assemblyDate.Date, assemblyDate.Date.AddDays(1))
            Return result
        End Function

    End Class

End Namespace
