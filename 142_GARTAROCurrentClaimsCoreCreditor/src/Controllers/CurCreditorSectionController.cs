/*
 * Loads the creditors of one procedure, with their current claims and payment history, and turns
 * them into per-creditor sums and percentages. It can also delete creditors. Each public load
 * method opens a read-committed transaction on the shared connection, reads three lists through
 * the DAOs, and commits. GetCreditorsByDataLists then indexes claims by registry id and history by
 * claim id. FillCreditorByClaimSums and FillCreditorByClaimHistories add amounts into each
 * CurCreditorInfo, and every amount dated after today goes into a separate planned total.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Data;
using GARTARO.CurrentClaims.Data.DAO;
using GARTARO.CurrentClaims.Data.Models;
using GARTARO.CurrentClaims.Core.CreditorsSection.Models;
using GARTARO.CurrentClaims.Data;

namespace GARTARO.CurrentClaims.Core.CreditorsSection.Controllers
{
    public class CurCreditorSectionController
    {
        /// <summary>
        /// Every DAO and transaction this controller creates uses this one connection, so the
        /// caller controls when it is opened and disposed.
        /// </summary>
        IDbConnection _conn = null; 
        public CurCreditorSectionController(IDbConnection conn)
        {
            _conn = conn;
        }

        /// <summary>
        /// The three reads share one transaction, so the creditors, claims and history all come
        /// from the same session. Aggregation happens only after the commit.
        /// </summary>
        public IEnumerable<CurCreditorInfo> GetCreditorsList(Guid manprocId)
        {
            IDbTransaction transaction = null;
            IEnumerable<CurCreditorRegistry> creditors = null;
            IEnumerable<CurClaim> curClaims = null;
            IEnumerable<CurCreditorClaimHistory> histories = null;
            try
            {
                transaction = _conn.BeginTransaction(IsolationLevel.ReadCommitted);
                CurCreditorRegistryDAO curCreditorRegistryDAO = new CurCreditorRegistryDAO(_conn);
                creditors = curCreditorRegistryDAO.GetCreditorsByManprocId(manprocId, transaction);

                CurClaimDAO curClaimDAO = new CurClaimDAO(_conn);
                curClaims = curClaimDAO.GetCurClaimsByManprocId(manprocId, transaction);
                
                CurCreditorClaimHistoryDAO claimHistoryDAO = new CurCreditorClaimHistoryDAO(_conn);
                histories = claimHistoryDAO.GetCreditorClaimHistoriesByManprocId(manprocId, transaction);
                
                // A commit is reached only when all three reads succeed. Any failure rolls back
                // and the method returns nothing.
                transaction.Commit();
            }
            catch (DAOException daoEx)
            {
                if (transaction != null)
                    transaction.Rollback();
                // A bare throw rethrows DAO errors unchanged, keeping their type and stack trace
                // for callers.
                throw; //Exception from DAO layer
            }
            catch (Exception ex)
            {
                if (transaction != null)
                    transaction.Rollback();
                // Any other failure is wrapped in an ApplicationException with a Russian message,
                // and the original is kept as the inner exception.
                throw new ApplicationException("Произошла ошибка при загрузке списка кредиторов текущих требований по процедуре.", ex);
            }
            
            // This runs outside the try block, so errors raised during aggregation are not wrapped
            // in ApplicationException.
            return GetCreditorsByDataLists(creditors, curClaims, histories);
        }

        /// <summary>
        /// These five constants are the only queue values that MapQueue rewrites.
        /// </summary>
        const int DB_QUEUE_1 = 11;
        const int DB_QUEUE_2 = 12;
        const int DB_QUEUE_3 = 13;
        const int DB_QUEUE_4 = 14;
        const int DB_QUEUE_5 = 15;

        public IEnumerable<CurCreditorInfo> GetCreditorsListByQueue(Guid manprocId, int queue)
        {
            IDbTransaction transaction = null;
            IEnumerable<CurCreditorRegistry> creditors = null;
            IEnumerable<CurClaim> curClaims = null;
            IEnumerable<CurCreditorClaimHistory> histories = null;

            // The queue is remapped before any DAO call, so the same mapped value filters all
            // three reads.
            queue = MapQueue(queue);
            try
            {
                transaction = _conn.BeginTransaction(IsolationLevel.ReadCommitted);
                CurCreditorRegistryDAO curCreditorRegistryDAO = new CurCreditorRegistryDAO(_conn);
                creditors = curCreditorRegistryDAO.GetCreditorsByManprocIdAndQueue(manprocId, queue, transaction);

                CurClaimDAO curClaimDAO = new CurClaimDAO(_conn);
                curClaims = curClaimDAO.GetCurClaimsByManprocIdAndQueue(manprocId, queue, transaction);

                CurCreditorClaimHistoryDAO claimHistoryDAO = new CurCreditorClaimHistoryDAO(_conn);
                histories = claimHistoryDAO.GetCreditorClaimHistoriesByManprocIdAndQueue(manprocId, queue, transaction);
                
                transaction.Commit();
            }
            catch (DAOException daoEx)
            {
                if (transaction != null)
                    transaction.Rollback();
                throw; //Exception from DAO layer
            }
            catch (Exception ex)
            {
                if (transaction != null)
                    transaction.Rollback();
                throw new ApplicationException("Произошла ошибка при загрузке списка кредиторов текущих требований по процедуре.", ex);
            }

            return GetCreditorsByDataLists(creditors, curClaims, histories);
        }


        /// <summary>
        /// A creditor is added to the result only if at least one claim has its RegistryId.
        /// Creditors without claims are skipped, although their sums are still computed. The list
        /// keeps the order in which the creditor reads returned them.
        /// </summary>
        private IEnumerable<CurCreditorInfo> GetCreditorsByDataLists(IEnumerable<CurCreditorRegistry> curCreditors, IEnumerable<CurClaim> curClaims, IEnumerable<CurCreditorClaimHistory> curHists)
        {
            // получаем удобные Dictionary для быстрого поиска требований и истории по требованиям по id реестра и требования
            IDictionary<Guid, IGrouping<Guid, CurClaim>> claimsByCreditorId = curClaims.GroupBy(c => c.RegistryId).ToDictionary(c => c.First().RegistryId, c => c);
            // GroupBy yields unique, non-empty groups, so ToDictionary cannot hit a duplicate key.
            // The First() key always equals the group key.
            IDictionary<Guid, IGrouping<Guid, CurCreditorClaimHistory>> histsByClaimId = curHists.GroupBy(c => c.ClaimId).ToDictionary(c => c.First().ClaimId, c => c);

            List<CurCreditorInfo> creditors = new List<CurCreditorInfo>();
            CurCreditorInfo curCreditorsInfoItem;
            foreach (CurCreditorRegistry curCreditorRegistry in curCreditors)
            {
                curCreditorsInfoItem = new CurCreditorInfo();
                curCreditorsInfoItem.RegistryId = curCreditorRegistry.RegistryId;
                curCreditorsInfoItem.Name = curCreditorRegistry.ContactFullName;
                curCreditorsInfoItem.Number = curCreditorRegistry.NumberLine;
                curCreditorsInfoItem.Queue = curCreditorRegistry.Queue;
                curCreditorsInfoItem.DateIn = curCreditorRegistry.DateIn;
                curCreditorsInfoItem.INN = curCreditorRegistry.INN; 

                // The item is added before it is filled. Because it is a reference, the totals set
                // below still appear in the list.
                if (claimsByCreditorId.ContainsKey(curCreditorRegistry.RegistryId))
                {
                    creditors.Add(curCreditorsInfoItem);
                    FillCreditorByClaimSums(curCreditorsInfoItem, claimsByCreditorId[curCreditorRegistry.RegistryId], histsByClaimId);
                }
                // во всех случаях вычисляем остаток как сумма требований - сумма уплат по требованиям (возможет быть отрицательной в случаях перерасхода)
                curCreditorsInfoItem.ConfirmedRestSum = curCreditorsInfoItem.ClaimSum - curCreditorsInfoItem.ConfirmedPaidSum;
                // Only sums dated today or earlier count here; planned amounts are left out. For
                // example, a claim of 300 with 400 paid gives a RestSum of -100.
                curCreditorsInfoItem.RestSum = curCreditorsInfoItem.ClaimSum - curCreditorsInfoItem.PaidSum;
                curCreditorsInfoItem.PaidPercents = decimal.Zero;
                curCreditorsInfoItem.ConfirmedPaidPercents = decimal.Zero;

                // если сумма требований не равна нулю - вычисляем процент уплаченного (и процент подтвержденного уплаченного).
                if(curCreditorsInfoItem.ClaimSum != decimal.Zero)
                {
                    // Math.Round on a decimal uses banker's rounding by default. For example,
                    // PaidSum 100 and ClaimSum 300 give 33.333… rounded to 33.33. An overpayment
                    // can push the percentage above 100.
                    curCreditorsInfoItem.PaidPercents = Math.Round(curCreditorsInfoItem.PaidSum / curCreditorsInfoItem.ClaimSum * 100, 2);
                    curCreditorsInfoItem.ConfirmedPaidPercents = Math.Round(curCreditorsInfoItem.ConfirmedPaidSum / curCreditorsInfoItem.ClaimSum * 100, 2);
                }
                // When ClaimSum is zero, the paid percentages stay at zero, so the rest
                // percentages become 100. Otherwise, 33.33 paid gives 66.67 rest.
                curCreditorsInfoItem.RestPercents = 100 - curCreditorsInfoItem.PaidPercents;
                curCreditorsInfoItem.ConfirmedRestPercents = 100 - curCreditorsInfoItem.ConfirmedPaidPercents;
            }

            return creditors;
        }

        /// <summary>
        /// Each claim is added to either the current or the planned claim total, according to its
        /// date. Its history, if any, is then accumulated into the same item.
        /// </summary>
        private void FillCreditorByClaimSums(CurCreditorInfo curCreditorsInfoItem, IGrouping<Guid, CurClaim> claims, IDictionary<Guid, IGrouping<Guid, CurCreditorClaimHistory>> histsByClaimId)
        {

            // при наличии требований заполняем информацию о сумме требований, сумме уплат по требованиям, подтвержденной сумме уплат по требованиям, 
            // проценте уплат по РТК, проценте подтвержденных уплат по РТК, сумме и проценте остатка, сумме и проценте подтвержденного остатка
            // проходим по всем требованиям кредитора
            foreach (CurClaim claim in claims)
            {
                // накапливаем сумму требований
                if (claim.ClaimDate.Date > DateTime.Now.Date)    // требования могут быть с будущей датой. Если это так - учитываем их как запланированные
                {
                    // The comparison uses date parts and local DateTime.Now. A claim dated today
                    // counts as current; only a strictly later date counts as planned.
                    curCreditorsInfoItem.PlanningClaimSum += claim.ClaimSum;
                }
                else
                {
                    curCreditorsInfoItem.ClaimSum += claim.ClaimSum;
                }
           
                // проходим по истории требования
                if (histsByClaimId.ContainsKey(claim.ClaimId))
                {
                    FillCreditorByClaimHistories(curCreditorsInfoItem, histsByClaimId[claim.ClaimId]);
                }
            }
        }

        /// <summary>
        /// A confirmed payment is added both to a confirmed total and to a general total, so
        /// PaidSum includes ConfirmedPaidSum. For example, a confirmed 50 and an unconfirmed 30,
        /// both dated yesterday, give ConfirmedPaidSum 50 and PaidSum 80.
        /// </summary>
        private void FillCreditorByClaimHistories(CurCreditorInfo curCreditorsInfoItem, IGrouping<Guid, CurCreditorClaimHistory> hists)
        {
            // проходим по истории для текущего требования.
            foreach (CurCreditorClaimHistory hist in hists)
            {
                // если уплата подтверждена - накапливаем сумму подтвержденных уплат.
                if (hist.IsConfirmed == true)
                {
                    // Only an IsConfirmed value of true counts here. False, or null if the
                    // property is nullable, skips the confirmed totals.
                    if (hist.DatePaid.Date > DateTime.Now.Date) // запланированные с уплатой в будущей дате идут в отдельное поле (чтобы их можно было бы удалить)
                    {
                        curCreditorsInfoItem.PlanningConfirmedPaidSum += hist.SumPaid;
                    }
                    else
                    {
                        curCreditorsInfoItem.ConfirmedPaidSum += hist.SumPaid;
                    }
                }
                // накапливаем сумму всех уплат (с учетом необходимости отдельного накапливания запланированных уплат).
                if (hist.DatePaid.Date > DateTime.Now.Date)
                {
                    // A payment dated after today goes only into the planned totals, so it does
                    // not change RestSum or the percentages.
                    curCreditorsInfoItem.PlanningPaidSum += hist.SumPaid;
                }
                else
                {
                    curCreditorsInfoItem.PaidSum += hist.SumPaid;
                }
            }
        }

        /// <summary>
        /// Values 11 through 15 become 1 through 5, and every other value is returned unchanged.
        /// For example, 12 becomes 2, and 3 stays 3.
        /// </summary>
        private int MapQueue(int dbQueue)
        {
            switch (dbQueue)
            {
                case DB_QUEUE_1:
                    return 1;
                case DB_QUEUE_2:
                    return 2;
                case DB_QUEUE_3:
                    return 3;
                case DB_QUEUE_4:
                    return 4;
                case DB_QUEUE_5:
                    return 5;
                default:
                    return dbQueue;
            }
        }

        /// <summary>
        /// Unlike the load methods, deletion opens no transaction here. The DAO result is returned
        /// as is.
        /// </summary>
        public int DeleteCreditors(IEnumerable<Guid> registryIdList)
        {
            CurCreditorRegistryDAO curCreditorRegistryDAO = new CurCreditorRegistryDAO(_conn);
            try
            {
                // Errors are split the same way as in the load methods: DAO errors pass through,
                // and everything else is wrapped in an ApplicationException.
                return curCreditorRegistryDAO.DeleteCreditorsList(registryIdList);
            }
            catch (DAOException daoEx)
            {
                throw daoEx; //Exception from DAO layer
            }
            catch (Exception ex)
            {
                throw new ApplicationException("Произошла ошибка при удалении кредиторов текущих требований.", ex);
            }
        }
    }
}
