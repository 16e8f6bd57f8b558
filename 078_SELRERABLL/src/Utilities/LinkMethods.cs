/*
 * Extension methods on DbServiceManager use reflection to find each property whose current value
 * implements IContactLink, then either send a relinking request to every such link or gather, per
 * Section, the names of procedures or debtors that reference a contact. GetAllLinks routes
 * creditor-registry and manager-procedure repositories to dedicated overloads and every other link
 * to a type switch. Procedure labels are built as debtor name, comma and space, procedure short
 * name, using the Debtors, ManagerProcedures and LocalProcedureTypes members of the service
 * manager.
 */
using SELRERA.DAL.Interfaces;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Reflection;
using SELRERA.BLL.Repositories;
using SELRERA.Entity.Entities;
using System.Data;
using SELRERA.DAL.DTO;

namespace SELRERA.BLL.Utilities
{
    public static class LinkMethods
    {
        public static void UpdateAllLinks(this DbServiceManager dbService, Guid contactId, Guid[] removableGuids, IDbTransaction transaction)
        {
            // Public and non-public instance properties are each read twice, once in the filter
            // and again in the body; null values and values that are not IContactLink fail the is
            // check and are skipped.
            foreach (var link in dbService.GetType().GetProperties(BindingFlags.Instance | BindingFlags.NonPublic | BindingFlags.Public).Where(t => t.GetValue(dbService) is IContactLink))
            {
                (link.GetValue(dbService) as IContactLink)?.UpdateContactLinks(contactId, removableGuids, transaction);
            }
        }

        /// <summary>
        /// Collects the groups from every link into one list; a link producing null or no groups
        /// adds nothing.
        /// </summary>
        public static List<IGrouping<Section, string>> GetAllLinks(this DbServiceManager dbService, Guid contactId)
        {
            var links = dbService.GetType().GetProperties(BindingFlags.Instance | BindingFlags.NonPublic | BindingFlags.Public).Where(t => t.GetValue(dbService) is IContactLink);

            var l = new List<IGrouping<Section, string>>();
            foreach (var link in links)
            {

                var q = link.GetValue(dbService) as IContactLink;
                IEnumerable<IGrouping<Section, string>> i = null;
                // The pattern checks choose the specific overload at compile time; the
                // IContactLink overload's switch has no case for either of these two types and
                // would return null.
                if (q is CreditorRegistryRepo gs)
                {
                    i = GetSection(gs, contactId, dbService);
                }
                else if (q is ManagerProcedureRepo it)
                {
                    i = GetSection(it, contactId, dbService);
                }
                else
                {
                    i = GetSection(q, contactId, dbService);
                }
                // Any() evaluates the deferred grouping, and AddRange enumerates it again.
                if (i != null && i.Any())
                {
                    l.AddRange(i);
                }
            }
            return l;
        }
        /// <summary>
        /// Splits the linked rows by Queue into three groups of distinct procedure labels: 11 to 15
        /// as CurrentClaim, exactly 100 as LivingQuarters, anything else as CreditorRegistry. Rows
        /// with Queue 12, 100 and 3 land in one group each.
        /// </summary>
        private static IEnumerable<IGrouping<Section, string>> GetSection(CreditorRegistryRepo cr, Guid contactId, DbServiceManager dbService)
        {

            var h = new List<CreditorRegistryDbModel>();
            // The cast assumes every item GetLinked yields is a CreditorRegistryDbModel.
            foreach (CreditorRegistryDbModel r in cr?.GetLinked(contactId))
            {
                h.Add(r);
            }
            // An empty subset yields no group at all, since GroupBy over nothing produces nothing;
            // the three conditions together cover every Queue value exactly once.
            var result = (from t in h
                          where t.Queue >= 11 && t.Queue <= 15
                          select GetProcedureName(dbService, t.ManProcId)).Distinct().GroupBy(t => Section.CurrentClaim);
            var result2 = (from t in h
                           where t.Queue == 100
                           select GetProcedureName(dbService, t.ManProcId)).Distinct().GroupBy(t => Section.LivingQuarters);
            var result3 = (from t in h
                           where !(t.Queue >= 11 && t.Queue <= 15) && t.Queue != 100
                           select GetProcedureName(dbService, t.ManProcId)).Distinct().GroupBy(t => Section.CreditorRegistry);
            return result.Concat(result2).Concat(result3);
        }
        /// <summary>
        /// Sorts linked procedures by the role in which they reference the contact; the ifs are
        /// independent, so one procedure holding several roles appears in several sections.
        /// </summary>
        private static IEnumerable<IGrouping<Section, string>> GetSection(ManagerProcedureRepo manProc, Guid contactId, DbServiceManager dbService)
        {
            var result = new List<ManagerProcedureDbModel>();
            var result2 = new List<ManagerProcedureDbModel>();
            var result3 = new List<ManagerProcedureDbModel>();
            var result4 = new List<ManagerProcedureDbModel>();
            var result5 = new List<ManagerProcedureDbModel>();
            foreach (ManagerProcedureDbModel r in manProc?.GetLinked(contactId))
            {
                if (r.ContactId == contactId)
                {
                    result2.Add(r);
                }
                if (r.RosreestrId == contactId)
                {
                    result5.Add(r);
                }
                if (r.DeclarantId == contactId)
                {
                    result.Add(r);
                }
                if (r.NewspaperContactId == contactId)
                {
                    result3.Add(r);
                }
                if (r.OwnerContactId == contactId)
                {
                    result4.Add(r);
                }
            }
            // Groups are emitted as Declarants, LawCourts (matched on ContactId), Newspapers,
            // RosReestr, RegistryOwners; empty lists contribute no group.
            return ((((from t in result
                       select GetProcedureName(dbService, t)).Distinct().GroupBy(t => Section.Declarants).Concat
                       ((from t in result2
                         select GetProcedureName(dbService, t)).Distinct().GroupBy(t => Section.LawCourts))).Concat
                       ((from t in result3
                         select GetProcedureName(dbService, t)).Distinct().GroupBy(t => Section.Newspapers))).Concat
                       ((from t in result5
                         select GetProcedureName(dbService, t)).Distinct().GroupBy(t => Section.RosReestr))).Concat
                       ((from t in result4
                         select GetProcedureName(dbService, t)).Distinct().GroupBy(t => Section.RegistryOwners));
        }
        /// <summary>
        /// Materializes the linked rows so emptiness can be tested and the rows cast to the model
        /// the matching case expects.
        /// </summary>
        private static IEnumerable<IGrouping<Section, string>> GetSection(IContactLink link, Guid contactId, DbServiceManager dbService)
        {
            var contacts = new List<object>();
            foreach (var t in link?.GetLinked(contactId))
            {
                contacts.Add(t);
            }
            // Null, not an empty sequence, signals no links; GetAllLinks handles both.
            if (!contacts.Any()) return null;
            // Debtor-keyed repositories resolve debtor names (isProcedure false), procedure-keyed
            // ones resolve procedure labels (true), and DebtorRepo rows supply their names
            // directly.
            switch (link)
            {
                case DebtorContactsRepo dgs:
                    return GetSection(contacts.Cast<DebtorContactsDbModel>().Select(t => t.DebtorId), false, Section.LinkedProcedure, dbService);
                case DebtorAccountRepo dat:
                    return GetSection(contacts.Cast<DebtorAccountDbModel>().Select(t => t.DebtorId), false, Section.DeptorAccount, dbService);
                case WorkerRepo wr:
                    return GetSection(contacts.Cast<WorkerDbModel>().Select(t => t.DebtorId), false, Section.Workers, dbService);
                case DebtorRepo dbr:
                    // Unlike the other branches, names here are not passed through Distinct.
                    return GetSection(contacts.Cast<DebtorDbModel>());
                case DebtorsDebtRepo dr:
                    return GetSection(contacts.Cast<DebtorsDebtDbModel>().Select(t => t.ManProcId), true, Section.Debitors, dbService);
                case ControlPersonRepo cr:
                    return GetSection(contacts.Cast<ControlPersonDbModel>().Select(t => t.ManProcId), true, Section.ControlPersons, dbService);
                case MailOutRepo mo:
                    return GetSection(contacts.Cast<MailOutDbModel>().Select(t => t.ManProcId), true, Section.MailOut, dbService);
                case MailInRepo mi:
                    return GetSection(contacts.Cast<MailInDbModel>().Select(t => t.ManProcId), true, Section.MailIn, dbService);
            }
            // Reached for any repository type without a case above.
            return null;
        }
        /// <summary>
        /// With isProcedure true, two ids of the same procedure give identical labels, which
        /// Distinct reduces to one inside a single group keyed by section.
        /// </summary>
        private static IEnumerable<IGrouping<Section, string>> GetSection(IEnumerable<Guid> ids, bool isProcedure, Section section, DbServiceManager dbService)
        {
            if (isProcedure)
            {
                return GetProcNamesByArray(dbService, ids).Distinct().GroupBy(t => section);
            }
            // Resolves all debtor ids in one batched call and keeps only each debtor's name.
            return dbService.Debtors.GetDebtorsByGuids(ids).Select(t => t.Name).Distinct().GroupBy(t => section);
        }
        private static IEnumerable<IGrouping<Section, string>> GetSection(IEnumerable<DebtorDbModel> debtors)
        {
            return debtors.Select(t => t.Name).GroupBy(t => Section.Ifns);
        }
        /// <summary>
        /// Returns null when no local procedure type has this id; string concatenation then treats
        /// it as empty, so a debtor named A gives "A, ".
        /// </summary>
        public static string ProcedureShortNameById(this DbServiceManager dbService, Guid id)
        {
            return dbService.LocalProcedureTypes.FirstOrDefault(t => t.ProcedureTypeId == id)?.ShortName;
        }
        /// <summary>
        /// Loads the debtor by id on every call.
        /// </summary>
        private static string GetProcedureName(this DbServiceManager dbService, ManagerProcedureDbModel manProc)
        {
            return dbService.Debtors.GetById(manProc.DebtorId).Name + ", " + ProcedureShortNameById(dbService, manProc.ProcedureTypeId);
        }
        /// <summary>
        /// Costs two lookups per call: the procedure by id here, then its debtor in the other
        /// overload.
        /// </summary>
        private static string GetProcedureName(this DbServiceManager dbService, Guid manProcId)
        {
            var manProc = dbService.ManagerProcedures.GetById(manProcId);
            return dbService.GetProcedureName(manProc);
        }
        /// <summary>
        /// Batched form: loads all procedures in one call and their debtors in a second, then pairs
        /// them in memory, adding one label per returned procedure.
        /// </summary>
        private static IEnumerable<string> GetProcNamesByArray(this DbServiceManager dbService, IEnumerable<Guid> ids)
        {
            var result = new List<string>();
            var manProcs = dbService.ManagerProcedures.GetProceduresByGuids(ids);
            var debtors = dbService.Debtors.GetDebtorsByGuids(manProcs.Select(t => t.DebtorId));
            foreach (var manProc in manProcs)
            {
                // A procedure whose debtor is not in the batch gets a null name, which
                // concatenates as empty, so its label starts with ", ".
                var debtor = debtors.FirstOrDefault(t => t.DebtorId == manProc.DebtorId);
                result.Add(debtor?.Name + ", " + ProcedureShortNameById(dbService, manProc.ProcedureTypeId));
            }
            return result;
        }
    }
}
