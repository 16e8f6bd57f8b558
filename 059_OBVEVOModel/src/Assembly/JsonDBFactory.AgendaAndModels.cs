/*
 * Turns business-object data sets (procedures, assemblies, managers, buildings, workers, contacts,
 * claims) into JSON strings and member models for creditor-meeting agendas and participant lists.
 * The public Get methods query a BO class, shape the rows into domain objects and serialize them
 * with Newtonsoft.Json; the two agenda methods pass JsonDateSettings. The private Construct
 * helpers map a contact, claim or representative row to a model. Most of them share
 * ConstructMemberAddressFromContact and one name rule. The reception-time getter and setter share
 * the invariant "HH:mm" format, so a time saved by one reads back unchanged through the other.
 */
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using System.Text;
using System.Text.RegularExpressions;
using log4net;
using Newtonsoft.Json;
using OBVEVO.Common;
using OBVEVO.Common.CS.DataMap;
using OBVEVO.Data;
using OBVEVO.Data.BO;
using OBVEVO.Domain.CreditorMeetings;
using OBVEVO.Domain.CreditorMeetings.Agenda;
using OBVEVO.Domain.CreditorMeetings.Claim;
using OBVEVO.Domain.CreditorMeetings.Member;
using static OBVEVO.Data.AssemblyDS;
using static OBVEVO.Data.ContactDS;
using static OBVEVO.Data.CreditorRegistryDS;
using NotifyMember = OBVEVO.Domain.CreditorMeetings.Member.NotifyMember;
using MemberAddress = OBVEVO.Domain.CreditorMeetings.Member.MemberAddress;

namespace OBVEVO.Model.Assembly {

    /// <summary>
    /// Провайдер данных для Json контроллера
    /// </summary>
    public static partial class JsonDBFactory {

        #region Logger

        /// <summary>
        /// Every method here except ConstructMemberAddressFromContact writes its start and finish
        /// messages to the shared OptimizationLog logger, at Warn level.
        /// </summary>
        private static readonly ILog TypeLogger = LogManager.GetLogger(typeof(JsonDBFactory));
        private static readonly ILog log = OptimizationLog.Log;

        #endregion

        /// <summary>
        /// Dates come out as "yyyy/MM/dd H:mm" in the invariant culture, so 5 March 2021 14:07
        /// becomes "2021/03/05 14:07", with no leading zero on the hour. The field is public and
        /// not readonly, so assigning or changing it alters the output of every call that passes
        /// it.
        /// </summary>
        public static JsonSerializerSettings JsonDateSettings = new JsonSerializerSettings
        {
            DateFormatString = "yyyy/MM/dd H:mm",
            Culture = CultureInfo.InvariantCulture
        };

        #region Methods


        /// <summary>
        /// Maps each of the manager's procedures to its agenda, keyed by manproc_id. A procedure
        /// with no assemblies of the requested type is left out, so a manager with none yields
        /// "{}". IsCurrent is true only for the entry whose id equals manprocID.
        /// </summary>
        public static string GetProceduresAgenda(Guid managerID, AssemblyType assemblyType, Guid manprocID)
        {
            log.WarnFormat("JsonDBFactory начали выполнение GetProceduresAgenda");

            IDictionary<Guid, ProcedureAgenda> result = new Dictionary<Guid, ProcedureAgenda>();

            //получаем все собрания по какому-то типу                         
            Dictionary<Guid, List<AssemblyRow>> assDict = null;
            // Any failure while loading or grouping is rethrown as BOException, with the original
            // as the inner exception.
            try {
                ManagerProcedureDS manPrDs = ManagerProcedureBO.GetByManagerId(managerID, true);
                // All assemblies of the type are loaded once and grouped by procedure, so each
                // procedure below costs a dictionary lookup, not a query. Rows with manprocID A,
                // A, B give {A: 2 rows, B: 1 row}.
                assDict = AssemblyBO.GetAllByTypeForAgenda(assemblyType).Assembly.GroupBy(p => p.manprocID).ToDictionary(x => x.Key, x => x.ToList());

                foreach (ManagerProcedureDS.ManagerProcedureRow manRow in manPrDs.ManagerProcedure)
                {
                    List<AssemblyRow> assRows = null;
                    // TryGetValue leaves assRows null when the procedure has no group, which the
                    // next check handles.
                    assDict.TryGetValue(manRow.manproc_id, out assRows);
                    if (assRows != null && assRows.Count > 0)
                    {
                        MeetingAgenda[] agendaItems = assRows.Select(x => new MeetingAgenda(x)).ToArray();
                        // Dictionary.Add throws if the same manproc_id comes up twice in manPrDs;
                        // that exception is wrapped like any other.
                        result.Add(manRow.manproc_id, new ProcedureAgenda
                        {
                            ProcedureName = $"{manRow.d_name}, {manRow.p_shortname}",
                            IsCurrent = manprocID == manRow.manproc_id,
                            IsClosed = manRow.closed,
                            MeetingAgenda = agendaItems
                        });
                    }
                }
            } catch (Exception ex) {
                throw new BOException("Ошибка при формировании повестки всех собраний", ex);
            }
            log.WarnFormat("JsonDBFactory закончили выполнение GetProceduresAgenda");
            log.WarnFormat("AssemblyController закончили выполнение GetProceduresAgenda");
            log.WarnFormat("{0}AssemblyContentView закончили выполнение IAssembly.GetProceduresAgenda");
            // Serialization runs outside the try block, so an error here reaches the caller
            // unwrapped.
            return JsonConvert.SerializeObject(result, JsonDateSettings);
        }

        /// <summary>
        /// Собрания процедуры.
        /// </summary>
        /// <param name="manProcID"></param>
        /// <returns></returns>
        public static string GetProcedureAgendaFull(Guid manProcID)
        {
            log.WarnFormat("JsonDBFactoryНачали выполнение GetProcedureAgendaFull");
            try {
                #region ConstuctAssemblyModel

                // Keyed by assembly_id. ToDictionary throws on a repeated id, and the catch below
                // wraps that. AuctionHouseId is always null here, and ManagerName joins the city
                // abbreviation and short name with one space.
                Dictionary<Guid, Meeting> result = AssemblyBO.GetAssembliesByManProcID(manProcID).Assembly.ToDictionary(y => y.assembly_id,
                        y => new Meeting {
                            Date = y.assembly_date,
                            Type = y.type,
                            ManagerName = y.ManagerCityAbbr + " " + y.ManagerShortName,
                            City = y.city,
                            AuctionHouseId = new int?(),
                            AuctionAddress = y.d_address,
                            PostIndex = y.post_index,
                            Base = y.Isbase_voteNull()
                                ? y.Isbase_reestr_voteNull() ||
                                  string.IsNullOrEmpty(y.base_reestr_vote)
                                    ? "-"
                                    : y.base_reestr_vote
                                : y.base_vote
                        });
                log.WarnFormat("JsonDBFactory Закончили выполнение GetProcedureAgendaFull");
                log.WarnFormat("AssemblyController Закончили выполнение GetProcedureAgendaFull");
                log.WarnFormat("AssemblyContentView Закончили выполнение IAssembly.GetProcedureAgendaFull");
                #endregion
                // Unlike GetProceduresAgenda, serialization is inside the try, so its failures are
                // also wrapped in BOException.
                return JsonConvert.SerializeObject(result, JsonDateSettings);
            } catch (Exception ex) {
                throw new BOException("Ошибка при формировании списка собраний для процедуры", ex);
            }
        }

        /// <summary>
        /// Возвращает значения времени начала и конца регистраций гостей
        /// </summary>
        /// <param name="managerId"></param>
        /// <returns></returns>
        public static string GetDefaultReceptionTimeJson(Guid managerId)
        {
            log.WarnFormat("JsonDBFactory начали выполнение GetDefaultReceptionTimeJson");
            string timeBegin = "10:00";
            string timeEnd = "18:00";
            ManagerDS manData = ManagerBO.GetById(managerId);
            if (manData.Manager.Count > 0)
            {
                ManagerDS.ManagerRow manRow = manData.Manager[0];
                if (!manRow.Isreception_time_beginNull())
                {
                    // Formatted with the invariant culture and the
                    // "HH:mm" pattern that SetDefaultReceptionTime parses.
                    timeBegin = manRow.reception_time_begin.ToString("HH:mm", CultureInfo.InvariantCulture);
                }
                if (!manRow.Isreception_time_endNull())
                {
                    // Uses the same pattern as the begin time. Only the time of day is read, so
                    // the date part of the stored value has no effect.
                    timeEnd = manRow.reception_time_end.ToString("HH:mm", CultureInfo.InvariantCulture);
                }
            }
            IntervalTime result = new IntervalTime();
            result.Begin = timeBegin;
            result.End = timeEnd;
            log.WarnFormat("JsonDBFactory закончили выполнение GetDefaultReceptionTimeJson");
            log.WarnFormat("AssemblyController закончили выполнение GetDefaultReceptionTimeJson");
            // Uses default serializer settings, not JsonDateSettings; Begin and End are already
            // strings.
            return JsonConvert.SerializeObject(result);
        }

        /// <summary>
        /// Counts the debtor's workers flagged as assembly members. The count is returned as a
        /// plain decimal string, such as "3".
        /// </summary>
        public static string GetCountWorker(Guid deptor_id, Guid manproc_id)
        {
            log.WarnFormat("JsonDBFactory начали выполнение GetCountWorker");
            int counWorker = WorkerBO.GetByDeptorIdAndIsMemberAssembly(deptor_id).Worker.Count;
            log.WarnFormat("JsonDBFactory закончили выполнение GetCountWorker");
            log.WarnFormat("AssemblyController закончили выполнение GetCountWorker");
            return counWorker.ToString();
        }

        /// <summary>
        /// Does nothing when no manager row is found. Each string must match "HH:mm" exactly;
        /// "9:00" or "09:00:00" throws FormatException, and a null string throws
        /// ArgumentNullException.
        /// </summary>
        public static void SetDefaultReceptionTime(Guid managerId, string timeBegin, string timeEnd)
        {
            log.WarnFormat("JsonDBFactory начали выполнение SetDefaultReceptionTime");
            ManagerDS manData = ManagerBO.GetById(managerId);
            if (manData.Manager.Count > 0)
            {
                ManagerDS.ManagerRow manRow = manData.Manager[0];
                // Both values are parsed before Update. A bad end time therefore throws before
                // anything is saved, leaving the stored begin time unchanged. With a time-only
                // pattern, ParseExact takes the current date for the date part.
                manRow.reception_time_begin = DateTime.ParseExact(timeBegin, "HH:mm", CultureInfo.InvariantCulture);
                manRow.reception_time_end = DateTime.ParseExact(timeEnd, "HH:mm", CultureInfo.InvariantCulture);
                // Persists the edited data set; the row changes above exist only in memory until
                // this call.
                ManagerBO.Update(manData);
            }
            log.WarnFormat("JsonDBFactory закончли выполнение SetDefaultReceptionTime");
            log.WarnFormat("AssemblyController закончили выполнение SetDefaultReceptionTime");
        }
        /// <summary>
        /// Each building row becomes one Building with its id, name and full address, so a
        /// procedure without buildings serializes to "[]".
        /// </summary>
        public static string GetBuildersObject(Guid manproc_id)
        {
            log.WarnFormat("JsonDBFactory начали выполнение GetBuildersObject");
            BuildingDS buildingDs = BuildingBO.GetByManProc(manproc_id);
            List<Domain.CreditorMeetings.Building> builders = new List<Domain.CreditorMeetings.Building>();
            foreach (BuildingDS.BuildingRow br in buildingDs.Building)
            {
                builders.Add(new Domain.CreditorMeetings.Building
                {
                    Id = br.building_id,
                    Name = br.name,
                    Address = br.fulladdress
                });
            }
            log.WarnFormat("JsonDBFactory закончили выполнение GetBuildersObject");
           return JsonConvert.SerializeObject(builders);
        }

        public static string GetCountBuildersCreditors(Guid manproc_id, Guid building_id, DateTime assemblyDate)
        {
            log.WarnFormat("JsonDBFactory начали выполнение GetCountBuildersCreditors");
            // The count depends only on the building and the assembly date.
            int result = CreditorRegistryBO.GetCountCreditorBuilding(building_id, assemblyDate);
            log.WarnFormat("JsonDBFactory закончили выполнение GetCountBuildersCreditors");
            log.WarnFormat("AssemblyController закончили выполнение GetCountBuildersCreditors");
            return result.ToString();
        }
        #region Booklet

        #region GetAssemblyParamsForBooklet
        /// <summary>
        /// Исключим формирование документов
        /// </summary>
        /// <returns></returns>
        private static IList<Guid> GetExcludedAssemblyDocumentIds()
        {
            log.WarnFormat("JsonDBFactory начали выполнение GetExcludedAssemblyDocumentId");
            var result = new List<Guid>
            {
                Util.ConvertLongToGuid(423L)
                ,Util.ConvertLongToGuid(428L)
                ,Util.ConvertLongToGuid(478L)
                ,Util.ConvertLongToGuid(479L)
                ,Util.ConvertLongToGuid(431L)
                ,Util.ConvertLongToGuid(432L)
                ,Util.ConvertLongToGuid(425L)
                ,Util.ConvertLongToGuid(10444L)
                ,Util.ConvertLongToGuid(477L)
                ,Util.ConvertLongToGuid(10581L)
                ,Util.ConvertLongToGuid(10443L)
                ,Util.ConvertLongToGuid(464L)
                ,Util.ConvertLongToGuid(427L)
                ,Util.ConvertLongToGuid(465L)
                ,Util.ConvertLongToGuid(457L)
                ,Util.ConvertLongToGuid(458L)
                ,Util.ConvertLongToGuid(459L)
                ,Util.ConvertLongToGuid(460L)
                ,Util.ConvertLongToGuid(10509L)
                ,Util.ConvertLongToGuid(10510L)
                ,Util.ConvertLongToGuid(10511L)
                ,Util.ConvertLongToGuid(470L)
                ,Util.ConvertLongToGuid(10541L)
                ,Util.ConvertLongToGuid(10542L)
                ,Util.ConvertLongToGuid(10543L)
                ,Util.ConvertLongToGuid(471L)
                ,Util.ConvertLongToGuid(10524L)
                ,Util.ConvertLongToGuid(10526L)
                ,Util.ConvertLongToGuid(10528L)
                ,Util.ConvertLongToGuid(10530L)
                ,Util.ConvertLongToGuid(10532L)
                ,Util.ConvertLongToGuid(10534L)
            };
            log.WarnFormat("JsonDBFactory закончили выполнение GetExcludedAssemblyDocumentId");
            return result;
        }

        #endregion

        #region GetExcludedBuilderAssemblyDocumentID
        /// <summary>
        /// Исключим формирование документов для собраний участников строительства
        /// </summary>
        /// <returns></returns>
        private static IList<Guid> GetExcludedBuilderAssemblyDocumentIds()
        {
            log.WarnFormat("JsonDBFactory начали выполнение GetExcludedBuilderAssemblyDocumentId");
            var result = new List<Guid>
            {
                Util.ConvertLongToGuid(476L)
                ,Util.ConvertLongToGuid(475L)
                ,Util.ConvertLongToGuid(10578L)
                ,Util.ConvertLongToGuid(412L)
                ,Util.ConvertLongToGuid(413L)
                ,Util.ConvertLongToGuid(414L)
                ,Util.ConvertLongToGuid(415L)
                ,Util.ConvertLongToGuid(416L)
            };
            log.WarnFormat("JsonDBFactory закончили выполнение GetExcludedBuilderAssemblyDocumentId");
            return result;
        }

        #endregion

        #region ConstructModels

        /// <summary>
        /// Unlike the other contact builders, the full name comes straight from ContactFullName,
        /// not from the filtered name parts. The address is always the primary one, never the
        /// postal one.
        /// </summary>
        private static VoteMember ConstructVoteMemberModel(ContactRow member, bool isChecked, bool isRegistered, bool canVote = false)
        {
            log.WarnFormat("JsonDBFactory начали выполнение ConstructMemberModel");
            var address = ConstructMemberAddressFromContact(contact: member, usePostAddress: false);
            // AddressString is filled only after the parts are set, because
            // ConstructMemberAddressFromContact leaves it empty.
            address.AddressString = address.ToString();
            // The short name falls back to the full name when the column is null or empty.
            var shortName = (member.IsshortnameNull() || string.IsNullOrEmpty(member.shortname)) ? member.ContactFullName : member.shortname;
            var result = new VoteMember
            {
                Id = member.contact_id,
                FullName = member.ContactFullName,
                ShortName = shortName,
                Address = address,
                Passport = new MemberPassport()
                {
                    Serial = member.Ispassport_seriesNull() ? "" : member.passport_series,
                    Number = member.Ispassport_numberNull() ? "" : member.passport_number,
                    GivenBy = member.Ispassport_givenNull() ? "" : member.passport_given
                },
                IsChecked = isChecked,
                IsRegistred = isRegistered,
                CanVote = canVote,
                IsPerson = member.inn.Length == 12 || member.type_id == DBCommon.GetGuid(DBCommon.ContactType.Person)
            };
            log.WarnFormat("JsonDBFactory закончили выполнение ConstructVoteMemberModel");
            return result;
        }
        /// <summary>
        /// Модель кредитора с суммами требований
        /// </summary>
        /// <param name="member"></param>
        /// <param name="status"></param>
        /// <param name="canVote"></param>
        /// <param name="claimSum"></param>
        /// <param name="jointClaimId"></param>
        /// <param name="isChecked"></param>
        /// <returns></returns>
        private static CreditorMember ConstructContactModel(ContactRow member, string status, bool canVote, ClaimSum claimSum, Guid[] jointClaimId, bool isChecked = true)
        {
			// Builds a creditor model with claim sums. Every field is taken from the row and the
			// arguments; IsRegistred always starts false.
			log.WarnFormat("JsonDBFactory начали выполнение ConstructContactModel");
            var address = ConstructMemberAddressFromContact(contact: member, usePostAddress: false);
            address.AddressString = address.ToString();
            // The whole string must be letters (Latin or Cyrillic, including ё and Ё), whitespace,
            // dots or hyphens. Any other character, such as a digit, fails the match.
            Regex nameRegEx = new Regex(@"^[a-zA-Zа-яёА-ЯЁ\s\.-]+$");
            #region Полное имя из фамилии, имени и отчества
            // The last name is always kept. The first and middle names are appended only when
            // non-empty and matching the pattern, so "Smith", "John", "J2" gives "Smith John".
            StringBuilder fullName = new StringBuilder(member.lastname);
            if (!string.IsNullOrEmpty(member.firstname) && 
                nameRegEx.IsMatch(member.firstname))
            {
                fullName.Append(" " + member.firstname);
            }
            if (!string.IsNullOrEmpty(member.middlename) && 
                nameRegEx.IsMatch(member.middlename))
            {
                fullName.Append(" " + member.middlename);
            }
            #endregion
            // The short name falls back to the filtered full name built above, not to
            // ContactFullName.
            var shortName = (member.IsshortnameNull() || string.IsNullOrEmpty(member.shortname)) ? fullName.ToString() : member.shortname;
            var result = new CreditorMember
            {
                Id = member.contact_id,
                FullName = fullName.ToString(),
                ShortName = shortName,
                Status = status,
                Address = address,
                Passport = new MemberPassport()
                {
                    Serial = member.Ispassport_seriesNull()
                    ? ""
                    : member.passport_series,
                    Number = member.Ispassport_numberNull()
                    ? ""
                    : member.passport_number,
                    //где выдан
                    GivenBy = member.Ispassport_givenNull()
                    ? ""
                    : member.passport_given
                },
                IsChecked = isChecked,
                IsRegistred = false,
                IsPerson = member.inn.Length == 12 || member.type_id == DBCommon.GetGuid(DBCommon.ContactType.Person),
                CanVote = canVote,
                ClaimSum = new ClaimSum { Deposit = claimSum.Deposit, NotDeposit = claimSum.NotDeposit, NotAllVote = claimSum.NotAllVote },
                JointClaimId = (jointClaimId != null && jointClaimId.Length > 0) ? jointClaimId : null
            };
            log.WarnFormat("JsonDBFactory закончили выполнение ConstructContactModel");
            return result;
        }

        private static ClaimGroup ConstructClaimGroupModel(CreditorClaimRow c, bool canVote, ClaimSum claimSum, Guid[] coCreditorIds)
        {
            // Builds a claim-group model from the claim row. Representative and document start as
            // empty strings, and the sums are copied.
            log.WarnFormat("JsonDBFactory начали выполнение ConstructClaimGroupModel");
            var result = new ClaimGroup
            {
                Id = c.claim_group_id,
                CanVote = canVote,
                IsRegistred = false,
                RepresentativeName = "",
                Document = ""
            };
            result.ClaimSum = new ClaimSum { Deposit = claimSum.Deposit, NotDeposit = claimSum.NotDeposit, NotAllVote = claimSum.NotAllVote };
            // The co-creditor array is stored as passed; unlike JointClaimId, an empty array is
            // not turned into null.
            result.CoCreditorIds = coCreditorIds;
            log.WarnFormat("JsonDBFactory закончили выполнение ConstructClaimGroupModel");
            return result;
        }

        private static CreditorMember ConstructWorkerContactModel(ContactRow contact, string status, bool canVote, Guid[] jointClaimId)
        {
            // Builds a worker model with the same name, address and passport rules as
            // ConstructContactModel. IsChecked is always true, and no ClaimSum is set.
            log.WarnFormat("JsonDBFactory начали выполнение ConstructWorkerContactModel");
            var address = ConstructMemberAddressFromContact(contact: contact, usePostAddress: false);
            address.AddressString = address.ToString();
            Regex nameRegEx = new Regex(@"^[a-zA-Zа-яёА-ЯЁ\s\.-]+$");
            #region Полное имя из фамилии, имени и отчества
            StringBuilder fullName = new StringBuilder(contact.lastname);
            if (!string.IsNullOrEmpty(contact.firstname) &&
                nameRegEx.IsMatch(contact.firstname))
            {
                fullName.Append(" " + contact.firstname);
            }
            if (!string.IsNullOrEmpty(contact.middlename) &&
                nameRegEx.IsMatch(contact.middlename))
            {
                fullName.Append(" " + contact.middlename);
            }
            #endregion
            
            var shortName = (contact.IsshortnameNull() || string.IsNullOrEmpty(contact.shortname)) ? fullName.ToString() : contact.shortname;

            var result = new CreditorMember
            {
                Id = contact.contact_id,
                FullName = fullName.ToString(),
                ShortName = shortName,
                Status = status,
                Address = address,
                Passport = new MemberPassport()
                {
                    Serial = contact.Ispassport_seriesNull()
                    ? ""
                    : contact.passport_series,
                    Number = contact.Ispassport_numberNull()
                    ? ""
                    : contact.passport_number,
                    //где выдан
                    GivenBy = contact.Ispassport_givenNull()
                    ? ""
                    : contact.passport_given
                },
                IsChecked = true,
                IsRegistred = false,
                IsPerson = contact.inn.Length == 12 || contact.type_id == DBCommon.GetGuid(DBCommon.ContactType.Person),
                CanVote = canVote,
                JointClaimId = (jointClaimId != null && jointClaimId.Length > 0) ? jointClaimId : null
            };
            log.WarnFormat("JsonDBFactory закончили выполнение ConstructWorkerContactModel");
            return result;
        }
        #region ConstructNotifyModel

        private static NotifyMember ConstructNotifyModel(ContactRow contact, string status, bool isChecked = true)
        {
            log.WarnFormat("JsonDBFactory начали выполнение ConstructNotifyModel");
            // A null contact gives a null model, so callers must allow for null entries.
            if (contact == null)
            {
                log.WarnFormat("JsonDBFactory закончили выполнение ConstructNotifyModel");
                return null;
            }
            // For anyone other than the debtor, the postal address is used as soon as any of the
            // four postal columns has a value. If only post_index2 is set, the model gets that
            // index with possibly empty region, city and street.
            var isPostAddresses = (!string.IsNullOrEmpty(contact.region2) ||
                                  !string.IsNullOrEmpty(contact.post_index2) ||
                                  !string.IsNullOrEmpty(contact.city2) ||
                                  !string.IsNullOrEmpty(contact.a_address2));
            // Only the exact, case-sensitive status "должник" takes this branch. Here the postal
            // address replaces the primary one when any primary column is empty, e.g. when the
            // city is blank.
            if (status == "должник")
            {
                isPostAddresses = (string.IsNullOrEmpty(contact.region1) ||
                                   string.IsNullOrEmpty(contact.post_index) ||
                                   string.IsNullOrEmpty(contact.city) ||
                                   string.IsNullOrEmpty(contact.a_address));
            }
            var address = ConstructMemberAddressFromContact(contact: contact, usePostAddress: isPostAddresses);
            address.AddressString = address.ToString();
            Regex nameRegEx = new Regex(@"^[a-zA-Zа-яёА-ЯЁ\s\.-]+$");
            #region Полное имя из фамилии, имени и отчества
            StringBuilder fullName = new StringBuilder(contact.lastname);
            if (!string.IsNullOrEmpty(contact.firstname) &&
                nameRegEx.IsMatch(contact.firstname))
            {
                fullName.Append(" " + contact.firstname);
            }
            if (!string.IsNullOrEmpty(contact.middlename) &&
                nameRegEx.IsMatch(contact.middlename))
            {
                fullName.Append(" " + contact.middlename);
            }
            #endregion

            var shortName = (contact.IsshortnameNull() || string.IsNullOrEmpty(contact.shortname)) ? fullName.ToString() : contact.shortname;

            // The notify model carries only identity, status, address and the checked flag; no
            // passport or person flag.
            var result = new NotifyMember
            {
                Id = contact.contact_id,
                FullName = fullName.ToString(),
                ShortName = shortName,
                Status = status,
                Address = address,
                IsChecked = isChecked
            };
            log.WarnFormat("JsonDBFactory закончили выполнение ConstructNotifyModel");
            return result;
        }

        #endregion

        private static RepresentativeMember ConstructRepresentativeModel(AssemblyRepresentativeDS.AssemblyRepresentativeRow representativeRow)
        {
            // Builds a representative model. The address is the stored single string, with no
            // structured parts, and IsPerson and IsChecked are always true.
            log.WarnFormat("JsonDBFactory начали выполнение ConstructRepresentativeModel");
            var address = new MemberAddress() { AddressString = representativeRow.address };
            // Reads the first three elements of the array from SplitPassportData as series, number
            // and issuer; a shorter array would throw IndexOutOfRangeException.
            var passport = SplitPassportData(representativeRow.passport);
            var passportSerial = passport[0];
            var passportNumber = passport[1];
            var passportGivenBy = passport[2];

            var result = new RepresentativeMember
            {
                Id = representativeRow.repr_id,
                FullName = representativeRow.name,
                ShortName = representativeRow.name,
                Status = CodeAndDescriptionAttribute.GetDescription((StatusRepr)representativeRow.status),
                Address = address,
                Passport = new MemberPassport()
                {
                    Serial = passportSerial,
                    Number = passportNumber,
                    GivenBy = passportGivenBy
                },
                Document = representativeRow.document,
                IsChecked = true,

                IsPerson = true
            };
            log.WarnFormat("JsonDBFactory закончили выполнение ConstructRepresentativeModel");
            return result;
        }

        #endregion

        /// <summary>
        /// Every field is set, so no part is null: Subject, City and Street get Id "0", Area is an
        /// empty field, and House, Building and Housing are "". AddressString stays empty, and each
        /// Construct helper fills it afterwards from ToString.
        /// </summary>
        public static MemberAddress ConstructMemberAddressFromContact(ContactRow contact, bool usePostAddress = false)
        {
            var address = new MemberAddress
            {
                Subject = new AddressField
                {
                    Id = "0"
                },
                Area = new AddressField(),
                City = new AddressField
                {
                    Id = "0"
                },
                Street = new AddressField
                {
                    Id = "0"
                },
                House = "",
                Building = "",
                Housing = "",
                AddressString = ""
            };
            // Only the index, region, city and street come from the contact. They are all taken
            // from one set: the postal columns ending in 2, or the primary ones, never a mix of
            // both.
            if (usePostAddress == true)
            {
                address.Index = contact.post_index2;
                address.Subject.Text = contact.region2;
                address.City.Text = contact.city2;
                address.Street.Text = contact.a_address2;
            }
            else
            {
                address.Index = contact.post_index;
                address.Subject.Text = contact.region1;
                address.City.Text = contact.city;
                address.Street.Text = contact.a_address;
            }

            return address;
        }

        #endregion

        #endregion


    }
}
