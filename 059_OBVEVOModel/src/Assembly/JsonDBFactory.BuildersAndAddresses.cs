/*
 * Builds the JSON that a creditor-meeting screen reads: builder-creditor members and claim groups
 * for one building, the default addresses for an assembly, and the debtor's name in two cases.
 * Public entry points either fill a fresh CreditorRegistryDS through CreditorRegistryBO and
 * CreditorClaimBO, or load manager and debtor rows through ManagerBO and DeptorBO. Private helpers
 * then filter claims by contact and building, compute remaining sums and append CreditorMember or
 * ClaimGroup models to lists owned by the caller. The member helpers change the lists they are
 * given and skip any contact whose Id is already there. Address helpers fill a MemberAddress from
 * the chosen source columns, and RemoveIndexFromAddress strips a leading six-digit index.
 */
using log4net;
using Newtonsoft.Json;
using OBVEVO.Common;
using OBVEVO.Data;
using OBVEVO.Data.BO;
using static OBVEVO.Data.ContactDS;
using static OBVEVO.Data.CreditorRegistryDS;
using OBVEVO.Domain.CreditorMeetings.Claim;
using OBVEVO.Domain.CreditorMeetings.Info;
using OBVEVO.Domain.CreditorMeetings.Member;
using OBVEVO.Domain.Declension;
using System;
using System.Collections.Generic;
using System.Linq;
using GARTARO.NameDeclension.Core;
using System.Text.RegularExpressions;

namespace OBVEVO.Model.Assembly
{
    /// <summary>
    /// Обертка для работы с различными объектами базы данных
    /// </summary>
    public static partial class JsonDBFactory
    {
        /// <summary>
        /// Добавить кредиторов строителей в список
        /// </summary>
        private static void AddBuildersCreditorsForMembers(List<ContactRow> currentContactRows, List<CreditorMember> members, string groupType, Guid building_id, decimal? building_percent, CreditorRegistryDS CreditorRegistryDS, DateTime currentDate)
        {
            log.WarnFormat("JsonDBFactory начали выполнение AddBuildersCreditorsToListForMembers");
            // Only claims with a non-null has_update value are used for claim_ids. The list is
            // built once before the loop, so every contact is filtered against the same snapshot.
            List<CreditorClaimRow> creditorClaimRows = CreditorRegistryDS.CreditorClaim.Where(row => !row.Ishas_updateNull()).ToList();
            foreach (ContactRow contactRow in currentContactRows)
            {
                // The list grows inside this loop, so a contact already passed in, or repeated in
                // currentContactRows, is added at most once.
                if (!members.Any(member => member.Id == contactRow.contact_id))
                {
                    // Queue is fixed at 100, so only the builder branch of
                    // GetBuilderCreditorRestSum runs. The result is null when the contact has no
                    // registry rows or no non-history claims for this building.
                    ClaimSum claimSum = GetBuilderCreditorRestSum(building_id, contactRow, currentDate, 100, CreditorRegistryDS);

                    Guid[] claim_ids = creditorClaimRows.
                        Where(row => row._contact_id == contactRow.contact_id).
                        Select(row => row.claim_id).
                        ToArray();

                    // A contact is skipped only when it has no nonzero sum and no claim ids.
                    // Because && binds tighter than ||, both NotDeposit and Deposit must be null
                    // or 0 for the sum to count as empty. For example, a null sum with two claim
                    // ids is still added.
                    if ((claimSum == null || (claimSum.NotDeposit == null || claimSum.NotDeposit == 0) && (claimSum.Deposit == null || claimSum.Deposit == 0)) && claim_ids.Length == 0)
                        continue;
                    // ConstructContactModel always receives a non-null ClaimSum.
                    if (claimSum == null)
                        claimSum = new ClaimSum();

                    members.Add(ConstructContactModel(contactRow, groupType, true, claimSum, claim_ids, true));
                }
            }
            log.WarnFormat("JsonDBFactory закончили выполнение AddBuildersCreditorsToListForMembers");
        }

        /// <summary>
        /// Получить сумму долга кредитора-строителя
        /// </summary>
        private static ClaimSum GetBuilderCreditorRestSum(Guid building_id, ContactRow contactRow, DateTime currentDate, byte queue, CreditorRegistryDS CreditorRegistryDS)
        {
            log.WarnFormat("JsonDBFactory начали выполнение GetBuilderCreditorRestSum");
            // These are the registry rows for this contact in the preloaded dataset. If there are
            // none, the method returns null before any claim is looked at.
            List<CreditorRegistryDS.CreditorRegistryRow> registryRows =
                CreditorRegistryDS.CreditorRegistry.Where(row => row.contact_id == contactRow.contact_id).ToList();
            // The list gathers claims across loop iterations: each registry row appends its own
            // claims. History flags and sums for later rows are therefore computed over the claims
            // of earlier registry rows as well.
            List<CreditorClaimRow> creditorClaimRows = new List<CreditorClaimRow>();
            if (registryRows.Count == 0)
            {
                return null;
            }
            decimal? claimNotDeposit = null;
            decimal? claimDeposit = null;
            // Any queue other than 100 leaves both sums null, so the method returns null.
            if (queue == 100)
            {
                foreach (CreditorRegistryDS.CreditorRegistryRow registryRow in registryRows)
                {
                    creditorClaimRows.AddRange(CreditorRegistryDS.CreditorClaim.Where(row => row.registry_id == registryRow.registry_id).ToList());
                    // This runs before _is_hist is read, so the filters below see flags for
                    // currentDate and this building.
                    CreditorClaimBO.CalculateIsHistoryForBuilding(creditorClaimRows, currentDate, building_id, CreditorRegistryDS);
                    var currentBuildingClaims = creditorClaimRows.Where(a => a.building_id == building_id).ToList();

                    if (currentBuildingClaims.Any())
                    {
                        // The registry row counts as history only when every claim for this
                        // building is history. If there are no claims for the building, it is
                        // never history.
                        registryRow._is_hist = currentBuildingClaims.Where(a => !a._is_hist).ToList().Count == 0;
                    }
                    else
                    {
                        registryRow._is_hist = false;
                    }

                    if (!registryRow._is_hist)
                    {
                        var creditorClaims = creditorClaimRows.Where(row => row.building_id == building_id).ToList();
                        if (creditorClaims.Any())
                        {
                            // The sum is assigned, not added to the earlier value. The result
                            // therefore comes from the last non-history registry row with building
                            // claims, and it covers all the claims gathered up to that row.
                            claimNotDeposit = creditorClaims.Sum(p => p.rest_annuity_sum);
                        }
                    }
                }
            }

            // claimDeposit is never assigned in this method, so a returned ClaimSum always has a
            // null Deposit.
            if (claimNotDeposit != null || claimDeposit != null)
            {
                log.WarnFormat("JsonDBFactory закончили выполнение GetBuilderCreditorRestSum");
                return new ClaimSum() { NotDeposit = claimNotDeposit, Deposit = claimDeposit };
            }
            log.WarnFormat("JsonDBFactory закончили выполнение GetBuilderCreditorRestSum");
            return null;
        }

        /// <summary>
        /// Добавить кредиторов строителей в список
        /// </summary>
        private static void AddBuildersCreditorsForNotification(ContactDataTable tableContact, List<CreditorMember> members, string groupType, Guid building_id, DateTime assemblyDate, byte building_percent, CreditorRegistryDS CreditorRegistryDS)
        {
            log.WarnFormat("JsonDBFactory начали выполнение AddBuildersCreditorsToList");
            List<CreditorClaimRow> creditorClaimRows = CreditorRegistryDS.CreditorClaim.Where(row => !row.Ishas_updateNull()).ToList();
            foreach (ContactRow contactRow in tableContact.Rows)
            {
                if (!members.Any(member => member.Id == contactRow.contact_id))
                {
                    // Here the sum comes from CalculateCreditorRestSum using building_percent, and
                    // it is used only to decide whether the contact is included.
                    ClaimSum claimSum = CalculateCreditorRestSum(building_id, contactRow, assemblyDate, building_percent, CreditorRegistryDS, false);

                    Guid[] claim_ids = creditorClaimRows.
                        Where(row => row._contact_id == contactRow.contact_id).
                        Select(row => row.claim_id).
                        ToArray();

                    if ((claimSum == null || (claimSum.NotDeposit == null || claimSum.NotDeposit == 0) && (claimSum.Deposit == null || claimSum.Deposit == 0)) && claim_ids.Length == 0)
                        continue;
                    // Every included contact gets an empty ClaimSum, so the computed amounts do
                    // not reach ConstructContactModel. Only the inclusion decision above depends
                    // on them.
                    claimSum =  new ClaimSum();

                    // Unlike the members variant, the third argument here is false.
                    members.Add(ConstructContactModel(contactRow, groupType, false, claimSum, claim_ids, true));
                }
            }
            log.WarnFormat("JsonDBFactory закончили выполнение AddBuildersCreditorsToList");
        }

        /// <summary>
        ///     Получить JSon - сгруппированных кредиторов - строителей объекта
        /// </summary>
        public static string GetGroupClaimsBuildersCreditorsForMembers(Guid manProcId, Guid building_id, DateTime assemblyDate)
        {
            log.WarnFormat("JsonDBFactory начали выполнение GetGroupClaimsBuildersCreditorsForMembers");

            List<ClaimGroup> claimGroups = new List<ClaimGroup>();
            // The fresh dataset must hold registries and then included claims as of assemblyDate
            // before grouping. AddGroupClaimsBuildersCreditorsToList reads only its CreditorClaim
            // table.
            CreditorRegistryDS CreditorRegistryDS = new CreditorRegistryDS();
            CreditorRegistryBO.GetAllForBuildingAssembly(manProcId, CreditorRegistryDS);
            CreditorClaimBO.GetListIncludedByManProcId(CreditorRegistryDS, assemblyDate, manProcId);
            AddGroupClaimsBuildersCreditorsToList(claimGroups, building_id, assemblyDate, CreditorRegistryDS, manProcId);
            log.WarnFormat("JsonDBFactory закончили выполнение GetGroupClaimsBuildersCreditorsForMembers");
            log.WarnFormat("AssemblyController закончили выполнение GetGroupClaimsBuildersCreditorsForMembers");
            // When no group qualifies, this serialises an empty list as "[]".
            return JsonConvert.SerializeObject(claimGroups);
        }

        /// <summary>
        ///     Получить JSon - сгруппированных кредиторов - строителей объекта
        /// </summary>
        private static void AddGroupClaimsBuildersCreditorsToList(List<ClaimGroup> claimGroups, Guid building_id, DateTime assemblyDate, CreditorRegistryDS CreditorRegistryDS, Guid manProcId)
        {
            log.WarnFormat("JsonDBFactory начали выполнение AddGroupClaimsBuildersCreditorsToList");
            // Each iteration handles all loaded claims that share one _contact_id.
            foreach (IGrouping<Guid, CreditorClaimRow> creditorClaims in CreditorRegistryDS.CreditorClaim.Where(row => !row._contact_id.Equals(null)).ToList().GroupBy(row => row._contact_id)) // группируем по _contact_id
            {
                // Each entry is the claim's _contact_id, so all entries equal the group key, with
                // one per claim. Three claims give three identical ids.
                List<Guid> registeryIdList = new List<Guid>();
                foreach (CreditorClaimRow creditorClaimRow in creditorClaims)
                {
                    registeryIdList.Add(creditorClaimRow._contact_id);
                }

                // The first claim of the group stands in for the whole group. Its registry, queue
                // and sum decide the outcome.
                CreditorClaimRow maxBuildingCreditotClaimRow = creditorClaims.First();
                CreditorRegistryDS CreditorRegistryDSByID = new CreditorRegistryDS();
                // The registry is loaded into a separate dataset by id. Indexing [0] requires
                // GetById to return at least one row, otherwise it throws.
                CreditorRegistryBO.GetById(maxBuildingCreditotClaimRow.registry_id, CreditorRegistryDSByID);
                CreditorRegistryDS.CreditorRegistryRow creditorRegistryRow = CreditorRegistryDSByID.CreditorRegistry[0];

                // The sum is computed from the representative claim only, not from every claim in
                // the group.
                var creditorClaimSum = CalculateClaimGroupRestSum(maxBuildingCreditotClaimRow, assemblyDate, false);

                // Groups with a null sum, or with both parts null or zero, are left out entirely.
                if (creditorClaimSum == null ||
                    (creditorClaimSum.NotDeposit == null || creditorClaimSum.NotDeposit == 0) &&
                    (creditorClaimSum.Deposit == null || creditorClaimSum.Deposit == 0))
                    continue;

                bool is_builder = false;
                // Builders (queue 100) are added only when their registry's building_id is set and
                // matches. Every other queue is added with an empty ClaimSum, regardless of
                // building.
                if (maxBuildingCreditotClaimRow._queue == 100)
                {
                    is_builder = true;

                    if (!creditorRegistryRow.Isbuilding_idNull() && creditorRegistryRow.building_id == building_id)
                        claimGroups.Add(ConstructClaimGroupModel(maxBuildingCreditotClaimRow, is_builder, creditorClaimSum, registeryIdList.ToArray()));
                }
                else
                {
                    creditorClaimSum = new ClaimSum();

                    claimGroups.Add(ConstructClaimGroupModel(maxBuildingCreditotClaimRow, is_builder, creditorClaimSum, registeryIdList.ToArray()));
                }
            }
            log.WarnFormat("JsonDBFactory закончили выполнение AddGroupClaimsBuildersCreditorsToList");
        }

        /// <summary>
        /// Splits passport text into series, number and remainder. A split of count 3 on ", " keeps
        /// any further separators in the third part: "1234, 567890, a, b" gives ["1234", "567890",
        /// "a, b"]. If the first part is not four digits, the second is not six digits, or there
        /// are fewer than three parts, the first two slots stay empty and the whole input goes to
        /// slot 2. Regex.Split throws on null input.
        /// </summary>
        private static string[] SplitPassportData(string passport_data)
        {
            log.WarnFormat("JsonDBFactory начали выполнение DivisionPassportData");
            string[] ser_num_date = new string[] { "", "", "" };
            Regex DivisionPassportDataRegExp = new Regex(@",\s");
            Regex serialRegExp = new Regex(@"^\d{4}$");
            Regex numberRegExp = new Regex(@"^\d{6}$");

            string[] parts = DivisionPassportDataRegExp.Split(passport_data, 3);

            if (parts.Length == 3 && serialRegExp.IsMatch(parts[0]) && numberRegExp.IsMatch(parts[1]))
            {
                for (int i = 0; i < 3; i++)
                    ser_num_date[i] = parts[i];
            }
            else
            {
                ser_num_date[2] = passport_data;
            }
            log.WarnFormat("JsonDBFactory закончили выполнение DivisionPassportData");
            return ser_num_date;
        }

        #region GET ADDRESSES

        /// <summary>
        ///     Получить стандартные адреса для собрания
        /// </summary>
        public static string GetDefaultAddressesForAssembly(Guid managerID, Guid debtorID, Guid manProcId, AssemblyType assemblyType, string currentAssemblyDate, bool isEditAssembly)
        {
            log.WarnFormat("JsonDBFactory начали выполнение GetDefaultAddressesForAssembly");

            // The six addresses come in a fixed order. The three previous-meeting entries differ
            // only by MeetingAddressType, and their labels use "заседания" for committees and
            // "собрания" for any other assembly type.
            TypedAddress[] addresses = new TypedAddress[]
            {
                new TypedAddress { TypeName = "Адрес АУ", Address = BuildManagerWorkAddress(managerID) },
                new TypedAddress { TypeName = "Адрес должника", Address = BuildDebtorAddress(debtorID) },
                new TypedAddress { TypeName = String.Format("Адрес предыдущего {0}",  (assemblyType == AssemblyType.Committee ? "заседания" : "собрания"))   , Address =  LastMeetingAddress(manProcId, assemblyType, currentAssemblyDate, isEditAssembly, MeetingAddressType.MeetingAddress) }  ,                
                new TypedAddress { TypeName = "Адрес для корреспонденции", Address = LoadManagerCorAddress(managerID) },
                new TypedAddress { TypeName = String.Format("Адрес ознакомления предыдущего {0}", (assemblyType == AssemblyType.Committee ? "заседания" : "собрания")), Address =  LastMeetingAddress(manProcId, assemblyType, currentAssemblyDate, isEditAssembly, MeetingAddressType.AcquaintanceAddress) },
                new TypedAddress { TypeName = String.Format("Адрес ознакомления с результатами предыдущего {0}", (assemblyType == AssemblyType.Committee ? "заседания" : "собрания")), Address =  LastMeetingAddress(manProcId, assemblyType, currentAssemblyDate, isEditAssembly, MeetingAddressType.ViewResultAddress) }


            };
            log.WarnFormat("JsonDBFactory закончили выполнение GetDefaultAddressesForAssembly");


            // These are serialised with JsonDateSettings, while the single-address getters below
            // use default settings.
            return JsonConvert.SerializeObject(addresses, JsonDateSettings);
        }

        /// <summary>
        /// default_post_address chooses the source: 0 uses the a_* columns, 1 uses the h_* columns,
        /// and 2 puts c_address with its index stripped into Street only. Any other value, or a
        /// missing manager, leaves an empty MemberAddress apart from AddressString.
        /// </summary>
        private static MemberAddress BuildManagerWorkAddress(Guid managerID)
        {
            log.WarnFormat("JsonDBFactory начали выполнение GetManagerWorkAddressObj");
            MemberAddress result = new MemberAddress();
            ManagerDS managerDS = ManagerBO.GetById(managerID);
            if (managerDS.Manager.Count > 0)
            {
                var managerRow = managerDS.Manager[0];

                switch (managerRow.default_post_address)
                {
                    case 0:
                        result.Index = "";
                        if (!managerRow.Isa_regionNull())
                        {
                            result.Subject.Id = "0";
                            result.Subject.Text = managerRow.a_region;
                        }
                        if (!managerRow.Isa_cityNull())
                        {
                            result.City.Id = "0";
                            result.City.Text = managerRow.a_city;
                        }

                        if (!managerRow.Isa_addressNull())
                        {
                            result.Street.Id = "0";
                            result.Street.Text = managerRow.a_address;
                        }
                        break;
                    case 1:
                        result.Index = "";
                        if (!managerRow.Ish_regionNull())
                        {
                            result.Subject.Id = "0";
                            result.Subject.Text = managerRow.h_region;
                        }

                        if (!managerRow.Ish_cityNull())
                        {
                            result.City.Id = "0";
                            result.City.Text = managerRow.h_city;
                        }

                        if (!managerRow.Ish_addressNull())
                        {
                            result.Street.Id = "0";
                            result.Street.Text = managerRow.h_address;
                        }
                        break;
                    case 2:
                        if (!managerRow.Isc_addressNull())
                        {
                            result.Street.Id = "0";
                            // In case 2 Index is not set, and the leading six-digit index is
                            // removed from the stored text.
                            result.Street.Text = RemoveIndexFromAddress(managerRow.c_address);
                        }
                        break;
                }
            }

            // AddressString is taken from ToString only after the fields above are filled, so it
            // must stay after them.
            result.AddressString = result.ToString();
            log.WarnFormat("JsonDBFactory закончили выполнение GetManagerWorkAddressObj");

            return result;
        }

        /// <summary>
        /// Three outcomes: no manager row gives an empty MemberAddress; a manager without
        /// corresp_address_json gives null; otherwise the stored JSON is deserialised.
        /// </summary>
        private static MemberAddress LoadManagerCorAddress(Guid managerID)
        {
            log.WarnFormat("JsonDBFactory начали выполнение GetManagerCorAddressObj");
            MemberAddress result = null;
            ManagerDS managerDS = ManagerBO.GetById(managerID);
            var managerRow = managerDS.Manager.FirstOrDefault();

            if (managerRow != null)
            {
                if (!managerRow.Iscorresp_address_jsonNull())
                {
                    result = JsonConvert.DeserializeObject<MemberAddress>(managerRow.corresp_address_json);
                    // The stored AddressString passes through RemoveIndexFromAddress, which throws
                    // if it is null.
                    result.AddressString = RemoveIndexFromAddress(result.AddressString);
                }
            }
            else
                result = new MemberAddress();


            log.WarnFormat("JsonDBFactory закончили выполнение GetManagerCorAddressObj");
            return result;
        }

        public static string RemoveIndexFromAddress(string addressString)
        {
            // Removes six leading digits, an optional comma and any following whitespace. "123456,
            // City, Street" becomes "City, Street", while "12345 City" is unchanged because it has
            // only five digits. Regex.Replace throws on null input.
            Regex RemoveIndexFromAddressRegexp = new Regex(@"^\d{6}\,?\s*");
            return RemoveIndexFromAddressRegexp.Replace(addressString, "");
        }

        public static string GetManagerWorkAddress(Guid managerID)
        {
            log.WarnFormat("JsonDBFactory начали выполнение GetManagerWorkAddress");
            log.WarnFormat("JsonDBFactory закончили выполнение GetManagerWorkAddress");
            log.WarnFormat("AssemblyController закончили выполнение GetManagerWorkAddress");

            // The result is built by BuildManagerWorkAddress and serialised without
            // JsonDateSettings.
            return JsonConvert.SerializeObject(BuildManagerWorkAddress(managerID));
        }

        /// <summary>
        /// Fills Subject, City and Street from region1, city and a_address, each only when the
        /// column is not null. A missing debtor yields an empty address.
        /// </summary>
        private static MemberAddress BuildDebtorAddress(Guid debtorID)
        {
            log.WarnFormat("JsonDBFactory начали выполнение GetDebtorAddressObj");
            MemberAddress result = new MemberAddress();
            DeptorDS.DeptorRow deptorRow = DeptorBO.GetById(debtorID).Deptor.FirstOrDefault();

            if (deptorRow != null)
            {
                result.Index = "";

                if (!deptorRow.Isregion1Null())
                {
                    result.Subject.Id = "0";
                    result.Subject.Text = deptorRow.region1;
                }
                if (!deptorRow.IscityNull())
                {
                    result.City.Id = "0";
                    result.City.Text = deptorRow.city;
                }
                if (!deptorRow.Isa_addressNull())
                {
                    result.Street.Id = "0";
                    result.Street.Text = deptorRow.a_address;
                }
            }

            // As for the manager address, AddressString is derived after the parts are set.
            result.AddressString = result.ToString();
            log.WarnFormat("JsonDBFactory закончили выполнение GetDebtorAddressObj");
            return result;
        }

        public static string GetDebtorAddress(Guid debtorID)
        {
            log.WarnFormat("JsonDBFactory начали выполнение GetDebtorAddress");
            log.WarnFormat("JsonDBFactory закончили выполнение GetDebtorAddress");
            log.WarnFormat("AssemblyController закончили выполнение GetDebtorAddress");
            return JsonConvert.SerializeObject(BuildDebtorAddress(debtorID));
        }

        /// <summary>
        /// Nominative is the raw name. Genitive is built from the declined name parts for a
        /// physical person, or from the whole name text otherwise. A missing debtor serialises a
        /// default DebtorNameCase.
        /// </summary>
        public static string GetDebtorName(Guid debtorID)
        {
            log.WarnFormat("JsonDBFactory начали выполнение GetDebtorName");
            DebtorNameCase result = new DebtorNameCase();
            DeptorDS.DeptorRow deptorRow = DeptorBO.GetById(debtorID).Deptor.FirstOrDefault();
            if (deptorRow != null)
            {
                string debtorInPadeje = string.Empty;
                if (DeptorBO.IsPhysical(deptorRow))
                {
                    debtorInPadeje = DeclensionUtils.GetFullName(DebtorDeclension.GetNameDeclension(deptorRow), Padezh.Genitive);
                }
                else
                {
                    debtorInPadeje = DeclensionUtils.GetTextToPadezh(deptorRow.name, Padezh.Genitive);
                }

                result.Nominative = deptorRow.name;
                result.Genitive = debtorInPadeje;
            }

            log.WarnFormat("JsonDBFactory закончили выполнение GetDebtorName");
            log.WarnFormat("AssemblyController закончили выполнение GetDebtorName");
            return JsonConvert.SerializeObject(result);
        }

        #endregion
    }
}
