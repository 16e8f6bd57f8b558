/*
 * Edits, loads, saves and totals a debtor's financial-status analysis. EditAnalysis opens
 * FinancialStatusForm with a state derived from the procedure kind and returns the edited model or
 * null, and EditAndSaveAnalysis adds a save through InfoSaver.A. LoadAnalysisForDebtor and
 * CreateFromRecord build the model from the first procedure row, falling back to
 * CreateEmptyAnalysis when there is no data or the JSON is bad. CalculateTotalValue sums positive
 * prices from three sources and shows the contributors and the total. It returns null if the user
 * cancels.
 */
using System;
using System.Linq;
using System.Windows.Forms;
using AmaCore;
using App.Calendar2;
using App.Data4;
using App.Mail.Tracking;
using App.Resources;
using CreditorRegistry;
using DataAccess;
using DataSync;
using Dialogs2;
using log4net;
using OBVEVO.Domain.FA;

namespace Persistence
{
    public class FinancialAnalysisService
    {
        private static readonly ILog Logger = LogManager.GetLogger(typeof(FinancialAnalysisService));

        /// <summary>
        /// Only the procedure kind matching OwnershipType2.E sets IsRd, and its full-form flag
        /// follows AppConfig.k().ShowDemoBanner. Every other kind uses the full form.
        /// </summary>
        private static FinancialStatusForm.FinancialStatusState CreateFormState(Guid procedureKindId)
        {
            var state = new FinancialStatusForm.FinancialStatusState();
            if (procedureKindId == RecordHelper.GetEnumGuid(RecordHelper.OwnershipType2.E))
            {
                state.IsRd = true;
                state.IsFullForm = AppConfig.k().ShowDemoBanner;
            }
            else
            {
                state.IsRd = false;
                state.IsFullForm = true;
            }
            return state;
        }

        public static InfoAboutTheAnalysisOfTheFinancialStatusOfDebtorModel EditAnalysis(
            Guid debtorId,
            Guid procedureKindId,
            InfoAboutTheAnalysisOfTheFinancialStatusOfDebtorModel model,
            IWin32Window owner = null)
        {
            // The form is disposed when the using block ends, after GetModel has been read.
            using (FinancialStatusForm form = new FinancialStatusForm(debtorId, model, CreateFormState(procedureKindId)))
            {
                form.ShowDialog(owner);
                if (form.DialogResult == DialogResult.OK)
                {
                    // After OK, a save is queued in ControlPersonCache with DocumentCode.cS when
                    // IsRd is set and DocumentCode.cs otherwise. The queued call passes three
                    // empty strings.
                    if (form.state.IsRd)
                    {
                        ControlPersonCache.A().QueueSave(string.Empty, string.Empty, string.Empty, DocumentCode.cS);
                    }
                    else
                    {
                        ControlPersonCache.A().QueueSave(string.Empty, string.Empty, string.Empty, DocumentCode.cs);
                    }
                    return form.GetModel();
                }
                else
                {
                    return null;
                }
            }
        }

        public static InfoAboutTheAnalysisOfTheFinancialStatusOfDebtorModel EditAndSaveAnalysis(
            Guid debtorId,
            Guid procedureKindId,
            InfoAboutTheAnalysisOfTheFinancialStatusOfDebtorModel model,
            IWin32Window owner = null)
        {
            // A cancelled dialog returns null, and nothing is saved.
            var fo = EditAnalysis(debtorId, procedureKindId, model, owner);
            if (fo != null)
            {
                SaveAnalysis(debtorId, fo);
            }
            return fo;
        }

        public static void SaveAnalysis(
            Guid debtorId,
            InfoAboutTheAnalysisOfTheFinancialStatusOfDebtorModel model)
        {
            // Saving always passes null as the third argument to InfoSaver.A.
            InfoSaver.A(debtorId, model, null);
        }

        public static InfoAboutTheAnalysisOfTheFinancialStatusOfDebtorModel CreateEmptyAnalysis()
        {
            // The nested initializers set Info on section objects that the constructor already
            // created; they do not create those objects. Each section must therefore be non-null
            // after construction.
            return new InfoAboutTheAnalysisOfTheFinancialStatusOfDebtorModel()
            {
                FinancialAnalysis = { Info = StringTable.Cys() },
                AnalysisСompleted =
                {
                    Info = StringTable.CyT()
                },
                IdentifyingSignsFictitiousBankruptcy =
                {
                    Info = StringTable.Cyt()
                }
            };
        }

        public static InfoAboutTheAnalysisOfTheFinancialStatusOfDebtorModel LoadAnalysisForDebtor(
          Guid debtorId)
        {
            ManagerProcedureDataSet.ManagerProcedureRow phEstateReport = null;
            // Only the first row returned for the debtor is used. If there are none,
            // CreateFromRecord gets null and returns the empty analysis.
            var debtorEstateReport = ProcedureService.LoadByIdentifier(debtorId);
            if (debtorEstateReport.A.Any())
            {
                phEstateReport = debtorEstateReport.A.First();
            }
            return CreateFromRecord(phEstateReport);
        }

        public static InfoAboutTheAnalysisOfTheFinancialStatusOfDebtorModel CreateFromRecord(
          ManagerProcedureDataSet.ManagerProcedureRow record)
        {
            var aium = CreateEmptyAnalysis();
            if (record != null)
            {
                // Unless record.Cq() returns true, the JSON in record.aL replaces the empty model.
                if (!record.Cq())
                {
                    aium = DeserializeAnalysis(record.aL);
                }
                // When these two columns are not null, they override the InventoryProperty and
                // PropertyValuation values taken from the JSON.
                if (!record.IsColumn30Null())
                {
                    aium.InventoryProperty = record.TextValue13;
                }
                if (!record.IsColumn31Null())
                {
                    aium.PropertyValuation = record.TextValue14;
                }
            }
            return aium;
        }

        public static InfoAboutTheAnalysisOfTheFinancialStatusOfDebtorModel DeserializeAnalysis(
          string json)
        {
            // Null or empty text and any deserialization error both produce the empty model, so
            // callers never see the exception.
            try
            {
                if (string.IsNullOrEmpty(json))
                {
                    return CreateEmptyAnalysis();
                }

                return Newtonsoft.Json.JsonConvert.DeserializeObject<InfoAboutTheAnalysisOfTheFinancialStatusOfDebtorModel>(json);
            }
            catch
            {
                return CreateEmptyAnalysis();
            }
        }

        /// <summary>
        /// Returns 0 when item.G is set, item.o is false or item.ak() is true. The asset group
        /// comes from item.B; if that gives ShowAll, the first balance category for item.B decides
        /// instead. The ShowAll, ValueAddedTax and CashAssets groups contribute 0.
        /// </summary>
        private static decimal GetItemPrice(DebtAccount.ItemListRow item)
        {
            if (item.G || !item.o || item.ak())
            {
                return 0m;
            }
            var kind = RecordHelper.FindAssetGroup(item.B);
            if (kind == RecordHelper.AssetGroup.ShowAll)
            {
                var categories = BalanceRepository.LoadByOwner(item.B);
                if (categories.A.Any())
                {
                    kind = RecordHelper.FindAssetGroup(categories.A[0].e);
                }
            }
            switch (kind)
            {
                case RecordHelper.AssetGroup.ShowAll:
                    return 0m;
                case RecordHelper.AssetGroup.ValueAddedTax:
                    return 0m;
                case RecordHelper.AssetGroup.CashAssets:
                    return 0m;
                default:
                    break;
            }


            // The double is converted through its current-culture string. If decimal.TryParse
            // fails, result stays 0.
            double price = item.e;
            decimal.TryParse(price.ToString(), out decimal result);
            return result;
        }

        /// <summary>
        /// Handles three property groups by deserializing item.T into the matching type. Excluded
        /// items, other groups, unparsable prices and any exception all give 0, and exceptions are
        /// logged.
        /// </summary>
        private static decimal GetSerializedItemPrice(DebtAccount.ItemListRow item)
        {
            try
            {
                if (item.G)
                {
                    return 0m;
                }
                if (item.B == GroupIds.ImmovableGroupId)
                {
                    var z = Newtonsoft.Json.JsonConvert.DeserializeObject<OBVEVO.Domain.PersonalProperty.PropertyItemsSerialization.ImmovableItem>(item.T);
                    if (z.IsExcluded)
                    {
                        return 0m;
                    }
                    decimal.TryParse(z.Price, out decimal r);
                    return r;
                }
                if (item.B == GroupIds.MovableGroupId)
                {
                    var z = Newtonsoft.Json.JsonConvert.DeserializeObject<OBVEVO.Domain.PersonalProperty.PropertyItemsSerialization.MovableItem>(item.T);
                    if (z.IsExcluded)
                    {
                        return 0m;
                    }
                    decimal.TryParse(z.Price, out decimal r);
                    return r;
                }
                if (item.B == GroupIds.DebtorsDebtGroupId)
                {
                    var z = Newtonsoft.Json.JsonConvert.DeserializeObject<OBVEVO.Domain.PersonalProperty.PropertyItemsSerialization.DebtorsDebtItem>(item.T);
                    if (z.IsExcluded)
                    {
                        return 0m;
                    }
                    decimal.TryParse(z.Price, out decimal r);
                    return r;
                }
                return 0m;
            }
            catch (Exception e)
            {
                Logger.Error(StringTable.CyU(), e);
                return 0m;
            }
        }

        public static decimal? CalculateTotalValue(Guid debtorId, IWin32Window owner = null)
        {
            // The total starts at 0, so the result is null only when the user cancels.
            decimal? result = new decimal?(0.0M);
            // Collects the names of items that added a positive amount. Because this is a set, a
            // repeated name is listed once, but every one of its amounts is still summed.
            var invalidItems = new System.Collections.Generic.HashSet<string>();
            foreach (var item in RecordRepository2.SearchByText(debtorId, string.Empty, null, null).A)
            {
                var d = GetItemPrice(item);
                if (d > 0.0M)
                {
                    invalidItems.Add(item.M);
                    result = result + d;
                }
            }

            foreach (var item in RecordRepository2.LoadHistory(debtorId).A)
            {
                var d = GetSerializedItemPrice(item);
                if (d > 0.0M)
                {
                    invalidItems.Add(item.M);
                    result = result + d;
                }
            }

            // A debtor counts only when it is not printed and has a non-null Balance. Every such
            // contribution is labelled with the same StringTable.atJ() text.
            foreach (var item in OrderDataAccess.FetchByIdOnConnection(debtorId, null, null).Debtors)
            {
                if (!item.IsPrinted && !item.IsBalanceNull())
                {
                    double price = item.Balance;
                    decimal.TryParse(price.ToString(), out decimal c);
                    if (c > 0.0M)
                    {
                        invalidItems.Add(StringTable.atJ());
                        result = result + c;
                    }
                }
            }
            var messageBuilder = new System.Text.StringBuilder();
            // The names are joined with StringTable.CyV() into the StringTable.Cyu() format, and
            // the total is appended through StringTable.Cyv().
            messageBuilder.AppendFormat(StringTable.Cyu(), string.Join(StringTable.CyV(), invalidItems));
            messageBuilder.AppendFormat(StringTable.Cyv(), result);
            if (!MessageDisplay.ConfirmOkCancel(owner, messageBuilder.ToString()))
            {
                return null;
            }
            return result;
        }

    }
}
