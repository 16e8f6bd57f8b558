/*
 * Builds the data for an HTML-template document that lists one creditor's claims from the registry
 * for a territory development fund. The constructor loads the creditor's claims for the procedure,
 * the buildings those claims point to and the creditor's contact row. It then names the output
 * file and creates the path generator, which may prompt for a save location straight away.
 * GetStaticDataForDocument later supplies the debtor, manager and manager-type data, and
 * GetItemsDataForDocument supplies the single creditor item. Both read the datasets and contact
 * row that the constructor filled.
 */
using GARTARO.Data.CS.Documents.HtmlToDocument.Base;
using GARTARO.Data.CS.Documents.HtmlToDocument.Interface;
using GARTARO.Data.CS.PassportDocument;
using OBVEVO.Common;
using OBVEVO.Data;
using OBVEVO.Data.BO;
using OBVEVO.Domain.Debtor.DebtorData;
using OBVEVO.Domain.PassportDocument;
using OBVEVO.Domain.RegistryBuilding.ExtractFund;
using System;
using System.Collections.Generic;
using System.Linq;

namespace GARTARO.Data.CS.BuildingDeveloper.Document
{
    /// <summary>
    /// Class that controls the HTML-template of the document that extracts data from Building registry for Fund of territories development
    /// </summary>
    public class ExtractFundController : BaseHtmlContentController<ExtractFundStaticData, ExtractFundCreditorData>
    {
        /// <summary>
        /// Holds every claim of the creditor in the procedure. buildingClaimRows and
        /// monetaryClaimRows filter it again on each access, so it must be filled before either is
        /// read.
        /// </summary>
        protected CreditorRegistryDS creditorRegistryDS = new CreditorRegistryDS();
        /// <summary>
        /// Collects the rows of each distinct building referenced by the creditor's claims, used to
        /// attach building details to each building claim.
        /// </summary>
        protected BuildingDS buildingDS = new BuildingDS();
        protected ContactDS.ContactRow creditorRow;
        protected string creditorFullName = string.Empty;
        protected bool isPerson = false;
        public readonly ProcedureFilePathGenerator pathGenerator;

        /// <summary>
        /// Constructor of the document controller that extracts data from Building registry for Fund of territories development
        /// </summary>
        /// <param name="creditorId">Creditor id</param>
        /// <param name="manProcId">Manager procedure id</param>
        /// <param name="saveInFM">Whether to save file in FileManager</param>
        /// <param name="destExt">Destination file extention</param>
        public ExtractFundController(Guid creditorId, Guid manProcId, bool saveInFM, string destExt = ".doc")
            : base(manProcId)
        {
            // Claims must be loaded first, because the building loop below reads
            // buildingClaimRows, which filters this dataset.
            CreditorClaimBO.GetAllClaimsByCreditorID(manProcId, creditorId, creditorRegistryDS);
            // Grouping by building_id fetches each building once, even when several claims point
            // to it. Claims without a building are skipped.
            foreach (var buildingClaimRow in buildingClaimRows.Where(r => !r.Isbuilding_idNull()).GroupBy(r => r.building_id))
            {
                buildingDS.Merge(BuildingBO.GetById(buildingClaimRow.Key));
            }

            creditorRow = OBVEVO.Data.BO.ContactBO.GetById(creditorId).Contact.FirstOrDefault();
            // Without the contact row no name, passport or address can be filled, so construction
            // stops here.
            if (creditorRow == null)
                throw new Exception("Кредитор не найден!");

            creditorFullName = ContactBO.GetFullName(creditorRow);
            isPerson = creditorRow.type_id == DBCommon.GetGuid(DBCommon.ContactType.Person);
            // Organisations use the stored short name or, when it is null or empty, one derived
            // from lastname. Persons then override this with a name built from their first, middle
            // and last names.
            var creditorShortname = creditorRow.IsshortnameNull() || string.IsNullOrEmpty(creditorRow.shortname)
                ? StringUtils.GetOrganizationShortName(creditorRow.lastname)
                : creditorRow.shortname;
            if (isPerson)
                creditorShortname = StringUtils.ShortName(creditorRow.firstname, creditorRow.middlename, creditorRow.lastname);

            // Dots are removed from the short name before it is put into the file name.
            var fileName = string.Format("Выписка из РТК для Фонда развития территорий для кредитора {0}", creditorShortname.Replace(".", string.Empty));
            // Created last because it needs the finished file name. With saveInFM set, it opens a
            // save dialog during construction.
            this.pathGenerator = new ProcedureFilePathGenerator(fileName, "", manProcId, destExt, saveInFM);
        }

        /// <summary>
        /// True when there are queue-10 claims and two or more building claims, the case in which
        /// GetExtractFundCreditorData attaches the monetary claims to no building. For example,
        /// three building claims and one queue-10 claim give true.
        /// </summary>
        public bool HasNotRecognizedMonetaryClaims => monetaryClaimRows.Any() && buildingClaimRows.Count() > 1;
        

        /// <summary>
        /// Gets the PathGenerator
        /// </summary>
        public override IDocumentPathGenerator PathGenerator => pathGenerator;

        /// <summary>
        /// Gets claims linked with buildings
        /// </summary>
        protected IEnumerable<CreditorRegistryDS.CreditorClaimRow> buildingClaimRows => creditorRegistryDS.CreditorClaim.Where(c => CreditorClaimBO.IsQueueBuildings(c._queue));

        /// <summary>
        /// Claims whose _queue equals 10, evaluated anew on every access.
        /// </summary>
        protected IEnumerable<CreditorRegistryDS.CreditorClaimRow> monetaryClaimRows => creditorRegistryDS.CreditorClaim.Where(c => 10 == c._queue);

        private ExtractFundStaticData GetExtractFundStaticData()
        {
            return new ExtractFundStaticData()
            {
                Debtor = GetDebtorInfo(),
                Manager = GetManagerInfo(),
                ManagerType = GetProcedureInfo()
            };
        }

        private ExtractFundCreditorData GetExtractFundCreditorData()
        {
            var passport = PassportHelper.FillByContact(new PassportInfo(), creditorRow);
            // The passport type name comes from the account category row found by passport_id. It
            // stays null when the contact has no passport_id or no category row is returned.
            string passportType = null;
            if (!creditorRow.Ispassport_idNull())
            {
                var accountCategoryDB = OBVEVO.Data.BO.AccountCategoryBO.GetById(creditorRow.passport_id);
                passportType = accountCategoryDB.AccountCategory.FirstOrDefault()?.category_name;
            }

            var result = new ExtractFundCreditorData
            {
                CreditorName = creditorFullName,
                IsPerson = isPerson,
                PassportType = passportType,
                Passport = passport,
                AddressFact  = StringUtils.Address(creditorRow.post_index, creditorRow.country, creditorRow.region1, creditorRow.city, creditorRow.a_address),
                AddressPost = StringUtils.Address(creditorRow.post_index2, creditorRow.country2, creditorRow.region2, creditorRow.city2, creditorRow.a_address2),
                Email = creditorRow.IsemailNull() ? string.Empty : creditorRow.email
            };
            // Creates one entry per building claim row, not per building, so two claims on the
            // same building give two entries.
            result.BuildingClaims = buildingClaimRows.Select(GetExtractFundBuildingClaim).ToList();
            // Monetary claims are attached only when there is exactly one building claim. With
            // none or several, they are left out of the item, and HasNotRecognizedMonetaryClaims
            // reports the several case.
            if(result.BuildingClaims.Count == 1)
            {
                result.BuildingClaims.First().MonetaryClaims = monetaryClaimRows.Select(c => c.ToExtractFundClaim()).ToList();
                
            }
            return result;
        }

        #region BaseHtmlContentController implementation

        /// <summary>
        /// Gets debtor data
        /// </summary>
        public DebtorFullInfo GetDebtorInfo()
        {
            return DeptorBO.GetDebtorInfo(debtorRow);
        }

        /// <summary>
        /// Gets manager data
        /// </summary>
        public OBVEVO.Domain.Manager.ManagerData.ManagerFullInfo GetManagerInfo()
        {
            return ManagerBO.GetManagerInfo(managerRow);
        }

        /// <summary>
        /// Gets procedure type
        /// </summary>
        public string GetProcedureInfo()
        {
            return GetProcedureType(manProcRow.procedure_id);
        }

        /// <summary>
        /// Maps the procedure's type to the manager-type label shown in the document. The
        /// observation types, the competitive and absent-debtor types, the external management
        /// types, and debt restructuring with property realization each share a label. Any other
        /// type falls back to the competitive label.
        /// </summary>
        private string GetProcedureType(Guid procId)
        {
            var procedureType = DBCommon.GetProcedureType(procId, null);
            switch (procedureType)
            {
                case DBCommon.ManagerProcedureType.Observation:
                case DBCommon.ManagerProcedureType.ObservationNew:
                    return "Временный";

                case DBCommon.ManagerProcedureType.CompetitiveProceedings:
                case DBCommon.ManagerProcedureType.CompetitiveProceedingsNew:
                case DBCommon.ManagerProcedureType.AbsentDebtorNew:
                    return "Конкурсный";

                case DBCommon.ManagerProcedureType.ExternalManagement:
                case DBCommon.ManagerProcedureType.ExternalManagementNew:
                    return "Внешний";

                case DBCommon.ManagerProcedureType.DebtRestructuring:
                case DBCommon.ManagerProcedureType.PropertyRealization:
                    return "Финансовый";

                default:
                    return "Конкурсный";
            }
        }

        /// <summary>
        /// Gets static document data
        /// </summary>
        public override ExtractFundStaticData GetStaticDataForDocument()
        {
            return GetExtractFundStaticData();
        }

        /// <summary>
        /// Gets items data for document
        /// </summary>
        public override ExtractFundCreditorData[] GetItemsDataForDocument()
        {
            // Each document holds exactly one item, the creditor passed to the constructor.
            return new ExtractFundCreditorData[] { GetExtractFundCreditorData() };
        }

        #endregion

        private ExtractFundBuildingClaim GetExtractFundBuildingClaim(CreditorRegistryDS.CreditorClaimRow claimRow)
        {
            // The building is null when the claim has no building_id or its building was not
            // loaded into buildingDS.
            return claimRow.ToExtractFundBuildingClaim(claimRow.Isbuilding_idNull() ? null : buildingDS.Building.FirstOrDefault(b => b.building_id == claimRow.building_id));
        }
    }
}
