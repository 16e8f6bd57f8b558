using System;
using System.Collections.Generic;
using System.Linq;
using Newtonsoft.Json;
using Newtonsoft.Json.Linq;
using OBVEVO.Domain.BackgroundTasks;
using OBVEVO.Domain.BackgroundTasks.Operation;
using OBVEVO.Domain.BackgroundTasks.Tabs;
using OBVEVO.Domain.CreditorMeetings;
using OBVEVO.Domain.FA;
using OBVEVO.Domain.PacketRequest.Settings;
using OBVEVO.Domain.PersonalProperty.PropertyItemsSerialization;
using OBVEVO.Domain.Procedures;
using Xunit;

namespace OBVEVO.Domain.Tests
{
    public class DomainModelTests
    {
        // The creditors' meeting is stored as JSON in the assembly row (032 AssemblyAdapter reads
        // it with JsonConvert and writes it back); old rows hold the members as a bare array.
        [Fact]
        public void StoredMeetingJsonReadsOldFormsAndWritesThemBack()
        {
            var json = "{\"датаСобрания\":\"2024/03/05 14:07\",\"участники\":[{\"наименованиеУчастника\":\"ООО Ромашка\"}],"
                + "\"уведомления\":{},\"вопросы\":{\"основныеВопросы\":[]}}";

            var meeting = JsonConvert.DeserializeObject<Meeting>(json);

            Assert.Equal(new DateTime(2024, 3, 5, 14, 7, 0), meeting.MeetingDate);
            Assert.False(meeting.Members.HasCreditors);
            Assert.Equal("ООО Ромашка", meeting.Members.CommCreditorsWithoutVote.Single().FullName);
            Assert.NotNull(meeting.NotifyMembers);

            var back = JObject.Parse(JsonConvert.SerializeObject(meeting));
            Assert.Equal("2024/03/05 14:07", (string)back["датаСобрания"]);
            Assert.Equal("ООО Ромашка", (string)back["участники"][0]["наименованиеУчастника"]);
            Assert.Equal("[]", back["уведомления"].ToString(Formatting.None));
        }

        // A meeting whose notified members hold only the court keeps the court when stored.
        [Fact]
        public void NotifiedCourtAloneSurvivesJson()
        {
            var court = Guid.NewGuid();
            var meeting = new Meeting { NotifyMembers = new OBVEVO.Domain.CreditorMeetings.Member.SortedNotifyMembers
                { Court = new OBVEVO.Domain.CreditorMeetings.Member.ShortNotifyMember { Id = court, IsChecked = true } } };

            var back = JsonConvert.DeserializeObject<Meeting>(JsonConvert.SerializeObject(meeting));

            Assert.Equal(court, back.NotifyMembers.Court.Id);
        }

        // A vote's candidates are stored with the meeting; only an empty candidate map is written
        // as the empty default.
        [Fact]
        public void VoteCandidatesSurviveJson()
        {
            var question = Guid.NewGuid();
            var vote = new OBVEVO.Domain.CreditorMeetings.Agenda.DefaultVote
            {
                Candidates = new Dictionary<Guid, OBVEVO.Domain.CreditorMeetings.Agenda.CreditorCandidate[]>
                {
                    [question] = new[] { new OBVEVO.Domain.CreditorMeetings.Agenda.CreditorCandidate { CandidateName = "Петров П. П.", VoteCount = "120" } },
                },
            };

            var back = JsonConvert.DeserializeObject<OBVEVO.Domain.CreditorMeetings.Agenda.DefaultVote>(JsonConvert.SerializeObject(vote));

            Assert.Equal("Петров П. П.", back.Candidates[question].Single().CandidateName);
            Assert.Equal("[]", JObject.Parse(JsonConvert.SerializeObject(new OBVEVO.Domain.CreditorMeetings.Agenda.DefaultVote
            { Candidates = new Dictionary<Guid, OBVEVO.Domain.CreditorMeetings.Agenda.CreditorCandidate[]>() }))["кандидаты"].ToString(Formatting.None));
        }

        // Financial-analysis conclusions: the analysis fills what the report lacks without asking,
        // asks before it overrides a value, and the result is stored as JSON.
        [Fact]
        public void FinancialAnalysisResultsMergeIntoReportAndSurviveJson()
        {
            var report = new Результаты();
            report.Указать_по_умолчанию_для_процедуры(Тип_процедуры.РД);
            var analysis = new Результаты { источник = Источник.Средства_должника };

            Assert.Equal(Результаты.после_анализа.сохранить_без_подтверждения, Результаты.Что_после_анализа(analysis, report));
            Assert.Equal(Источник.Средства_должника, report.источник);
            Assert.Equal(Результаты.после_анализа.не_сохранять, Результаты.Что_после_анализа(analysis, report));

            analysis.средств = Средств.Недостаточно;
            Assert.Equal(Результаты.после_анализа.сохранить_после_подтверждения, Результаты.Что_после_анализа(analysis, report));

            var stored = Результаты.FromJSON(report.ToJSON());
            Assert.Equal(Средств.Недостаточно, stored.средств);
            Assert.Equal(Тип_процедуры.РИ, stored.перейти_к);
            Assert.True(stored.Valid());
            Assert.Throws<Exception>(() => Результаты.Следующая_процедура(Тип_процедуры.Неопределено));
        }

        // Procedure types are stored as Guids in the database and told apart for individuals.
        [Fact]
        public void ProcedureTypeGuidRoundTripAndDebtorKind()
        {
            foreach (ProcedureType type in Enum.GetValues(typeof(ProcedureType)))
                if (type != ProcedureType.Неизвестно)
                    Assert.Equal(type, ProcedureTypeExtension.GetProcedureTypeByGuid(type.GetGuid()));

            Assert.Equal(ProcedureType.Неизвестно, ProcedureTypeExtension.GetProcedureTypeByGuid(Guid.NewGuid()));
            Assert.True(ProcedureType.Реструктуризация_Долгов.IsForPhysical());
            Assert.True(ProcedureType.Конкурсное_Производство.IsForJuradical());
            Assert.False(ProcedureType.Неизвестно.IsForJuradical());
        }

        // The background-task list shows the progress of report generation from the task's JSON.
        [Fact]
        public void BackgroundReportTaskProgressCountsFinishedProcedures()
        {
            var procedures = new Dictionary<Guid, OBVEVO.Domain.BackgroundTasks.Operation.ManagerProcedureInfo>();
            foreach (var status in new[] { GenerationReportStatusType.Completed, GenerationReportStatusType.Error,
                                           GenerationReportStatusType.None, GenerationReportStatusType.None })
                procedures[Guid.NewGuid()] = new OBVEVO.Domain.BackgroundTasks.Operation.ManagerProcedureInfo { GenerationReportStatus = status };
            var json = JsonConvert.SerializeObject(new GenerationReportAU { ManagerProcedures = procedures });

            foreach (var type in new[] { TaskOperationType.GenerationReportAU, TaskOperationType.GenerationReportAUV2 })
            {
                var task = new AllTasksInfo { TaskOperationType = type, TaskOperationJson = json };
                Assert.Equal(50, task.ProgressPercent);
                Assert.True(task.TaskPlannedCompletion > DateTime.Now.AddSeconds(5));
            }
            var mailing = new AllTasksInfo { TaskOperationType = TaskOperationType.SendingReportToCreditorsViaEmail, TaskOperationJson = json };
            Assert.Equal(0, mailing.ProgressPercent);
            Assert.Null(mailing.TaskPlannedCompletion);
        }

        // A debtor's receivable in the estate list: stored JSON (status as a number in a string)
        // turns into the line of the property report.
        [Fact]
        public void DebtorsDebtItemJsonGivesReportLine()
        {
            var json = "{\"accounts_receivable_status\":\"3\",\"cost\":\"1500\",\"name\":\"ООО Вектор\",\"inn\":\"7701234567\","
                + "\"description\":\"скрыто\",\"show_description\":false}";

            var item = JsonConvert.DeserializeObject<DebtorsDebtItem>(json);

            Assert.Equal(AccountsReceivableStatuses.Sold, item.AccountsReceivableStatus);
            Assert.Equal("Дебиторская задолженность в размере 1500 руб., дебитор: ООО Вектор, ИНН: 7701234567", item.GetReportString());
            Assert.Equal("3", (string)JObject.Parse(JsonConvert.SerializeObject(item))["accounts_receivable_status"]);
        }

        // Spouse and union packet settings come from the page's JSON; the attachment code reads
        // them through the base settings type and must see what the user chose.
        [Fact]
        public void PacketSettingsFromJsonReadTheSameThroughBaseType()
        {
            var json = "{\"isAttachSpousesPassportData\":true,\"isAttachMarrigeDivorceCertificate\":false,"
                + "\"isAttachChildPassportData\":true,\"isAttachChildCertificate\":false}";

            foreach (PacketRequestSettings settings in new PacketRequestSettings[] {
                JsonConvert.DeserializeObject<DebtorSpouseRequestSettings>(json), JsonConvert.DeserializeObject<UnionPacketRequestSettings>(json) })
            {
                Assert.True(settings.IsAttachSpousesPassportData);
                Assert.False(settings.IsAttachMarrigeDivorceCertificate);
            }
            var union = (PacketRequestSettings)JsonConvert.DeserializeObject<UnionPacketRequestSettings>(json);
            Assert.True(union.IsAttachChildPassportData);
            Assert.False(union.IsAttachChildCertificate);
        }
    }
}
