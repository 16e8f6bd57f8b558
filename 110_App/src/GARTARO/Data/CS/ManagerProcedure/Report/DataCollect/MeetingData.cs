/*
 * Collects the four meeting lists of a procedure report into one Собрания object. Collect picks
 * the stage for the first list from the bulletin and then runs GetCreditorMeeting once per stage.
 * Each run loads that stage's meetings, skips those after the report date, and turns each
 * remaining meeting into a Собрание with formatted dates, an initiator phrase in the genitive case
 * and agenda questions. GetGeneralQuestions and GetAdditionalQuestions read the agenda from the
 * meeting row's A. Within one run, the manager name and title found for the first manager
 * initiator are reused for later meetings.
 */
using GARTARO.Data.CS.ManagerProcedure.Report.Models;
using Analysis.Dialogs;
using App.Data4;
using AppointmentSync;
using CreditorRegistry;
using DataAccess;
using DataSync;
using Newtonsoft.Json;
using PersonalPropertyReports;
using OBVEVO.Domain.CreditorMeetings.Initiator;
using OBVEVO.Domain.Declension;
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using OwnershipType2 = App.Data4.RecordHelper.OwnershipType2;

namespace GARTARO.Data.CS.ManagerProcedure.Report.DataCollect
{
    internal class MeetingData
    {
        /// <summary>
        /// This is the decision text for any question whose vote result is not copied from its
        /// agenda item.
        /// </summary>
        private const string _NOVOTE = "По данному вопросу голосование не проводилось";

        /// <summary>
        /// The four lists come from four separate repository loads. Only the first uses the stage
        /// from the bulletin; the others are fixed at Stage2, Stage3 and Stage4.
        /// </summary>
        public static Собрания Collect(ManagerProcedureDataSet.ManagerProcedureRow manProcRow, DebtorTable.DebtorRow debtorRow, DateTime? dateReport = null)
        {
            ProcedureStage assemblyType;
            // Any exception from GetBulletinType, not only a missing bulletin, falls back to
            // Stage0.
            try
            {
                assemblyType = BulletinRepository.GetBulletinType(manProcRow.IdentifierValue9);
            }
            catch
            {
                assemblyType = ProcedureStage.Stage0;//основное собрание
            }
            return new Собрания
            {
                Собрания_кредиторов = GetCreditorMeeting(manProcRow, debtorRow, assemblyType, dateReport).ToArray(),
                Собрания_комитета = GetCreditorMeeting(manProcRow, debtorRow, ProcedureStage.Stage2, dateReport).ToArray(),
                Собрания_работников = GetCreditorMeeting(manProcRow, debtorRow, ProcedureStage.Stage3, dateReport).ToArray(),
                Собрания_участников_строительства = GetCreditorMeeting(manProcRow, debtorRow, ProcedureStage.Stage4, dateReport).ToArray()
            };
        }

        /// <summary>
        /// Keeps only rows with b or h set, ordered by B. The debtor name is the genitive declined
        /// full name for procedure types E, e and F, and debtorRow.B otherwise. When av() is true,
        /// the procedure type is looked up with an empty Guid.
        /// </summary>
        private static List<Собрание> GetCreditorMeeting(ManagerProcedureDataSet.ManagerProcedureRow manProcRow, DebtorTable.DebtorRow debtorRow, ProcedureStage assemblyType, DateTime? dateReport = null)
        {
            var enCreditorMeeting = BulletinRepository.FetchByTypeWithLog(manProcRow.IdentifierValue4, assemblyType).A.AsEnumerable();
            var creditorMeetingList = enCreditorMeeting.Where(row => row.b || row.h).OrderBy(row => row.B);
            var meetingsList = new List<Собрание>();
            string debtorType = debtorRow.B;
            Guid manProcType = Guid.Empty;
            if (!manProcRow.av())
            {
                manProcType = manProcRow.a;
            }

            OwnershipType2 procedureType = RecordHelper.FindAssetType(manProcType, null);

            string managerType = string.Empty;
            string nameOfDebtor = string.Empty;
            //получаем данные о должнике: имя 
            if (procedureType == OwnershipType2.E || procedureType == OwnershipType2.e || procedureType == OwnershipType2.F)
            {
                //получаем падеж каждого слова с ФИО 
                var declensionFIOInfo = FioDeclensionFormatter.DeclineFioInfo(debtorRow, null, null);
                nameOfDebtor = DeclensionExtensions.DeclineFullName(declensionFIOInfo, Padezh.Genitive);
            }
            else
                nameOfDebtor = debtorType;

            // managerNameRP and managerType live outside the loop. They are filled at the first
            // manager initiator and reused for every later meeting in this call.
            string managerNameRP = string.Empty;

            foreach (var record in creditorMeetingList)
            {
                var cmData = new ItemStatusHelper(record.A);

                // Only the calendar date of K() is compared, so a meeting held later on the report
                // day itself is still included.
                if (dateReport.HasValue)
                {
                    if (cmData.K().Date > dateReport.Value.Date)
                    {
                        continue;
                    }
                }

                string efrsb1 = string.Empty;
                // Publication dates arrive as strings. Each one is parsed and rewritten as
                // dd.MM.yyyy, and stays empty when absent.
                if (cmData.h() != null)
                {
                    var dateEfrsb1 = DateTime.Parse(cmData.h());
                    efrsb1 = dateEfrsb1.ToString("dd.MM.yyyy", CultureInfo.InvariantCulture);
                }

                string efrsb2 = string.Empty;
                if (cmData.H() != null)
                {
                    var dateEfrsb2 = DateTime.Parse(cmData.H());
                    efrsb2 = dateEfrsb2.ToString("dd.MM.yyyy", CultureInfo.InvariantCulture);
                }

                string numAndDateProtocol = string.Empty;
                var date = cmData.K();
                // Round-tripping through ToShortDateString drops the time of K(), which leaves the
                // protocol date in the same dd.MM.yyyy form as the publication dates.
                var dateProtocol = DateTime.Parse(date.ToShortDateString());
                numAndDateProtocol = dateProtocol.ToString("dd.MM.yyyy", CultureInfo.InvariantCulture);

                string FListIcreditor = string.Empty;

                // F() holds a JSON array of initiators. When it is missing, empty or deserializes
                // to nothing, the phrase stays empty. Otherwise each initiator becomes a genitive
                // phrase, and the phrases are joined with commas after the fixed prefix.
                if (!string.IsNullOrEmpty(cmData.F()))
                {
                    var listIniciator = JsonConvert.DeserializeObject<MeetingInitiator[]>(cmData.F());
                    if (listIniciator != null)
                        if (listIniciator.Length > 0)
                            FListIcreditor = "Собрание созвано по инициативе " + string.Join(", ", listIniciator.Select(t =>
                            {
                                switch (t.InitiatorType)
                                {
                                    //управляющий
                                    case InitiatorType.Manager:
                                        // The first manager returned by DebtorRepository2.B for
                                        // manProcRow.A is declined once. If there is none, the
                                        // name part stays empty and the lookup is tried again at
                                        // the next manager initiator.
                                        if (string.IsNullOrEmpty(managerNameRP))
                                        {
                                            var manager =
                                                DebtorRepository2.B(manProcRow.A).Managers.
                                                    FirstOrDefault();

                                            if (manager != null)
                                            {
                                                var managerFio = FioDeclension.Decline(manager);
                                                managerNameRP = DeclensionExtensions.DeclineFullName(managerFio, Padezh.Genitive);
                                            }
                                        }

                                        // The title depends only on the procedure type. A type not
                                        // listed leaves it empty, and string.Join then puts a
                                        // leading space before the debtor name.
                                        if (string.IsNullOrEmpty(managerType))
                                        {
                                            switch (procedureType)
                                            {
                                                case OwnershipType2.Secondary:
                                                case OwnershipType2.b:
                                                case OwnershipType2.Primary:
                                                case OwnershipType2.d:
                                                    managerType = "конкурсного управляющего";
                                                    break;

                                                case OwnershipType2.E:
                                                    managerType = "финансового управляющего";
                                                    break;

                                                case OwnershipType2.e:
                                                    managerType = "финансового управляющего";
                                                    break;

                                                case OwnershipType2.F:
                                                    managerType = "финансового управляющего";
                                                    break;

                                                case OwnershipType2.A:
                                                case OwnershipType2.C:
                                                    managerType = "временного управляющего";
                                                    break;

                                                case OwnershipType2.B:
                                                case OwnershipType2.D:
                                                    managerType = "внешнего управляющего";
                                                    break;
                                            }
                                        }
                                        return string.Join(" ", new[] { managerType, nameOfDebtor, managerNameRP });

                                    case InitiatorType.CommCreditors:
                                        return "комитета кредиторов";

                                    case InitiatorType.CreditorPerson:
                                        // A null Sex is read as false, so the flag passed in that
                                        // case is true.
                                        return TitleDeclensionFormatter.A(t.LastName, t.FirstName, t.MiddleName, Padezh.Genitive, !t.Sex.GetValueOrDefault(), null);

                                    case InitiatorType.CreditorCompany:
                                        if (!string.IsNullOrEmpty(t.ShortName))
                                            return t.ShortName;
                                        else
                                            return t.FullName;
                                }
                                // An unlisted initiator type gives null, which string.Join writes
                                // as an empty string between the commas.
                                return null;
                            }));
                }

                // The full form, with protocol, participant counts, vote count, claim total and
                // first-meeting flag, is built only for procedure types E or C at Stage0 or
                // Stage1; continue then skips the short form below. Stage1 can reach this point
                // only through the bulletin stage passed from Collect.
                if (procedureType == OwnershipType2.E || procedureType == OwnershipType2.C)
                {
                    //если тип собрания "Основное" или "Совместно комитетом и кредиторами" 
                    if (assemblyType == ProcedureStage.Stage0 || assemblyType == ProcedureStage.Stage1)
                    {
                        var fullMeetingResult = new Собрание()
                        {
                            Заочная = cmData.P(),
                            ИмяДолжника = nameOfDebtor,
                            Дата = cmData.K().Date.ToShortDateString(),
                            ЕФРСБ_Публикация = efrsb1,
                            ЕФРСБ_Решение = efrsb2,
                            ЕФРСБ_НомерСообщения = cmData.j(),
                            ЕФРСБ_НомерСообщенияРезультат = cmData.g(),
                            Дата_номер_протокола = numAndDateProtocol,
                            Количество_участников = cmData.A(manProcRow.IdentifierValue4, manProcRow.A, manProcRow.a, manProcRow.B),
                            Количество_участников_голос = cmData.S().ToString(),
                            Сумма_требований = cmData.B(manProcRow.IdentifierValue4).ToString(),
                            Не_состоялось = record.h,
                            Первое_собрание = record.L,
                            Основные_вопросы = GetGeneralQuestions(record).ToArray(),
                            Дополнительные_вопросы = GetAdditionalQuestions(record).ToArray(),
                            Cозвано_по_инициативе = FListIcreditor,
                            Повторное_собрание = cmData.e(),
                        };
                        
                        meetingsList.Add(fullMeetingResult);
                        continue;
                    }
                }

                // The short form carries the same dates, ЕФРСБ numbers, questions and initiator
                // phrase, but no protocol, counts or sums.
                var meetingResult = new Собрание()
                {
                    Заочная = cmData.P(),
                    ИмяДолжника = nameOfDebtor,
                    Дата = cmData.K().Date.ToShortDateString(),
                    ЕФРСБ_Публикация = efrsb1,
                    ЕФРСБ_Решение = efrsb2,
                    ЕФРСБ_НомерСообщения = cmData.j(),
                    ЕФРСБ_НомерСообщенияРезультат = cmData.g(),
                    Не_состоялось = record.h,
                    Основные_вопросы = GetGeneralQuestions(record).ToArray(),
                    Дополнительные_вопросы = GetAdditionalQuestions(record).ToArray(),
                    Cозвано_по_инициативе = FListIcreditor,
                    Повторное_собрание = cmData.e(),
                };
                //новые поля в шаблонах 
                if (assemblyType == ProcedureStage.Stage3)
                {
                    // For Stage3 the three newspaper fields are set, each as an empty string when
                    // its source is null. J() is parsed and shown as a short date.
                    meetingResult.Номер_газеты = cmData.akqs() == null ? string.Empty : cmData.akqs();
                    meetingResult.Номер_объявления = cmData.i() == null ? string.Empty : cmData.i();
                    meetingResult.Дата_публикации_объявления = cmData.J() == null ? string.Empty : Convert.ToDateTime(cmData.J()).ToShortDateString();
                }

                meetingsList.Add(meetingResult);
            }
            return meetingsList;
        }

        /// <summary>
        /// Each agenda item from u() becomes a numbered line, such as "3. " followed by the title.
        /// The item's decision replaces the default only when вопросБезГолосования is false and
        /// вопросБезГолосованияУстановлен equals exactly "свойстваВопроса".
        /// </summary>
        private static List<Вопрос_собрания> GetGeneralQuestions(t.CreditorMeetingRow creditorMeeting)
        {
            var result = new List<Вопрос_собрания>();
            // Each call builds a fresh ItemStatusHelper from the row's A, separate from the one in
            // GetCreditorMeeting.
            ItemStatusHelper cmData = new ItemStatusHelper(creditorMeeting.A);
            if (cmData.u().Count > 0)
            {
                foreach (var agendaItem in cmData.u())
                {
                    var question = new Вопрос_собрания
                    {
                        Формулировка = agendaItem.номерВсписке + ". " + agendaItem.названиеВопроса,
                        Решение = _NOVOTE,
                    };
                    if (!agendaItem.вопросБезГолосования && agendaItem.вопросБезГолосованияУстановлен == "свойстваВопроса")
                        question.Решение = agendaItem.принятоеРешение;
                    result.Add(question);

                }
            }
            return result;
        }

        /// <summary>
        /// Unlike the general list, only items with включенВповестку set are taken. The decision is
        /// used whenever вопросБезГолосования is false, without checking
        /// вопросБезГолосованияУстановлен.
        /// </summary>
        private static List<Вопрос_собрания> GetAdditionalQuestions(t.CreditorMeetingRow creditorMeeting)
        {
            var result = new List<Вопрос_собрания>();

            var cmData = new ItemStatusHelper(creditorMeeting.A);

            if (cmData.V().Count > 0)
            {
                foreach (var agendaItem in cmData.V().Where(вопрос => вопрос.включенВповестку))
                {
                    var question = new Вопрос_собрания
                    {
                        Формулировка = agendaItem.номерВсписке + ". " + agendaItem.названиеВопроса,
                        Решение = _NOVOTE,
                    };

                    if (!agendaItem.вопросБезГолосования)
                        question.Решение = agendaItem.принятоеРешение;

                    result.Add(question);
                }
            }
            return result;
        }
    }
}
