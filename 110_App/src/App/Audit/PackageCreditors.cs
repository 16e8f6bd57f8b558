/*
 * Gathers one debtor's claims for a trade and shapes them into the payload and creditor data that
 * the base builder exports. The constructor does all the loading: it fills the claim register,
 * merges building data for the accounts of payable claims, loads the debtor contact and prepares
 * the export dialog, so GetPayload and GetCreditorData only read that state. Payable claims are
 * rows whose status passes IsCodeOneHundred, and capital claims are rows with status 10; both are
 * re-queried from the register on every use.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using Accounts;
using AmaCore;
using App.Data4;
using App.Data5;
using App.DebtDialogs;
using App.Dialogs2;
using App.Reports;
using App.Resources;
using AppointmentSync;
using CreditorRegistry;
using DataAccess;
using OBVEVO.Domain.Debtor.DebtorData;
using OBVEVO.Domain.Manager.ManagerData;
using OBVEVO.Domain.PassportDocument;
using OBVEVO.Domain.RegistryBuilding.ExtractFund;

namespace App.Audit
{
    public partial class CreditorExtractBuilder : CreditorBuilderBase<CreditorPayload, ExtractFundCreditorData>
    {
        /// <summary>
        /// Built last in the constructor; its name is derived from the debtor, and it also serves
        /// as the formula resolver.
        /// </summary>
        public readonly ExportFileDialog exportDialog;

        protected CreditorRegistryDataSet claimRegister;
        protected CreditorRegistry.h buildingClaimSet;
        protected BankContactCollection.ContactRow debtor;
        protected String creditorName;
        protected bool isPerson;

        public CreditorExtractBuilder(Guid debtorId, Guid tradeId, bool treatedAsMessageSend, string extension = ".doc") : base(tradeId)
        {
            claimRegister = new CreditorRegistryDataSet();
            buildingClaimSet = new CreditorRegistry.h();
            creditorName = String.Empty;

            // Must run first, because GetPayableClaims below reads the rows this fills.
            AmountQueries.FetchEntity(tradeId, debtorId, claimRegister);
            // Only rows with column 39 set contribute, and grouping by AccountId merges each
            // account's logged data once even when several claims share that account.
            foreach (var currentDebtorClaimEntity in
                GetPayableClaims.Where(entity => !entity.IsColumn39Null()).GroupBy(entity => entity.AccountId))
            {
                buildingClaimSet.Merge(EntryStore.LoadLogged(currentDebtorClaimEntity.Key));
            }

            debtor = AddressRepository.LoadByKey(debtorId, null, null).A.FirstOrDefault();
            // A missing debtor contact aborts construction with an exception.
            if (debtor == null)
            {
                throw new Exception(StringTable.ceo());
            }

            creditorName = AddressRepository.FormatWithParts(debtor);
            isPerson = debtor.a == RecordHelper.GetEnumGuid(RecordHelper.CreditorGroup.Person2);

            // Uses x unless Bv() is true or x is empty, in which case it uses b with abbreviations
            // expanded; persons instead get initials built from B, C and b.
            String formatedManagerName = debtor.Bv() || String.IsNullOrEmpty(debtor.x)
                ? TextUtils.ExpandAbbreviations(debtor.b) : debtor.x;
            if (isPerson)
            {
                formatedManagerName = TextUtils.FormatNameInitials(debtor.B, debtor.C, debtor.b);
            }

            // The fragment returned by BJ() is removed from the name before it is formatted into
            // the file name.
            String excelTemplateName = String.Format(StringTable.ceP(), formatedManagerName.Replace(StringTable.BJ(), string.Empty));
            this.exportDialog = new ExportFileDialog(excelTemplateName, StringTable.ao(), tradeId, extension, treatedAsMessageSend);
        }

        /// <summary>
        /// True only when capital claims exist and there are at least two payable rows; rows are
        /// counted, not distinct accounts.
        /// </summary>
        public bool HasMultipleBuildings
        {
            get
            {
                if (!this.GetCapitalClaims.Any())
                {
                    return false;
                }

                // Two MoveNext calls stop after the second row, so with one payable row the second
                // call returns false and the result is false.
                IEnumerator<CreditorRegistryDataSet.CreditorRegistryRow> payableClaims = this.GetPayableClaims.GetEnumerator();
                return payableClaims.MoveNext() && payableClaims.MoveNext();
            }
        }

        #region overrides
        
        public override IFormulaResolver GetSheetColumn
        {
            get { return this.exportDialog; }
        }
        #endregion

        protected IEnumerable<CreditorRegistryDataSet.CreditorRegistryRow> GetPayableClaims
        {
            get { return this.claimRegister.a.Where(entity => AmountQueries.IsCodeOneHundred(entity.StatusCode)); }
        }

        protected IEnumerable<CreditorRegistryDataSet.CreditorRegistryRow> GetCapitalClaims
        {
            get { return this.claimRegister.a.Where(entity => 10 == entity.StatusCode); }
        }

        private CreditorPayload BuildPayload()
        {
            return new CreditorPayload
                       {
                           Debtor = this.GetDebtorInfo(),
                           Manager = this.G(),
                           ManagerType = this.g()
                       };
        }

        private ExtractFundCreditorData BuildCreditorData()
        {
            var ydPassportInfo = PassportInfoMapper.ApplyTo(new PassportInfo(), debtor);
            
            String ydPasportType = null;
            // Passport type stays null when Bo() is true or when the record has no groups.
            if (!debtor.Bo())
            {
                ydPasportType = RecordRepository.LoadRecordById(debtor.U).Groups.FirstOrDefault()?.GroupName;
            }

            var ydCreditor = new ExtractFundCreditorData
            {
                CreditorName = creditorName,
                
                IsPerson = isPerson,
                PassportType = ydPasportType,
                Passport = ydPassportInfo,
                
                AddressFact = TextUtils.JoinAddressParts(debtor.F, debtor.Z, debtor.f, debtor.G, debtor.g, false),
                AddressPost = TextUtils.JoinAddressParts(debtor.S, debtor.z, debtor.s, debtor.T, debtor.X, false),
                
                Email = debtor.Bn() ? string.Empty : debtor.t,
            };
            
            // One building claim per payable row, in register order.
            ydCreditor.BuildingClaims =
                this.GetPayableClaims.Select(this.MapBuildingClaim).ToList();

            // Capital claims are attached only when there is exactly one building claim; with two
            // or more buildings, none of them receive monetary claims.
            if (ydCreditor.BuildingClaims.Count == 1)
            {
                ydCreditor.BuildingClaims.First().MonetaryClaims =
                    GetCapitalClaims.Select(ExtractFundMapping.ToClaim).ToList();
            }
            
            return ydCreditor;
        }

        public DebtorFullInfo GetDebtorInfo()
        {
            return DebtorRepository.BuildDebtorFullInfo(base.ahzu);
        }

        #region overrides

        /// <summary>
        /// Several ownership types share ceQ(), which is also the fallback for any type not listed.
        /// </summary>
        private String GetParticipantName(Guid debtorTypeId)
        {
            switch (RecordHelper.FindAssetType(debtorTypeId, null))
            {
                case RecordHelper.OwnershipType2.A: 
                case RecordHelper.OwnershipType2.C:
                    
                    return StringTable.cep();

                case RecordHelper.OwnershipType2.Secondary:
                case RecordHelper.OwnershipType2.Primary: 

                    return StringTable.ceQ();

                case RecordHelper.OwnershipType2.B:
                case RecordHelper.OwnershipType2.D:

                    return StringTable.ceq();

                case RecordHelper.OwnershipType2.b: 
                case RecordHelper.OwnershipType2.d:
                    
                    return StringTable.ceQ();

                case RecordHelper.OwnershipType2.E:
                case RecordHelper.OwnershipType2.e:

                    return StringTable.ceR();

                default: return StringTable.ceQ();
            }
        }

        /// <summary>
        /// Always a one-element array, since this builder describes a single creditor.
        /// </summary>
        public override ExtractFundCreditorData[] GetCreditorData()
        {
            return new[]
                       {
                           this.BuildCreditorData()
                       };
        }

        public override CreditorPayload GetPayload()
        {
            return this.BuildPayload();
        }
        #endregion

        /// <summary>
        /// Matches building data by AccountId; payable rows whose column 39 was null took no part
        /// in the merge, so buildingClaim can be null unless another row of the same account
        /// supplied it.
        /// </summary>
        private ExtractFundBuildingClaim MapBuildingClaim(CreditorRegistryDataSet.CreditorRegistryRow debtorClaim)
        {
            var buildingClaim = this.buildingClaimSet.A.FirstOrDefault(x => x.A == debtorClaim.AccountId);
            return ExtractFundMapping.ToBuildingClaim(debtorClaim, buildingClaim);
        }
    }
    #region help class
    /// <summary>
    /// JsonProperty attributes fix the serialized names to debtor, manager and managerType.
    /// </summary>
    public class CreditorPayload
    {
        private DebtorFullInfo debtor;

        [Newtonsoft.Json.JsonProperty("debtor")]
        public DebtorFullInfo Debtor
        {
            get { return debtor; }
            set { debtor = value; }
        }

        private ManagerFullInfo manager;

        [Newtonsoft.Json.JsonProperty("manager")]
        public ManagerFullInfo Manager
        {
            get { return manager; }
            set { manager = value; }
        }

        private String managerType;

        [Newtonsoft.Json.JsonProperty("managerType")]
        public String ManagerType
        {
            get { return managerType; }
            set { managerType = value; }
        }
    }
    #endregion
}
