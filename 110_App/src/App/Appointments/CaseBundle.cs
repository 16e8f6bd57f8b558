/*
 * Holds one bundle of case data: many data objects, most paired with a Guid-keyed dictionary whose
 * value type is a row type nested in that object's type, plus three Guid identifiers and the
 * current user. The constructor gives every container an empty instance, so any property can be
 * read without a null check until a setter replaces it. The properties only store and return
 * values, with no validation. DeepCopy builds a fresh bundle, merges each data object into it, and
 * copies the identifiers and the DeclensionInfos entries.
 */
namespace App.Appointments
{
    using App.Data4;
    using App.Messages;
    using CreditorRegistry;
    using DataSync;
    using OBVEVO.Domain.Declension;
    using System;
    using System.Collections.Generic;
    using System.Data;
    using System.Runtime.InteropServices;

    /// <summary>
    /// ComVisible(true) exposes the class and its public members to COM clients. The public
    /// parameterless constructor below is what lets those clients create it.
    /// </summary>
    [ComVisible(true)]
    public class CaseBundle
    {
        /// <summary>
        /// Stays Guid.Empty until assigned, because the constructor never sets it. DeepCopy carries
        /// it over unchanged, so a copy and its source report the same Id.
        /// </summary>
        private Guid id;
        /// <summary>
        /// Also Guid.Empty by default and copied as-is by DeepCopy. Nothing in this class relates
        /// it to Id or SessionId.
        /// </summary>
        private Guid parentId;
        private Guid sessionId;
        /// <summary>
        /// Left null by the constructor. DeepCopy gives the copy the same value and does not clone
        /// it.
        /// </summary>
        private GARTARO.Domain.User currentUser;
        /// <summary>
        /// Each data-object field below is created empty by the constructor and merged in DeepCopy.
        /// Each Records field is a Guid-keyed dictionary that nothing in this class fills or checks
        /// against its data object.
        /// </summary>
        private ManagerProcedureDataSet demandData;
        private ManagerProcedureTeamDataSet arbitrationData;
        private Dictionary<Guid, ManagerProcedureTeamDataSet.TeamRow> arbitrationRecords;
        private DebtorTable claimData;
        private ReportDataSet reportData;
        private AccountSet noticeData;
        private Dictionary<Guid, AccountSet.AccountEntry> noticeRecords;
        private BankContactCollection invoiceData;
        private Dictionary<Guid, BankContactCollection.ContactRow> invoiceRecords;
        private DataSync.ProcedureDataSet debtData;
        private Dictionary<Guid, DataSync.ProcedureDataSet.DebtRecord> debtRecords;
        private LotDataSet lotData;
        private Dictionary<Guid, LotDataSet.LotRecord> lotRecords;
        private AccountDataSet paymentData;
        private Dictionary<Guid, AccountDataSet.AccountRow> paymentRecords;
        /// <summary>
        /// A second dictionary over the PaymentData type, typed to its GroupRow rows rather than
        /// AccountRow, so payments have two record dictionaries.
        /// </summary>
        private Dictionary<Guid, AccountDataSet.GroupRow> paymentScheduleRecords;
        private CreditorRegistryDataSet creditorData;
        private HearingDataSet hearingData;
        private Dictionary<Guid, HearingDataSet.HearingRecord> hearingRecords;
        private ItemGroup tradeData;
        private Dictionary<Guid, ItemGroup.AssetCategoryRow> tradeRecords;
        private DebtAccount managerData;
        private DebtorsDataSet orderData;
        private Dictionary<Guid, DebtorsDataSet.DebtorsRow> orderRecords;
        private RecordSet3 sessionData;
        private Dictionary<Guid, RecordSet3.RecordRow> sessionRecords;
        private CourtDataSet courtData;
        private IncomingMailDataSet bankData;
        private Dictionary<Guid, IncomingMailDataSet.IncomingMailRow> bankRecords;
        private MailOutDataSet contractData;
        private Dictionary<Guid, MailOutDataSet.MailOutRow> contractRecords;
        private ChangeSet collateralData;
        private Dictionary<Guid, ChangeSet.ChangeRow> collateralRecords;
        private VehicleDataSet vehicleData;
        private ReferenceDataSet referenceData;
        /// <summary>
        /// Its type converts to DataSet, which DeepCopy relies on when it casts before merging.
        /// </summary>
        private GARTARO.EFRSB.DB.Datasets.EfrsbDemandDS efrsbDemandData;
        /// <summary>
        /// The only dictionary DeepCopy fills. Its values are not rows of any data object here, and
        /// its entries are copied key by key.
        /// </summary>
        private Dictionary<Guid, DeclensionFIOInfo> declensionInfos;
        private Reporting2.ProcedureDataSet procedureData;
        private DocumentDataSet documentData;
        private Dictionary<Guid, DocumentDataSet.DocumentRecord> documentRecords;

        /// <summary>
        /// Creates an empty instance for every data object and dictionary, and leaves the three
        /// Guid fields at Guid.Empty and CurrentUser null. DeepCopy depends on this, because it
        /// merges into the containers made here instead of allocating its own. A container left out
        /// here would be null in every copy, and its Merge call would throw NullReferenceException.
        /// </summary>
        public CaseBundle()
        {
            // Goes through the setters, which only store the value, so the effect is the same as
            // assigning the fields directly.
            this.DemandData = new ManagerProcedureDataSet();
            this.ArbitrationData = new ManagerProcedureTeamDataSet();
            this.ArbitrationRecords = new Dictionary<Guid, ManagerProcedureTeamDataSet.TeamRow>();
            this.ClaimData = new DebtorTable();
            this.ReportData = new ReportDataSet();
            this.NoticeData = new AccountSet();
            this.NoticeRecords = new Dictionary<Guid, AccountSet.AccountEntry>();
            this.InvoiceData = new BankContactCollection();
            this.InvoiceRecords = new Dictionary<Guid, BankContactCollection.ContactRow>();
            this.DebtData = new DataSync.ProcedureDataSet();
            this.DebtRecords = new Dictionary<Guid, DataSync.ProcedureDataSet.DebtRecord>();
            this.LotData = new LotDataSet();
            this.LotRecords = new Dictionary<Guid, LotDataSet.LotRecord>();
            this.PaymentData = new AccountDataSet();
            this.PaymentRecords = new Dictionary<Guid, AccountDataSet.AccountRow>();
            this.PaymentScheduleRecords = new Dictionary<Guid, AccountDataSet.GroupRow>();
            this.CreditorData = new CreditorRegistryDataSet();
            this.HearingData = new HearingDataSet();
            this.HearingRecords = new Dictionary<Guid, HearingDataSet.HearingRecord>();
            this.TradeData = new ItemGroup();
            this.TradeRecords = new Dictionary<Guid, ItemGroup.AssetCategoryRow>();
            this.ManagerData = new DebtAccount();
            this.OrderData = new DebtorsDataSet();
            this.OrderRecords = new Dictionary<Guid, DebtorsDataSet.DebtorsRow>();
            this.SessionData = new RecordSet3();
            this.SessionRecords = new Dictionary<Guid, RecordSet3.RecordRow>();
            this.CourtData = new CourtDataSet();
            this.BankData = new IncomingMailDataSet();
            this.BankRecords = new Dictionary<Guid, IncomingMailDataSet.IncomingMailRow>();
            this.ContractData = new MailOutDataSet();
            this.ContractRecords = new Dictionary<Guid, MailOutDataSet.MailOutRow>();
            this.CollateralData = new ChangeSet();
            this.CollateralRecords = new Dictionary<Guid, ChangeSet.ChangeRow>();
            this.VehicleData = new VehicleDataSet();
            this.ReferenceData = new ReferenceDataSet();
            this.EfrsbDemandData = new GARTARO.EFRSB.DB.Datasets.EfrsbDemandDS();
            this.DeclensionInfos = new Dictionary<Guid, DeclensionFIOInfo>();
            this.ProcedureData = new Reporting2.ProcedureDataSet();
            this.DocumentData = new DocumentDataSet();
            this.DocumentRecords = new Dictionary<Guid, DocumentDataSet.DocumentRecord>();
        }

        /// <summary>
        /// No check is made, so any Guid, including Guid.Empty, is stored.
        /// </summary>
        public Guid Id
        {
            get
            {
                return this.id;
            }
            set
            {
                this.id = value;
            }
        }

        public Guid ParentId
        {
            get
            {
                return this.parentId;
            }
            set
            {
                this.parentId = value;
            }
        }

        public Guid SessionId
        {
            get
            {
                return this.sessionId;
            }
            set
            {
                this.sessionId = value;
            }
        }

        /// <summary>
        /// Null is accepted, and DeepCopy passes whatever is stored to the copy.
        /// </summary>
        public GARTARO.Domain.User CurrentUser
        {
            get
            {
                return this.currentUser;
            }
            set
            {
                this.currentUser = value;
            }
        }

        /// <summary>
        /// DeepCopy passes each data-object property of the source to Merge, so whatever a setter
        /// stores here is what gets merged into a copy.
        /// </summary>
        public ManagerProcedureDataSet DemandData
        {
            get
            {
                return this.demandData;
            }
            set
            {
                this.demandData = value;
            }
        }

        public ManagerProcedureTeamDataSet ArbitrationData
        {
            get
            {
                return this.arbitrationData;
            }
            set
            {
                this.arbitrationData = value;
            }
        }

        /// <summary>
        /// Nothing in this class adds to this dictionary or ties its rows to ArbitrationData.
        /// DeepCopy does not copy it, so a copy starts with it empty.
        /// </summary>
        public Dictionary<Guid, ManagerProcedureTeamDataSet.TeamRow> ArbitrationRecords
        {
            get
            {
                return this.arbitrationRecords;
            }
            set
            {
                this.arbitrationRecords = value;
            }
        }

        public DebtorTable ClaimData
        {
            get
            {
                return this.claimData;
            }
            set
            {
                this.claimData = value;
            }
        }

        public ReportDataSet ReportData
        {
            get
            {
                return this.reportData;
            }
            set
            {
                this.reportData = value;
            }
        }

        public AccountSet NoticeData
        {
            get
            {
                return this.noticeData;
            }
            set
            {
                this.noticeData = value;
            }
        }

        public Dictionary<Guid, AccountSet.AccountEntry> NoticeRecords
        {
            get
            {
                return this.noticeRecords;
            }
            set
            {
                this.noticeRecords = value;
            }
        }

        public BankContactCollection InvoiceData
        {
            get
            {
                return this.invoiceData;
            }
            set
            {
                this.invoiceData = value;
            }
        }

        public Dictionary<Guid, BankContactCollection.ContactRow> InvoiceRecords
        {
            get
            {
                return this.invoiceRecords;
            }
            set
            {
                this.invoiceRecords = value;
            }
        }

        /// <summary>
        /// Its type comes from the DataSync namespace and is not the Reporting2 type behind
        /// ProcedureData, even though both types share a short name.
        /// </summary>
        public DataSync.ProcedureDataSet DebtData
        {
            get
            {
                return this.debtData;
            }
            set
            {
                this.debtData = value;
            }
        }

        public Dictionary<Guid, DataSync.ProcedureDataSet.DebtRecord> DebtRecords
        {
            get
            {
                return this.debtRecords;
            }
            set
            {
                this.debtRecords = value;
            }
        }

        public LotDataSet LotData
        {
            get
            {
                return this.lotData;
            }
            set
            {
                this.lotData = value;
            }
        }

        public Dictionary<Guid, LotDataSet.LotRecord> LotRecords
        {
            get
            {
                return this.lotRecords;
            }
            set
            {
                this.lotRecords = value;
            }
        }

        public AccountDataSet PaymentData
        {
            get
            {
                return this.paymentData;
            }
            set
            {
                this.paymentData = value;
            }
        }

        public Dictionary<Guid, AccountDataSet.AccountRow> PaymentRecords
        {
            get
            {
                return this.paymentRecords;
            }
            set
            {
                this.paymentRecords = value;
            }
        }

        /// <summary>
        /// Holds GroupRow values, while PaymentRecords holds AccountRow values. Both are typed
        /// against the same AccountDataSet, and DeepCopy copies neither.
        /// </summary>
        public Dictionary<Guid, AccountDataSet.GroupRow> PaymentScheduleRecords
        {
            get
            {
                return this.paymentScheduleRecords;
            }
            set
            {
                this.paymentScheduleRecords = value;
            }
        }

        public CreditorRegistryDataSet CreditorData
        {
            get
            {
                return this.creditorData;
            }
            set
            {
                this.creditorData = value;
            }
        }

        public HearingDataSet HearingData
        {
            get
            {
                return this.hearingData;
            }
            set
            {
                this.hearingData = value;
            }
        }

        public Dictionary<Guid, HearingDataSet.HearingRecord> HearingRecords
        {
            get
            {
                return this.hearingRecords;
            }
            set
            {
                this.hearingRecords = value;
            }
        }

        public ItemGroup TradeData
        {
            get
            {
                return this.tradeData;
            }
            set
            {
                this.tradeData = value;
            }
        }

        public Dictionary<Guid, ItemGroup.AssetCategoryRow> TradeRecords
        {
            get
            {
                return this.tradeRecords;
            }
            set
            {
                this.tradeRecords = value;
            }
        }

        /// <summary>
        /// Another data object with no companion dictionary. DeepCopy still merges it like the
        /// others.
        /// </summary>
        public DebtAccount ManagerData
        {
            get
            {
                return this.managerData;
            }
            set
            {
                this.managerData = value;
            }
        }

        public DebtorsDataSet OrderData
        {
            get
            {
                return this.orderData;
            }
            set
            {
                this.orderData = value;
            }
        }

        public Dictionary<Guid, DebtorsDataSet.DebtorsRow> OrderRecords
        {
            get
            {
                return this.orderRecords;
            }
            set
            {
                this.orderRecords = value;
            }
        }

        public RecordSet3 SessionData
        {
            get
            {
                return this.sessionData;
            }
            set
            {
                this.sessionData = value;
            }
        }

        public Dictionary<Guid, RecordSet3.RecordRow> SessionRecords
        {
            get
            {
                return this.sessionRecords;
            }
            set
            {
                this.sessionRecords = value;
            }
        }

        /// <summary>
        /// The constructor gives this an empty instance, and DeepCopy merges it. No dictionary is
        /// paired with it.
        /// </summary>
        public CourtDataSet CourtData
        {
            get
            {
                return this.courtData;
            }
            set
            {
                this.courtData = value;
            }
        }

        public IncomingMailDataSet BankData
        {
            get
            {
                return this.bankData;
            }
            set
            {
                this.bankData = value;
            }
        }

        public Dictionary<Guid, IncomingMailDataSet.IncomingMailRow> BankRecords
        {
            get
            {
                return this.bankRecords;
            }
            set
            {
                this.bankRecords = value;
            }
        }

        public MailOutDataSet ContractData
        {
            get
            {
                return this.contractData;
            }
            set
            {
                this.contractData = value;
            }
        }

        public Dictionary<Guid, MailOutDataSet.MailOutRow> ContractRecords
        {
            get
            {
                return this.contractRecords;
            }
            set
            {
                this.contractRecords = value;
            }
        }

        public ChangeSet CollateralData
        {
            get
            {
                return this.collateralData;
            }
            set
            {
                this.collateralData = value;
            }
        }

        public Dictionary<Guid, ChangeSet.ChangeRow> CollateralRecords
        {
            get
            {
                return this.collateralRecords;
            }
            set
            {
                this.collateralRecords = value;
            }
        }

        public VehicleDataSet VehicleData
        {
            get
            {
                return this.vehicleData;
            }
            set
            {
                this.vehicleData = value;
            }
        }

        public ReferenceDataSet ReferenceData
        {
            get
            {
                return this.referenceData;
            }
            set
            {
                this.referenceData = value;
            }
        }

        /// <summary>
        /// The setter accepts any EfrsbDemandDS value. DeepCopy later treats the stored value as a
        /// DataSet for merging.
        /// </summary>
        public GARTARO.EFRSB.DB.Datasets.EfrsbDemandDS EfrsbDemandData
        {
            get
            {
                return this.efrsbDemandData;
            }
            set
            {
                this.efrsbDemandData = value;
            }
        }

        /// <summary>
        /// Setting this to null makes DeepCopy throw NullReferenceException when it enumerates the
        /// dictionary.
        /// </summary>
        public Dictionary<Guid, DeclensionFIOInfo> DeclensionInfos
        {
            get
            {
                return this.declensionInfos;
            }
            set
            {
                this.declensionInfos = value;
            }
        }

        /// <summary>
        /// This is the Reporting2 ProcedureDataSet, distinct from DebtData's type, and it is merged
        /// separately in DeepCopy.
        /// </summary>
        public Reporting2.ProcedureDataSet ProcedureData
        {
            get
            {
                return this.procedureData;
            }
            set
            {
                this.procedureData = value;
            }
        }

        public DocumentDataSet DocumentData
        {
            get
            {
                return this.documentData;
            }
            set
            {
                this.documentData = value;
            }
        }

        /// <summary>
        /// Like the other Records dictionaries except DeclensionInfos, this stays empty in a
        /// DeepCopy result.
        /// </summary>
        public Dictionary<Guid, DocumentDataSet.DocumentRecord> DocumentRecords
        {
            get
            {
                return this.documentRecords;
            }
            set
            {
                this.documentRecords = value;
            }
        }

        /// <summary>
        /// Returns a new bundle with the same identifiers and user, each data object's content
        /// merged in, and the DeclensionInfos entries added, and it only reads the source. The
        /// record dictionaries other than DeclensionInfos are not copied, so the copy keeps the
        /// empty ones the constructor made. Example: a source with Id g, a filled LotData and one
        /// DeclensionInfos entry gives a copy with Id g, its own LotData after merging, one
        /// DeclensionInfos entry, and an empty LotRecords.
        /// </summary>
        public CaseBundle DeepCopy()
        {
            // The object initializer runs after the constructor, so the copy already holds empty
            // containers when these private fields are set directly.
            CaseBundle copy = new CaseBundle
            {
                id = Id,
                parentId = ParentId,
                sessionId = SessionId,
                currentUser = CurrentUser
            };

            // Each call merges a source data object into the empty object of the same type that
            // the copy's constructor created. Each call writes to a different object in the copy,
            // so the copy gets its own containers instead of sharing the source's.
            copy.DemandData.Merge(DemandData);
            copy.ArbitrationData.Merge(ArbitrationData);
            copy.ClaimData.Merge(ClaimData);
            copy.ReportData.Merge(ReportData);
            copy.NoticeData.Merge(NoticeData);
            copy.InvoiceData.Merge(InvoiceData);
            copy.DebtData.Merge(DebtData);
            copy.LotData.Merge(LotData);
            copy.PaymentData.Merge(PaymentData);
            copy.CreditorData.Merge(CreditorData);
            copy.HearingData.Merge(HearingData);
            copy.TradeData.Merge(TradeData);
            copy.ManagerData.Merge(ManagerData);
            copy.OrderData.Merge(OrderData);
            copy.SessionData.Merge(SessionData);
            copy.CourtData.Merge(CourtData);
            copy.BankData.Merge(BankData);
            copy.ContractData.Merge(ContractData);
            copy.CollateralData.Merge(CollateralData);
            copy.VehicleData.Merge(VehicleData);
            copy.ReferenceData.Merge(ReferenceData);
            ((DataSet)copy.EfrsbDemandData).Merge(EfrsbDemandData);
            // EfrsbDemandData, just above, is cast to DataSet, so its Merge call binds to
            // DataSet.Merge(DataSet) by static type.
            copy.ProcedureData.Merge(ProcedureData);
            copy.DocumentData.Merge(DocumentData);
            // The copy's dictionary is new and empty, and source keys are unique, so Add cannot
            // hit a duplicate key. Values are added as they are, and this method does no cloning
            // of them.
            foreach (KeyValuePair<Guid, DeclensionFIOInfo> keyValuePair in this.DeclensionInfos)
            {
                copy.DeclensionInfos.Add(keyValuePair.Key, keyValuePair.Value);
            }
            // The source is unchanged, and only the copy's containers have been written to.
            return copy;
        }
    }
}
