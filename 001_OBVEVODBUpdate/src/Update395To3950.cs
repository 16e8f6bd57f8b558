/*
 * Corrects claim dates for manager fee claims in every procedure. For each manager procedure,
 * claims in queue 11 whose commitment matches a temporary, competition or financial manager fee
 * pattern are grouped by contact. When a contact has several such claims that all share one
 * claim_date, each claim's date_in is written to claim_date. UpdateClaim sends these changes
 * through DB.g_Connection one row at a time.
 */
namespace OBVEVO.DBUpdate
{
    #region

    using System;
    using System.Collections;
    using System.Collections.Generic;
    using System.Data;
    using System.Linq;
    using System.Text.RegularExpressions;

    using log4net;

    using OBVEVO.Data;
    using OBVEVO.Data.BO;

    #endregion

    /// <summary>
    /// The update 395 to 3950.
    /// </summary>
    public class Update395To3950
    {
        /// <summary>
        /// The logger.
        /// </summary>
        private readonly ILog _logger = LogManager.GetLogger(typeof(Update395To3950));

        public void Update(IDbConnection connection)
        {
            this._logger.InfoFormat("Start update CreditorClaim version 3.95 -- 3.95.0");

            this.DoUpdate();
        }

        /// <summary>
        /// Обновление дат требований по всем процедурам.
        /// </summary>
        private void DoUpdate()
        {
            ManagerProcedureDS managerProcedures = ManagerProcedureBO.GetAll(true, null);

            foreach (var mp in managerProcedures.ManagerProcedure)
            {
                CreditorRegistryDS registry = CreditorClaimBO.GetAllByManProcId(mp.manproc_id, true);
                // Procedures without any claims are skipped and issue no queries.
                if (registry.CreditorClaim.Count <= 0) continue;

                // The patterns accept the genitive or dative endings and are matched
                // case-insensitively anywhere in the commitment text, because Regex.IsMatch is not
                // anchored.
                Update(ref registry, @"вознаграждение\sвременно(го|му)\sуправляюще(го|му).*");
                Update(ref registry, @"вознаграждение\sконкурсно(го|му)\sуправляюще(го|му).*");
                Update(ref registry, @"вознаграждение\sфинансово(го|му)\sуправляюще(го|му).*");
            }
        }

        /// <summary>Обновление внутри определенной очереди.</summary>
        /// <param name="registry">Реестр обновляемых требований.</param>
        /// <param name="pattern">Шаблон обновляемого требования.</param>
        private void Update(ref CreditorRegistryDS registry, string pattern)
        {
            // The three patterns are handled in separate passes, so claims of different manager
            // types are never grouped together even for the same contact.
            var q = registry.CreditorClaim.Where(x => x.include && x._queue == 11 && Regex.IsMatch(x.commitment, pattern, RegexOptions.IgnoreCase)).ToList().GroupBy(x => x._contact_id);
     
            IEnumerator contactEnum = q.GetEnumerator();
            while (contactEnum.MoveNext())
            {
                IList<CreditorRegistryDS.CreditorClaimRow> igr = (IList<CreditorRegistryDS.CreditorClaimRow>)contactEnum.Current;

                // A contact's claims change only if there are at least two and their claim_date
                // values are identical. For example, two claims both dated the same day each
                // receive their own date_in, but a single claim or a set with mixed dates is left
                // unchanged.
                if (igr.Count > 1 && igr.All(x => x.claim_date == igr[0].claim_date))
                {
                    // Claims with no date_in keep their current claim_date.
                    foreach (CreditorRegistryDS.CreditorClaimRow crr in igr) if (!crr.Isdate_inNull()) UpdateClaim(crr.claim_id, crr.date_in);
                }
            }
        }

        private void UpdateClaim(Guid claimId, DateTime newClaimDate)
        {
            try
            {
                // Parameters carry the values, so the new date and id are not built into the SQL
                // text.
                IDbCommand dbCommand = DBUpdateFactory.CreateDbCommand(@"UPDATE CreditorClaim SET claim_date=@new_claim_date WHERE claim_id=@claim_id", DB.g_Connection);
                dbCommand.AddParameterWithValue("@new_claim_date", DBCommon.DBValue(newClaimDate), DbType.DateTime);
                dbCommand.AddParameterWithValue("@claim_id", DBCommon.DBValue(claimId), DbType.Guid);

                dbCommand.ExecuteNonQuery();
            }
            catch (Exception exception)
            {
                throw new Exception("Ошибка при обновлении дат возникновения вознаграждений АУ", exception);
            }
        }
    }
}
