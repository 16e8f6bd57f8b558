/*
 * Builds HTML-like report fragments for a debtor case: a procedure-continuation table, creditor
 * summary rows, payment rows with totals, a personal property list, one account row and one bank
 * card row. Each builder appends cell and row pieces from StringTable into a StringBuilder and
 * returns or extends it. Shared instance state feeds the builders: debtorId selects property
 * records, and ImageFiles, ImageSubfolder and documentId go to DocumentExporter. Money is either
 * printed as stored or divided by 1000 with a different format string. Which one applies depends
 * on AppConfig flags and on whether GetPrimaryGuid() has joint ownership.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using System.Data;
using Newtonsoft.Json;
using OBVEVO.Domain.PersonalProperty.PropertyItemsSerialization;
using OBVEVO.Domain.Procedures;
using Microsoft.VisualBasic.CompilerServices;
using AmaCore;
using App.Data4;
using App.Resources;
using CreditorRegistry;
using DataAccess;
using DataSync;
using AppointmentSync;

namespace Reports
{
    [System.Runtime.InteropServices.ComVisible(true)]
    public abstract partial class ReportBase
    {
        #region Закрытые поля
        private ManagerProcedureDataSet _address;
        private RecordSet2 contractSet;
        private DebtorTable _debtorTable;

        private IList<OBVEVO.Domain.DebtorFamily.DebtorFamilyModel> _responsibleForDebtFamilyMembers;

        private ManagerDataSet _managers;
        private DebtAccount primaryAssets;
        private DebtAccount secondaryAssets;
        private ItemGroup _falseDebtor;
        private DebtorsDataSet _debtor;
        private global::DataSync.t _meetings;
        private global::DataSync.t.CreditorMeetingRow _meeting;
        private CreditorRegistry.T _documents;
        private AccountSet debtorTotals;
        private AccountSet creditorTotals;
        private AccountSet otherTotals;

        private log4net.ILog _log;
        private ProgressHandler generated;
        private EventHandler saved;
        private EventHandler closed;
        private StatusHandler printed;
        public SearchMode selectionState;
        public bool copyFromSource;
        public InternalDataSet.FlagTable flagTable;
        public string applicationName;
        public readonly Guid documentId;
        public MailOutDataSet.MailOutRow caseInfo;
        public App.Rendering.ReportDataSource dataSource;
        public Guid debtorId;
        public Guid RecordId;

        private DateTime? reportDate;

        /// <summary>
        /// Public and static, so every report instance shares it, and it can be replaced to control
        /// the current time that GetPreviousMonthEnd reads.
        /// </summary>
        public static ITimestamped Clock = new App.Schema.TimestampSource();

        protected const string SelectLabel = "Выбрать…";
        protected const int ColumnWidthOne = 662;
        protected const int ColumnWidthTwo = 935;
        protected const int ColumnWidthThree = 1080;
        protected readonly float buttonWidthInCm;
        protected int displayOrder;
        protected string fileName;
        protected string footerText;
        protected bool isPrinted;
        protected bool isLoaded;
        protected long totalCount;
        protected Guid accountId;
        protected Guid ownerId;
        protected bool isEditable;
        protected string title;
        protected Guid parentId;
        protected string notes;
        private Guid lastSavedId;
        public Guid linkedId;
        public Guid reportId;
        protected string caseNumber;
        /// <summary>
        /// ImageSubfolder, ImageFiles and SaveImageToDisk belong to image export. RenderItemsRow
        /// and AppendItemsSection pass the same ImageFiles list to DocumentExporter.
        /// </summary>
        protected string ImageSubfolder;
        protected ArrayList ImageFiles;
        protected bool SaveImageToDisk;
        protected bool AsOwner2;
        #endregion

        #region Закрытые методы

        /// <summary>
        /// Swaps the Vj text for a LocalText526 placeholder before hyphenating long words with a
        /// limit of 35, then swaps it back. This keeps HyphenateLongWords from seeing that
        /// sequence. Any LocalText526 text already present in the input also comes out as Vj.
        /// </summary>
        private string NormalizeMarkup(string field)
        {
            field = field.Replace(StringTable.Vj(), StringTable.LocalText526());
            field = TextUtils.HyphenateLongWords(field, 35);
            field = field.Replace(StringTable.LocalText526(), StringTable.Vj());
            return field;
        }

        /// <summary>
        /// Takes the clock time, steps back one month, and builds the last day of that month at
        /// midnight. AddMonths clamps the day, so on the 31st the result still lands in the
        /// previous month. DaysInMonth then returns 28 or 29 for February, depending on the year.
        /// </summary>
        private DateTime GetPreviousMonthEnd()
        {
            //Дата отчета считается на конец прошлого месяца от текущей даты
            DateTime previousMonth = Clock.GetTimestamp().AddMonths(-1);
            return new DateTime(previousMonth.Year, previousMonth.Month, DateTime.DaysInMonth(previousMonth.Year, previousMonth.Month));
        }

        /// <summary>
        /// Page markup depends on ImageFiles and GetOutputFolder(), so those must be set before
        /// rows are rendered.
        /// </summary>
        protected string RenderItemsRow(string markup, int width, int height)
        {
            return DocumentExporter.BuildPageMarkup(markup, width, height, ImageFiles, GetOutputFolder());
        }

        /// <summary>
        /// Writes the manifest for the same ImageFiles list and output folder that RenderItemsRow
        /// uses, under documentId and ImageSubfolder.
        /// </summary>
        private void AppendItemsSection()
        {
            DocumentExporter.WriteManifest(ImageFiles, documentId, GetOutputFolder(), ImageSubfolder);
        }

        /// <summary>
        /// Получить строку с краткой информацией
        /// о продолжениях проекдуры и рассмотрения в суде
        /// </summary>
        /// <returns></returns>
        private string BuildProcedureContinueTable()
        {
            // Only the first procedure row is read. Its Column15 decides whether any table is
            // produced.
            ManagerProcedureDataSet.ManagerProcedureRow e = Loans().A[0];
            string textToReturn;
            // When Column15 is null the method returns an empty string instead of a table with
            // only a header.
            if (e.IsColumn15Null())
            {
                textToReturn = string.Empty;
            }
            else
            {
                System.Text.StringBuilder stringBuilder = new System.Text.StringBuilder();
                stringBuilder.AppendLine(StringTable.bQt());
                stringBuilder.AppendLine(StringTable.bQU());
                stringBuilder.AppendLine(StringTable.bQu());
                // bQV is the header-cell template. It is filled three times with label pairs to
                // form the header row.
                string itemTemplateStartTags = StringTable.bQV();
                stringBuilder.AppendFormat(itemTemplateStartTags, StringTable.bQv(), StringTable.and());
                stringBuilder.AppendFormat(itemTemplateStartTags, StringTable.bQW(), StringTable.bQw());
                stringBuilder.AppendFormat(itemTemplateStartTags, StringTable.bQW(), StringTable.bQX()).AppendLine();
                stringBuilder.AppendLine(StringTable.BoY());
                // Rows are numbered from 1 in the order the service returns them.
                System.Collections.Generic.IEnumerable<ProcedureContinueInfo> procedureContinueInfo = ProcedureService.GetContinueInfosAscending(e);
                int count = 1;
                foreach (ProcedureContinueInfo info in procedureContinueInfo)
                {
                    stringBuilder.AppendLine(StringTable.bQu());
                    string itemTemplate = StringTable.bQx();
                    stringBuilder.AppendFormat(itemTemplate, count);
                    // A missing court document date prints the ao text instead of a formatted
                    // date. The continuation date is always formatted with the ci pattern.
                    stringBuilder.AppendFormat(itemTemplate, info.CourtDocDate.HasValue ? info.CourtDocDate.Value.ToString(StringTable.ci()) : StringTable.ao());
                    stringBuilder.AppendFormat(itemTemplate, info.ProcedureContinueDate.ToString(StringTable.ci())).AppendLine();
                    stringBuilder.AppendLine(StringTable.BoY());
                    ++count;
                }
                stringBuilder.AppendLine(StringTable.BoZ());
                textToReturn = stringBuilder.ToString();
            }

            return textToReturn;

        }
        private void AppendSummaryRows(StringBuilder stringBuilder, ReportRowList cp, bool sbak)
        {
            // Amounts print as stored with CachedString973 when joint ownership is false and
            // UseAntialiasing is off, or when it is true and UseHighContrast is off. Otherwise
            // they are divided by 1000 and use CachedString974. For example, 2500000 prints from
            // 2500. BuildAccountSection uses the same condition in inverted form.
            int rate = 1000;
            string formatter = StringTable.CachedString974();
            if (!RecordHelper.IsJointOwnershipInDb(GetPrimaryGuid()) && !AppConfig.k().UseAntialiasing || (RecordHelper.IsJointOwnershipInDb(GetPrimaryGuid()) && !AppConfig.k().UseHighContrast))
            {
                rate = 1;
                formatter = StringTable.CachedString973();
            }
            // Counts per creditor Guid, used to flag creditors that appear more than once.
            System.Collections.Generic.Dictionary<Guid, int> countCreditor = cp.c();
            foreach (ReportRow creditor in cp.A())
            {
                stringBuilder.Append(StringTable.BoU());
                stringBuilder.Append(StringTable.bQY() + creditor.c() + StringTable.bQy());
                stringBuilder.Append(StringTable.bQY() + creditor.D() + StringTable.bQy());
                stringBuilder.Append(StringTable.bQY() + creditor.d() + StringTable.bQy());
                // E() decides where the amount and date cells go: ahead of two bQz cells, or after
                // two bqA cells.
                if (creditor.E())
                {
                    stringBuilder.Append(StringTable.bQZ());
                    stringBuilder.Append(string.Format(formatter,Convert.ToDouble(decimal.Divide(creditor.e(), rate))));
                    // For type-3 rows outside sbak mode, a creditor counted more than once gets
                    // the Oc marker after its amount. The lookup requires g() to have a value
                    // present as a key in countCreditor.
                    if (creditor.G()==3&&!sbak)
	                {
                        if (countCreditor[creditor.g().Value]>1)
                        {
                            stringBuilder.Append(StringTable.Oc());
                        }
	                }
                    stringBuilder.Append(StringTable.bQy());
                    stringBuilder.Append(StringTable.bQZ() + CommonHelpers.FormatDate(creditor.F(), CommonHelpers.DateMode.Short)+StringTable.bQy());
                    stringBuilder.Append(StringTable.bQz());
                    stringBuilder.Append(StringTable.bQz());
                }
                else
                {
                    stringBuilder.Append(StringTable.bqA());
                    stringBuilder.Append(StringTable.bqA());
                    stringBuilder.Append(StringTable.bQZ());
                    stringBuilder.Append(string.Format(formatter, Convert.ToDouble(decimal.Divide(creditor.e(), rate))));
                    if (creditor.G() == 3 &&!sbak)
                    {
                        if (countCreditor[creditor.g().Value]>1)
                        {
                            stringBuilder.Append(StringTable.Oc());
                        }
                    }
                    stringBuilder.Append(StringTable.bQy());
                    stringBuilder.Append(StringTable.bQZ() + CommonHelpers.FormatDate(creditor.F(), CommonHelpers.DateMode.Short) + StringTable.bQy());

                }
                stringBuilder.Append(StringTable.bQY() + creditor.f() + StringTable.bQy());
                stringBuilder.Append(StringTable.BoY());
            }
            // The closing totals row uses cp.a() and cp.b() in sbak mode, or cp.B() and cp.C()
            // otherwise. Both use the same rate and formatter as the rows.
            stringBuilder.Append(StringTable.BoU());
            stringBuilder.Append(StringTable.bQz());
            stringBuilder.Append(StringTable.bQz());
            stringBuilder.Append(StringTable.bqa());
            stringBuilder.Append(StringTable.bQZ());
            if (sbak)
            {
                stringBuilder.Append(string.Format(formatter, Convert.ToDouble(decimal.Divide(cp.a(), rate))));
            }
            else
            {
                stringBuilder.Append(string.Format(formatter, Convert.ToDouble(decimal.Divide(cp.B(), rate))));
            }
            stringBuilder.Append(StringTable.bQy());
            stringBuilder.Append(StringTable.bQz());
            if (sbak)
            {
                stringBuilder.Append(StringTable.bQZ() + (string.Format(formatter, Convert.ToDouble(decimal.Divide(cp.b(),rate)))) + StringTable.bQy());
            }
            else
            {
                stringBuilder.Append(StringTable.bQZ() + (string.Format(formatter, Convert.ToDouble(decimal.Divide(cp.C(), rate)))) + StringTable.bQy());
            }
            stringBuilder.Append(StringTable.bQz());
            stringBuilder.Append(StringTable.bQz());
            stringBuilder.Append(StringTable.BoY());
        }

        private string BuildPaymentRows(IEnumerable<InternalDataSet.InternalDataRow> cs,bool sbak)
        {
            StringBuilder stringBuilder = new StringBuilder();
            // Unlike the other builders, scaling here depends only on UseAntialiasing. When it is
            // on, amounts are divided by 1000 and use bHB; otherwise they print as stored with
            // BQa.
            int rate = 1000;
            string formatter = StringTable.bHB();
            if (!AppConfig.k().UseAntialiasing)
            {
                rate = 1;
                formatter = StringTable.BQa();
            }
            // The first pass counts active rows per non-empty Notes value. It ignores Count and
            // IsLocked, so rows later skipped from the output still raise a creditor's count.
            Dictionary<string, int> countOfCreditor = new Dictionary<string, int>();
            foreach (InternalDataSet.InternalDataRow item in cs)
            {
                if (!item.IsNotesNull() && !string.IsNullOrEmpty(item.Notes) && item.IsActive) 
                {
                    if (countOfCreditor.ContainsKey(item.Notes))
                    {
                        countOfCreditor[item.Notes] = countOfCreditor[item.Notes] + 1;
                    }
                    else
                    {
                        countOfCreditor.Add(item.Notes, 1);
                    }
                }
            }
            // a sums Discount amounts and d sums Total amounts in stored units. They are divided
            // by rate only when the totals row is written.
            decimal a = decimal.Zero;
            decimal d = decimal.Zero;
            int countForNumbers = 1;
            foreach (InternalDataSet.InternalDataRow item2 in cs)
            {
                bool considerAs = item2.IsActive;
                // A row is shown only if it is active and either has Count 1, or has Count 2 or 3
                // and is locked. For example, an active unlocked Count 2 row is skipped and does
                // not use a number.
                bool included = item2.Count == 1 || ((item2.Count == 2 || item2.Count == 3) && item2.IsLocked);
                if (!(considerAs & included))
                {
                    continue;
                }

                stringBuilder.Append(StringTable.BoU());
                stringBuilder.Append(StringTable.bQY() + Conversions.ToString(countForNumbers) + StringTable.bQy());
                if (item2.IsTitleNull())
                {
                        stringBuilder.Append(StringTable.bqB());
                }
                else
                {
                    stringBuilder.Append(StringTable.bQY() + item2.Title + StringTable.bQy());
                }
                if (item2.IsDescriptionNull())
                {
                    stringBuilder.Append(StringTable.bqB());
                }
                else
                {
                    stringBuilder.Append(StringTable.bQY() + item2.Description + StringTable.bQy());
                }
                if (item2.IsLabelNull())
                {
                    // Without a Label only the order date is shown. Otherwise the label, the Vi
                    // separator and the date share one cell.
                    stringBuilder.Append(StringTable.bQY() + Conversions.ToString(item2.OrderDate) + StringTable.bQy());
                }
                else
                {
                    stringBuilder.Append(StringTable.bqb() + item2.Label + StringTable.Vi()+ Conversions.ToString(item2.OrderDate) + StringTable.bQy());
                }
                string creditDocs = AccountRepository2.FormatDescription(item2, false);
                stringBuilder.Append(StringTable.bQY() + creditDocs + StringTable.bQy());
                // Count 1 and Count 3 with a non-zero Discount fill the discount column and add to
                // a. Count 2 and Count 3 with a zero Discount fill the total column and add to d.
                // The when guards split Count 3 between the two.
                switch (item2.Count)
                {
                    case 1:
                            stringBuilder.Append(StringTable.bQZ() + CommonHelpers.FormatDate(item2.UpdatedAt, CommonHelpers.DateMode.Short)+StringTable.bQy());
                            stringBuilder.Append(StringTable.bQZ()+(string.Format(formatter, Convert.ToDouble(decimal.Divide(item2.Discount, rate))))+StringTable.bQy());
                            stringBuilder.Append(StringTable.bqB());
                            a=decimal.Add(a, item2.Discount);
                        break;
                    case 3 when decimal.Compare(item2.Discount, decimal.Zero) != 0:
                        stringBuilder.Append(StringTable.bQZ() + CommonHelpers.FormatDate(item2.UpdatedAt, CommonHelpers.DateMode.Short)+StringTable.bQy());
                        stringBuilder.Append(StringTable.bQZ());
                            stringBuilder.Append(string.Format(formatter, Convert.ToDouble(decimal.Divide(item2.Discount, rate))));
                            // Outside sbak mode, a Notes value shared by more than one active row
                            // marks the amount with Oc. The same condition keeps that amount out
                            // of the total.
                            if (!sbak && !item2.IsNotesNull() && countOfCreditor.ContainsKey(item2.Notes) && countOfCreditor[item2.Notes] > 1)
                            {
                                    stringBuilder.Append(StringTable.Oc());
                            }
                            stringBuilder.Append(StringTable.bQy());
                            stringBuilder.Append(StringTable.bqB());
                            // This is the exact negation of the marker condition above. In sbak
                            // mode every Count 3 amount is added; otherwise marked duplicates are
                            // left out of a.
                            if (sbak || item2.IsNotesNull() || !countOfCreditor.ContainsKey(item2.Notes) || countOfCreditor[item2.Notes] <= 1)
                            {
                                a = decimal.Add(a, item2.Discount);
                            }
                        break;
                    case 2:
                        // Count 2 and zero-discount Count 3 rows may lack UpdatedAt and then get
                        // an empty bqB cell. The Count 1 and non-zero Count 3 branches read
                        // UpdatedAt without that check.
                        if (item2.IsUpdatedAtNull())
                        {
                            stringBuilder.Append(StringTable.bqB());
                        }
                        else
                        {
                            stringBuilder.Append(StringTable.bQZ() + CommonHelpers.FormatDate(item2.UpdatedAt, CommonHelpers.DateMode.Short)+StringTable.bQy());
                        }
                        stringBuilder.Append(StringTable.bqB());
                        stringBuilder.Append(StringTable.bQZ()+ (string.Format(formatter, Convert.ToDouble(decimal.Divide(item2.Total, rate))))+StringTable.bQy());
                        d=decimal.Add(d, item2.Total);
                        break;
                    case 3 when decimal.Compare(item2.Discount, decimal.Zero) == 0:
                        if (item2.IsUpdatedAtNull())
                        {
                            stringBuilder.Append(StringTable.bqB());
                        }
                        else
                        {
                            stringBuilder.Append(StringTable.bQZ() + CommonHelpers.FormatDate(item2.UpdatedAt, CommonHelpers.DateMode.Short)+StringTable.bQy());
                        }
                        stringBuilder.Append(StringTable.bqB());
                        stringBuilder.Append(StringTable.bQZ());
                            stringBuilder.Append(string.Format(formatter, Convert.ToDouble(decimal.Divide(item2.Total, rate))));
                            if (!sbak && !item2.IsNotesNull() && countOfCreditor.ContainsKey(item2.Notes) && countOfCreditor[item2.Notes] > 1)
                            {
                                    stringBuilder.Append(StringTable.Oc());
                            }
                            stringBuilder.Append(StringTable.bQy());
                            if (sbak || item2.IsNotesNull() || !countOfCreditor.ContainsKey(item2.Notes) || countOfCreditor[item2.Notes] <= 1)
                            {
                                d = decimal.Add(d, item2.Total);
                            }
                        break;
                }
                stringBuilder.Append(StringTable.BoY());
                // checked makes an int overflow of the row counter throw instead of wrapping.
                countForNumbers = checked(countForNumbers + 1);
            }
            // In the totals row, a falls under the discount column and d under the total column,
            // matching the per-row layout.
            stringBuilder.Append(StringTable.BoU());
            stringBuilder.Append(StringTable.bqB());
            stringBuilder.Append(StringTable.bqC());
            stringBuilder.Append(StringTable.bqB());
            stringBuilder.Append(StringTable.bqB());
            stringBuilder.Append(StringTable.bqB());
            stringBuilder.Append(StringTable.bqB());
            stringBuilder.Append(StringTable.bQZ() + (string.Format(formatter, Convert.ToDouble(decimal.Divide(a, rate))))+StringTable.bQy());
            stringBuilder.Append(StringTable.bQZ()+(string.Format(formatter, Convert.ToDouble(decimal.Divide(d, rate))))+StringTable.bQy());
            stringBuilder.Append(StringTable.BoY());

            return stringBuilder.ToString();
        }

        private string BuildPersonalPropertyList()
        {
            StringBuilder stringBuilder = new StringBuilder();
            stringBuilder.Append(StringTable.bqc());
            stringBuilder.Append(StringTable.BoU());
            stringBuilder.Append(StringTable.bqD());
            stringBuilder.Append(StringTable.bqd());
            stringBuilder.Append(StringTable.bqE());
            stringBuilder.Append(StringTable.BoY());
            // inc numbers rows continuously across all three groups, so numbering does not restart
            // per group.
            int inc = 0;
            double estimatedValueByAssessor = 0;

            // Movables, then valuables, then all of the owner's records are read, each filtered
            // the same way by value, Bn(), T and sale state.
            DebtAccount movables = RecordRepository2.LoadMatching(debtorId, RecordHelper.GetEnumGuid(RecordHelper.AssetKind.MovableProperty));
            foreach (DebtAccount.ItemListRow key in movables.A)
            {
                if (!key.U)
                {
                    continue;
                }
                // F is used when al() is false, and v when Bs() is false. Only positive values
                // count as an available cost.
                bool hasAssessorCost = !key.al() && key.F > 0d;
                bool hasBalanceCost = !key.Bs() && key.v > 0d;
                // Rows of 100000 or more are left out; when no cost is positive, the row is left
                // out too. For example, F 50000 prints 50000. F 0 with v 30000 prints 30000. F 0
                // with v 200000 is skipped.
                if ((!key.al() && key.F >= 100000d) || (!hasAssessorCost && !key.Bs() && key.v >= 100000d) || (!hasAssessorCost && !hasBalanceCost))
                {
                    continue;
                }
                if (key.Bn() || string.IsNullOrEmpty(key.T))
                {
                    continue;
                }

                // T holds the item as JSON, deserialized into the type for this group. Sold items
                // and items owned by a mortgagee are skipped.
                MovableItem movableItem = JsonConvert.DeserializeObject<MovableItem>(key.T);
                if (movableItem.IsSold || movableItem.OwnedByMortgagee)
                {
                    continue;
                }

                inc += 1;
                string description = FormatMovableItem(movableItem);
                // The assessor cost wins over the balance cost. The value is printed with
                // CachedString973 as stored, with no rate division.
                estimatedValueByAssessor = 0;
                if (hasAssessorCost)
                    estimatedValueByAssessor = key.F;
                else if (hasBalanceCost)
                    estimatedValueByAssessor = key.v;

                stringBuilder.Append(StringTable.BoU());
                stringBuilder.Append(StringTable.BPC());
                stringBuilder.Append(inc.ToString());
                stringBuilder.Append(StringTable.BoV());
                stringBuilder.Append(StringTable.BPC());
                stringBuilder.Append(description);
                stringBuilder.Append(StringTable.BoV());
                stringBuilder.Append(StringTable.bqe());
                stringBuilder.Append(string.Format(StringTable.CachedString973(), estimatedValueByAssessor));
                stringBuilder.Append(StringTable.BoV());
                stringBuilder.Append(StringTable.BoY());
            }

            DebtAccount valuables = RecordRepository2.LoadMatching(debtorId, RecordHelper.GetEnumGuid(RecordHelper.AssetKind.ValuableProperty));
            foreach (DebtAccount.ItemListRow key in valuables.A)
            {
                if (!key.U)
                {
                    continue;
                }
                bool hasAssessorCost = !key.al() && key.F > 0d;
                bool hasBalanceCost = !key.Bs() && key.v > 0d;
                if ((!key.al() && key.F >= 100000d) || (!hasAssessorCost && !key.Bs() && key.v >= 100000d) || (!hasAssessorCost && !hasBalanceCost))
                {
                    continue;
                }
                if (key.Bn() || string.IsNullOrEmpty(key.T))
                {
                    continue;
                }

                ValueableItem valueableItem = JsonConvert.DeserializeObject<ValueableItem>(key.T);
                if (valueableItem.IsSold || valueableItem.OwnedByMortgagee)
                {
                    continue;
                }

                inc += 1;
                string description = FormatValueableItem(valueableItem);
                estimatedValueByAssessor = 0;
                if (hasAssessorCost)
                    estimatedValueByAssessor = key.F;
                else if (hasBalanceCost)
                    estimatedValueByAssessor = key.v;

                stringBuilder.Append(StringTable.BoU());
                stringBuilder.Append(StringTable.BPC());
                stringBuilder.Append(inc.ToString());
                stringBuilder.Append(StringTable.BoV());
                stringBuilder.Append(StringTable.BPC());
                stringBuilder.Append(description);
                stringBuilder.Append(StringTable.BoV());
                stringBuilder.Append(StringTable.bqe());
                stringBuilder.Append(string.Format(StringTable.CachedString973(), estimatedValueByAssessor));
                stringBuilder.Append(StringTable.BoV());
                stringBuilder.Append(StringTable.BoY());
            }

            DebtAccount others = RecordRepository2.LoadAllByOwner(debtorId);
            // Unlike the first two loops, rows here are not filtered on U.
            foreach (DebtAccount.ItemListRow key in others.A)
            {
                bool hasAssessorCost = !key.al() && key.F > 0d;
                bool hasBalanceCost = !key.Bs() && key.v > 0d;
                if ((!key.al() && key.F >= 100000d) || (!hasAssessorCost && !key.Bs() && key.v >= 100000d) || (!hasAssessorCost && !hasBalanceCost))
                {
                    continue;
                }
                if (key.Bn() || string.IsNullOrEmpty(key.T))
                {
                    continue;
                }

                CustomItem customItem = JsonConvert.DeserializeObject<CustomItem>(key.T);
                if (customItem.IsSold || customItem.OwnedByMortgagee)
                {
                    continue;
                }

                inc += 1;
                string description = FormatCustomItem(customItem);
                estimatedValueByAssessor = 0;
                if (hasAssessorCost)
                    estimatedValueByAssessor = key.F;
                else if (hasBalanceCost)
                    estimatedValueByAssessor = key.v;

                stringBuilder.Append(StringTable.BoU());
                stringBuilder.Append(StringTable.BPC());
                stringBuilder.Append(inc.ToString());
                stringBuilder.Append(StringTable.BoV());
                stringBuilder.Append(StringTable.BPC());
                stringBuilder.Append(description);
                stringBuilder.Append(StringTable.BoV());
                stringBuilder.Append(StringTable.bqe());
                stringBuilder.Append(string.Format(StringTable.CachedString973(), estimatedValueByAssessor));
                stringBuilder.Append(StringTable.BoV());
                stringBuilder.Append(StringTable.BoY());
            }
            stringBuilder.Append(StringTable.BoZ());

            return stringBuilder.ToString();
        }

        /// <summary>
        /// Заполняет сведения об одном имуществе с действующего счета
        /// </summary>
        protected StringBuilder BuildAccountSection(AccountSet.AccountEntry account, BankContactCollection debtor, List<AccountItem> thesePCredits, AccountDataSet thesePCollaterals, InternalDataSet accountProperty)
        {
            StringBuilder bigger = new StringBuilder();

            bigger.Append(StringTable.BoU());

            int rate = 1;
            string formatter = StringTable.bqF();
            string formatter2 = StringTable.CachedString973();

            // Values are divided by 1000 and use CachedString974 when joint ownership and
            // UseHighContrast are both on, or joint ownership is off and UseAntialiasing is on.
            // This is the inverse of AppendSummaryRows' condition, so both pick the same scale.
            if ((RecordHelper.IsJointOwnershipInDb(GetPrimaryGuid()) && AppConfig.k().UseHighContrast) || ((!RecordHelper.IsJointOwnershipInDb(GetPrimaryGuid())) && AppConfig.k().UseAntialiasing))
            {
                rate = 1000;
                formatter2 = StringTable.CachedString974();
            }


            // The first contact supplies the name and the joined address parts. When there is
            // none, two bqB cells take their place.
            if (debtor.A.ab > 0)
            {
                BankContactCollection.ContactRow contact = debtor.A[0];


                bigger.Append(StringTable.BPC() + contact.b + StringTable.BoV());
                bigger.Append(StringTable.BPC() + TextUtils.JoinParts(contact.F, contact.f, contact.G, contact.g, TextUtils.JoinMode.Standard) + StringTable.BoV());
            }
            else
            {
                bigger.Append(StringTable.bqB());
                bigger.Append(StringTable.bqB());
            }

            bigger.Append(StringTable.BPC() + account.g + StringTable.BnU() + account.B + StringTable.BoV());

            // The sum starts at K unless aG() is true, in which case it starts at zero. Collateral
            // prices are then added.
            double sum = account.aG() ? 0 : account.K;
            string docNumForProperty = string.Empty;
            if ((!account.aC() && account.I == 1L) || (account.C))
            {
                docNumForProperty = StringTable.BBV();
            }
            else if ((!account.aC() && account.I == 2L))
            {
                docNumForProperty = StringTable.BBw();
            }
            else if ((!account.aC() && account.I == 3L))
            {
                docNumForProperty = StringTable.BBW();
            }

            List<InternalDataSet.InternalDataRow> thesePP = new List<InternalDataSet.InternalDataRow>();

            // The collateral row matching account.Oid links to InternalDataSet rows through
            // RecordId equal to OrderId.
            AccountDataSet.AccountRow accountProp = thesePCollaterals.Accounts.FirstOrDefault(e => e.AccountId == account.Oid);

            if (accountProp != null)
            {
                thesePP = accountProperty.D.Where(e => e.OrderId == accountProp.RecordId).ToList();
                foreach (InternalDataSet.InternalDataRow property in thesePP)
                {
                    // A property counts if its Count is neither 2 nor 3, or if it is locked. For a
                    // non-aC account with I 3, it counts only when its Token is null or equals
                    // account.A.
                    if (((property.Count != 2) && (property.Count != 3)) || (property.IsLocked))
                    {
                        if ((account.aC() || account.I != 3L) || (property.IsTokenNull()) || (account.A == property.Token))
                            sum += Convert.ToDouble(property.UnitPrice);
                    }
                }
            }

            // Fallback applies when the sum is still zero and fewer than two property rows were
            // linked. It sums non-deleted credit items valued at 100000 or more, then, if that is
            // zero, the F values of the debtor's items for account.A.
            if ((sum == 0) && (thesePP.Count <2))
            {
                IEnumerable<AccountItem> all_works = thesePCredits.Where(er => ((er.Deleted == false) && (er.EstimatedValue >= 100000)));
                sum = all_works.Sum(er => er.EstimatedValue);

                if (sum == 0)
                {
                    var all_items = RecordRepository2.LoadByCategoryAndKind(debtorId, account.A).A;
                    sum = all_items.Sum(er => er.F);
                }
            }

            // The total is divided by rate, inserted into formatter2, and the result is placed in
            // formatter. For example, 1500000 at rate 1000 gives 1500.
            bigger.AppendFormat(formatter, string.Format(formatter2, sum / rate));

            string typePc = string.Empty;
            string dateCc = string.Empty;

            if (account.aC() || (account.I == 0L))
            {
                if (account.L)
                {
                    typePc = StringTable.bHo();
                }
                else
                {
                    typePc = StringTable.bHP();
                }
            }
            else
            {
                switch (account.I)
                {
                    case 1L:
                        {

                            typePc = StringTable.bHp();
                            if (!account.L && !account.F)
                            {
                                dateCc = StringTable.bHQ();
                            }
                            break;
                        }
                    case 2L:
                        {
                            if (account.F)
                            {
                                typePc = StringTable.bHq();
                            }
                            else if (account.L)
                            {
                                typePc = StringTable.bHR();
                            }
                            else
                            {
                                typePc = StringTable.bHr();
                                dateCc = StringTable.bHS();
                            }
                            break;
                        }
                    case 3L:
                        {
                            if (account.F)
                            {
                                typePc = StringTable.bHq();
                            }
                            else if (account.L)
                            {
                                typePc = StringTable.bHR();
                            }
                            else
                            {
                                typePc = StringTable.bHs();
                                dateCc = StringTable.bHT();
                            }
                            break;
                        }
                }
            }
            // F replaces any earlier date text with bHt plus date f unless X() is true. L is
            // checked afterwards, so when both are set the L text wins.
            if (account.F)
            {
                dateCc = StringTable.bHt();
                if (account.X() == false)
                    dateCc += StringTable.d() + account.f.ToShortDateString();
            }
            if (account.L)
            {
                dateCc = StringTable.bHu();
                if (account.aJ() == false)
                    dateCc += StringTable.d() + account.l.ToShortDateString();
            }

            bigger.Append(StringTable.BPC() + typePc + StringTable.BoV());
            bigger.Append(StringTable.BPC() + dateCc + StringTable.BoV());
            bigger.Append(StringTable.BoY());

            return bigger;
        }

        /// <summary>
        /// The Status value is cast to ParticipantKind. Values other than None, Primary and
        /// Secondary leave the type name empty in the last cell.
        /// </summary>
        public StringBuilder BuildAddressBlock(DebtorBankCardDataSet.DebtorBankCardRow ccb)
        {
            string pocketTypeName = string.Empty;

            switch ((ParticipantKind)ccb.Status)
            {
                case ParticipantKind.None:
                    pocketTypeName = StringTable.bHI();
                    break;
                case ParticipantKind.Primary:
                    pocketTypeName = StringTable.bHi();
                    break;
                case ParticipantKind.Secondary:
                    pocketTypeName = StringTable.bHJ();
                    break;
            }

            StringBuilder stringBuilderReturn = new StringBuilder();

            stringBuilderReturn.Append(StringTable.BoU());
            stringBuilderReturn.Append(StringTable.BPC() + ccb.Description + StringTable.BoV());
            stringBuilderReturn.Append(StringTable.BPC() + ccb.HolderName + StringTable.BoV());
            stringBuilderReturn.Append(StringTable.BPC() + ccb.Reference + StringTable.BoV());
            // The currency cell opens with Bpp instead of the BPC used by the other cells.
            stringBuilderReturn.Append(StringTable.Bpp() + ccb.CurrencyCode + StringTable.BoV());
            // The remark is hyphenated with a limit of 25 to keep long words from widening the
            // column.
            stringBuilderReturn.Append(StringTable.BPC() + TextUtils.HyphenateLongWords(ccb.Remark, 25) + StringTable.BoV());
            stringBuilderReturn.AppendFormat(StringTable.bqf(), pocketTypeName);
            stringBuilderReturn.Append(StringTable.BoY());

            return stringBuilderReturn;
        }

        #endregion
    }
}
