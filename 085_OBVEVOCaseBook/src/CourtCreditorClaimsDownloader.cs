/*
 * Fetches creditor claims for a case number through the CaseBook API service and fills creditor
 * names from a contact search. It then filters the claims, matches them against stored claims and
 * court documents, and writes contacts, registry records and claims to the database. The only
 * instance state is the injected API service and the contact API instance, so calls share nothing
 * else. Several public methods take and return claim lists so their results can feed one another,
 * and some of them change the lists passed in.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using log4net;
using OBVEVO.Analytics.API;
using OBVEVO.Data;
using OBVEVO.Data.BO;
using GARTARO.Domain;

namespace OBVEVO.CaseBook
{
    public class CourtCreditorClaimsDownloader
    {
        private readonly static ILog _logger = LogManager.GetLogger(typeof(CourtCreditorClaimsDownloader));

        private CaseBookAPIService _caseBookApiService;
        private readonly ContactAPI _contactApi = ContactAPI.Instance;

        public CourtCreditorClaimsDownloader(CaseBookAPIService apiService)
        {
            _caseBookApiService = apiService;
        }

        public List<CourtCreditorClaim> GetAvailableClaims(DownloadSettings downloadSettings)
        {
            // When claims are not wanted, an empty list is returned rather than null, so the
            // result can be passed to the list methods without a null check.
            if (!downloadSettings.ShouldDownloadClaims) return new List<CourtCreditorClaim>();

            // Before any filtering, each fetched claim that has both INN and OGRN gets its
            // creditor names filled in from the contact search.
            var claims = GetCreditorClaims(downloadSettings.CaseNo);

            // Источником является Пробили. Требования без ИНН и ОГРН не подходят.
            if (downloadSettings.SkipClaimsWithoutINNOGRN)
            {
                // Both INN and OGRN must be non-empty here. GetClaimsWithContactData is looser and
                // keeps a claim that has either one.
                claims = claims.Where(c => !String.IsNullOrEmpty(c.CreditorINN) && !String.IsNullOrEmpty(c.CreditorOGRN)).ToList();
            }

            return claims;
        }

        /// <summary>
        /// Сопоставляет загруженные требования с имеющимися требованиями без идентификатора судебного акта.
        /// Совпавшие требования получают идентификатор, переносятся в список для обновления и удаляются из загруженных.
        /// </summary>
        /// <param name="availableClaims">Список загруженных требований</param>
        /// <param name="existingCreditorClaims">Список требований, уже имеющихся в базе</param>
        /// <param name="claimsToUpdateCaseBookId">Сюда сохраняются требования, имеющие запись в реестре кредиторов</param>
        public void FillClaimsListToUpdateCaseBookId(
            List<CourtCreditorClaim> availableClaims,
            List<CourtCreditorClaim> existingCreditorClaims,
            List<CourtCreditorClaim> claimsToUpdateCaseBookId)
        {
            // Only stored claims not yet linked to a CaseBook document (an empty CasebookDocId)
            // are candidates. Working on this copy lets matched candidates be dropped without
            // changing the caller's list.
            var existingClaimsWithoutDocId = existingCreditorClaims
                .Where(e => e.CasebookDocId == Guid.Empty)
                .ToList();

            // The loop runs from the end because matched claims are removed from availableClaims
            // inside it. Going forward would skip the element that moves into the removed slot.
            for (var i = availableClaims.Count - 1; i >= 0; i--)
            {
                var availClaim = availableClaims[i];

                CourtCreditorClaim claimToUpdate = null;
                // A match needs an equal sum, INN, OGRN and queue number, and the first such
                // stored claim wins. For example, take two downloaded claims of 1000 with the same
                // INN, OGRN and queue, and one stored candidate. Only the later one in the list,
                // which is visited first, is linked, and the other stays in availableClaims.
                claimToUpdate = existingClaimsWithoutDocId
                    .FirstOrDefault(e => e.ClaimSum == availClaim.ClaimSum
                        && e.CreditorINN == availClaim.CreditorINN
                        && e.CreditorOGRN == availClaim.CreditorOGRN
                        && e.QueueNumber == availClaim.QueueNumber);

                if (claimToUpdate != null)
                {
                    // The stored claim takes the downloaded document id, which
                    // UpdateExistClaimsCaseBookId can then write to the database.
                    claimToUpdate.CasebookDocId = availClaim.CasebookDocId;
                    
                    claimsToUpdateCaseBookId.Add(claimToUpdate);
                    // Removing the candidate keeps one stored claim from being linked to two
                    // downloaded claims. Removing the downloaded claim keeps it out of the claims
                    // later saved as new.
                    existingClaimsWithoutDocId.Remove(claimToUpdate);
                    availableClaims.Remove(availClaim);
                }
            }
        }
        public void UpdateExistClaimsCaseBookId(List<CourtCreditorClaim> claimsForUpdate)
        {
            // Writes the document ids set by FillClaimsListToUpdateCaseBookId to the database in
            // one call.
            CaseBookCreditorClaimBO.UpdateClaimsCaseBookId(claimsForUpdate);
        }

        /// <summary>
        /// Отбрасывает проверенные на дубликаты требования кредиторов, оставляя те, которые относятся к документам 
        /// </summary>
        /// <param name="claims"> Проверенные на дубликаты требования кредиторов </param>
        /// <param name="docs"> Судебные акты, загруженные с кодбук (за исключением добавленных в реестр судебных актов)</param>
        /// <returns>трбования кредиторов, которые относятся к актуальным судебным актам</returns>
        public List<CourtCreditorClaim> GetClaimsAttachedToDocs(List<CourtCreditorClaim> claims, List<CourtDocInfo> docs)
        {
            // Lookup of the given documents by Guid, checked against each claim's CasebookDocId.
            Dictionary<Guid, CourtDocInfo> docDictionary = docs.BuildDictionary();

            // Claims are removed from the caller's list in place, and that same list is returned.
            for (int i = 0; i < claims.Count; i ++)
            {
                CourtCreditorClaim claim = claims[i];
                if (!docDictionary.ContainsKey(claim.CasebookDocId))
                {
                    claims.RemoveAt(i);
                    // Stepping the index back after RemoveAt makes the next pass read the element
                    // that shifted into this slot.
                    i--;
                }
            }

            return claims;
        }
        
        /// <summary>
        /// Оставляет судебные акты, которым соответствуют переданные требования кредиторов. 
        /// </summary>
        /// <param name="claims"> Требования кредиторов </param>
        /// <param name="docs">Список загруженных с кодбук судебных актов (за исключением уже добавленных в реестр)</param>
        /// <returns> судебные акты, к которым относятся переданные требования </returns>
        public List<CourtDocInfo> GetCourtDocsByClaims(List<CourtCreditorClaim> claims, List<CourtDocInfo> docs)
        {
            // Only whether a document id exists matters, so the first claim per id is kept and
            // later ones are skipped instead of throwing on a duplicate key.
            Dictionary<Guid, CourtCreditorClaim> claimsDictionary = new Dictionary<Guid, CourtCreditorClaim>();
            foreach (CourtCreditorClaim claim in claims)
            {
                if (!claimsDictionary.ContainsKey(claim.CasebookDocId))
                {
                    claimsDictionary.Add(claim.CasebookDocId, claim);
                }
            }

            List<CourtDocInfo> resultDocs = new List<CourtDocInfo>();
            // Documents keep their input order. A document listed twice in docs is returned twice,
            // and a claim whose id matches no document adds nothing.
            foreach (CourtDocInfo doc in docs)
            {
                if (claimsDictionary.ContainsKey(doc.CaseBookDocId))
                {
                    resultDocs.Add(doc);
                }
            }
            return resultDocs;
        }

        public List<CourtCreditorClaim> GetClaimsWithContactData(IEnumerable<CourtCreditorClaim> availableClaims)
        {
            List<CourtCreditorClaim> result = new List<CourtCreditorClaim>();

            foreach (var creditorClaim in availableClaims)
            {
                // A claim passes with either INN or OGRN; only claims with both empty are left
                // out.
                if (!String.IsNullOrEmpty(creditorClaim.CreditorINN) || !String.IsNullOrEmpty(creditorClaim.CreditorOGRN))
                {
                    result.Add(creditorClaim);
                }
            }

            return result;
        }

        public List<CourtCreditorClaim> SaveCreditorClaims(IEnumerable<CourtCreditorClaim> claims)
        {
            var saved = new List<CourtCreditorClaim>();

            foreach (CourtCreditorClaim claim in claims)
            {
                try
                {
                    bool claimSaved = false;

                    // Claims with neither INN nor OGRN are checked for duplicates by creditor
                    // name. All others go through contact lookup by INN and OGRN.
                    if (string.IsNullOrEmpty(claim.CreditorINN) && string.IsNullOrEmpty(claim.CreditorOGRN))
                    {
                        claimSaved = SaveCreditorClaimWithoutInnOgrn(claim);
                    }
                    else
                    {
                        claimSaved = SaveCreditorClaimWithInnOgrn(claim);
                    }

                    if (claimSaved)
                    {
                        saved.Add(claim);
                    }
                }
                catch (Exception ex)
                {
                    // A failure on one claim is logged and the loop moves on, so the returned list
                    // holds only claims whose save returned true.
                    string errorMessage = string.Format("Ошибка при сохранении черновика требований. CaseBookID: {0}, Ошибка: {1}", claim.CasebookDocId, ex.Message);
                    _logger.Error(errorMessage, ex);
                }
            }

            return saved;
        }

        public void UpdateCourtDocsIsClaimsSavedValue(IEnumerable<CourtDocInfo> courtDocs, IEnumerable<CourtCreditorClaim> creditorClaims)
        {
            // GroupBy followed by First leaves one claim per document id, so ToDictionary cannot
            // throw on duplicate ids.
            var claimsDictionary = creditorClaims
                .GroupBy(cc => cc.CasebookDocId)
                .Select(r => r.First())
                .ToDictionary(cc => cc.CasebookDocId, cc => cc);

            foreach (var courtDoc in courtDocs)
            {
                // Documents with no claim in the given set are left untouched, both the flag and
                // the database row.
                if (!claimsDictionary.ContainsKey(courtDoc.CaseBookDocId)) continue;

                // The flag is set on every given document that has claims, even if the database
                // update below fails; that failure is only logged.
                courtDoc.IsClaimsSaved = true;
                
                try
                {
                    CourtDocumentsBO.UpdateCourtDocById(courtDoc);
                }
                catch (Exception ex)
                {
                    var errorMsg = string.Format("Ошибка при обновлении признака сохранённости черновиков требований у документа. CaseBookID: {0}.", courtDoc.CaseBookDocId);
                    _logger.Error(errorMsg, ex);
                }
            }
        }

        /// <summary>
        /// Создание записи контакта с ИНН/ОГРН, затем реестра, а потом требования 
        /// </summary>
        /// <param name="claim">требование кредитора</param>
        /// <returns> true - если требование успешно создано. </returns>
        private bool SaveCreditorClaimWithInnOgrn(CourtCreditorClaim claim)
        {
            var manProcId = claim.ManProcId;
            // hasError stays true only when both the contact and the registry record already
            // existed, and only then is a stored claim looked up. Creating either one sets it
            // false and skips that lookup.
            bool hasError = true;
            Guid? contactId = getContactIdByInnOgrn(claim);
            if (!contactId.HasValue)
            {
                contactId = CaseBookContactBO.CreateContactWithInnOgrn(claim);
                hasError = false;
            }

            // contactId always has a value here, either found or just created.
            Guid? registerRecordId = getCreditorRegisterRecordIdByContactId(contactId.Value, claim);
            if (!registerRecordId.HasValue)
            {
                registerRecordId = createRegisterRecord(contactId.Value, claim);
                hasError = false;
            }

            Guid? claimId = null;
            if (hasError)
            {
                // If a claim already exists with the same document, registry record, contact, sum
                // and proceeding, claimId gets a value and the method returns false without
                // creating a duplicate.
                claimId = getCreditorClaimIdByClaim(claim.CasebookDocId, registerRecordId.Value, contactId.Value, claim.ClaimSum, manProcId);
            }

            if (!claimId.HasValue)
            {
                CourtDocumentsDS documents = CourtDocumentsBO.GetCourtDocumentByManProcIdAndCaseBookId(claim.ManProcId, claim.CasebookDocId);
                // Without a court document for this proceeding and CaseBook id, no claim is
                // created and false is returned. Any contact or registry record created above
                // remains.
                if (documents.CourtDocuments.Count > 0)
                {
                    var courtDoc = CourtDocumentsBO.GetCourtDocInfo(documents.CourtDocuments[0]);
                    var docTypeName = courtDoc.Type.GetTypeNameById();
                    claimId = CaseBookCreditorClaimBO.CreateClaim(claim, registerRecordId.Value, courtDoc, docTypeName);
                    return true;
                }
            }

            return false;
        }

        /// <summary>
        /// Создание записи контакта без ИНН/ОГРН, затем реестра, а потом требования.
        /// 
        /// Нужен случай когда у документа представителя нет ИНН/ОГРН, наименование получаем с кодбук
        /// </summary>
        /// <returns> true - если требование успешно создано. </returns>
        private bool SaveCreditorClaimWithoutInnOgrn(CourtCreditorClaim claim)
        {
            // A claim already stored for this document and creditor name counts as a duplicate,
            // and false is returned before anything is created.
            CreditorRegistryDS creditorClaimsDs = CaseBookCreditorClaimBO.GetClaimByCaseBookDocAndCreditorName(claim.CasebookDocId, claim.CreditorName);
            if (creditorClaimsDs.CreditorClaim.Count > 0) return false;

            // This lookup uses only the CaseBook id, whereas the INN/OGRN path also filters by
            // proceeding.
            CourtDocumentsDS documents = CourtDocumentsBO.GetCourtDocumentByCaseBookId(claim.CasebookDocId);
            if (documents.CourtDocuments.Count == 0) return false;

            // A contact and registry row are created only once the court document is found.
            var contactId = CaseBookContactBO.CreateContactWithoutInnOgrn(claim);
            var registerRow = CaseBookCreditorRegistryBO.CreateRegistryFromCasebookData(claim, contactId);

            var courtDoc = CourtDocumentsBO.GetCourtDocInfo(documents.CourtDocuments[0]);
            var docTypeName = courtDoc.Type.GetTypeNameById();
            CaseBookCreditorClaimBO.CreateClaim(claim, registerRow, courtDoc, docTypeName);

            return true;
        }

        private Guid? getCreditorClaimIdByClaim(Guid caseBookDocId, Guid regRecId, Guid contactId, decimal claimSum, Guid manProcId)
        {
            CreditorRegistryDS claims = CaseBookCreditorClaimBO.GetClaimByCasebookInfo(caseBookDocId, regRecId, contactId, manProcId, claimSum);
            if (claims.CreditorClaim.Count > 0)
            {
                // When several rows match, only the first row's id is used.
                return claims.CreditorClaim[0].claim_id;
            }

            return null;
        }

        private Guid? getCreditorRegisterRecordIdByContactId(Guid contactId, CourtCreditorClaim claim)
        {
            var registerDS = CreditorRegistryBO.GetByManProcIdAndContactId(claim.ManProcId, contactId);
            if (registerDS.CreditorRegistry.Count > 0)
            {
                // A contact can hold several registry records in one proceeding. The one with the
                // claim's queue and part is chosen, and the first one if several match.
                var rows = registerDS.CreditorRegistry.Where(row => row.queue == claim.QueueNumber && row.part == claim.Part);
                if (rows.Any())
                {
                    return rows.First().registry_id;
                }
            }

            return null;
        }

        private Guid createRegisterRecord(Guid contactId, CourtCreditorClaim claim)
        {
            Guid registerRowId = CaseBookCreditorRegistryBO.CreateRegistryFromCasebookData(claim, contactId);
            return registerRowId;
        }

        private Guid? getContactIdByInnOgrn(CourtCreditorClaim claim)
        {
            var inn = claim.CreditorINN;
            var ogrn = claim.CreditorOGRN;

            // The first contact found by INN and OGRN is used.
            var result = ContactBO.ExistsByINNOGRN(inn, ogrn);
            if (result.Contact.Count > 0)
            {
                return result.Contact[0].contact_id;
            }

            return null;
        }

        private List<CourtCreditorClaim> GetCreditorClaims(string caseNumber)
        {
            // The service result is returned as it is after names are filled in place; no claims
            // are dropped here.
            var creditorClaims = _caseBookApiService.GetCourtCreditorClaims(caseNumber);

            foreach (var creditorClaim in creditorClaims)
            {
                GetCreditorInfoFromMimelio(creditorClaim);
            }

            return creditorClaims;
        }

        private void GetCreditorInfoFromMimelio(CourtCreditorClaim courtCreditorClaim)
        {
            // Only claims with both INN and OGRN are looked up; all others are left unchanged.
            if(courtCreditorClaim != null && 
                !String.IsNullOrEmpty(courtCreditorClaim.CreditorINN) && !String.IsNullOrEmpty(courtCreditorClaim.CreditorOGRN)
            )
            {
                var searchOptions = new SearchOptions();
                searchOptions.INN = courtCreditorClaim.CreditorINN;
                searchOptions.OGRN = courtCreditorClaim.CreditorOGRN;

                try
                {
                    // The search is by INN, and the results are then narrowed to the exact INN and
                    // OGRN pair, so a result that shares only the INN is ignored.
                    var resultFromMimelio = _contactApi.SearchContragents(courtCreditorClaim.CreditorINN, searchOptions).ToList();
                    if (resultFromMimelio.Count > 0)
                    {
                        var resultByINNOGRN = resultFromMimelio.FirstOrDefault(r => r.inn == courtCreditorClaim.CreditorINN && r.ogrn == courtCreditorClaim.CreditorOGRN);
                        if(resultByINNOGRN != null)
                        {
                            // Both names are overwritten from the found contragent, replacing
                            // whatever the claim held before.
                            courtCreditorClaim.CreditorShortName = resultByINNOGRN.stitle;
                            courtCreditorClaim.CreditorName = resultByINNOGRN.title;
                        }
                    }
                }
                catch (Exception ex)
                {
                    // Search failures are logged and swallowed, leaving the claim's names
                    // unchanged so the download carries on.
                    var errorMessage = string.Format("Не удалось получить наименование организации с пробили по ИНН ({0}) и ОГРН ({1})", courtCreditorClaim.CreditorINN, courtCreditorClaim.CreditorOGRN);
                    _logger.Error(errorMessage, ex);
                }
            }
        }
    }
}
