/*
 * Writes a document's asset, debtor and account records into a UTF-8 text exchange file in the
 * temp folder and returns it as TextContent. ExportDocument loads the category catalogue once and
 * builds lookup tables of category names. It then writes a fixed sequence of blocks, one per asset
 * group, plus a debtors block and subgroup blocks. Each block loads its rows, picks a formatter
 * for the group and wraps each row in markers from StringTable. A block is written only when rows
 * exist and its group id is in the name table passed in, so a missing catalogue entry silently
 * drops that group.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.IO;
using System.Linq;
using System.Runtime.InteropServices;
using System.Text;
using log4net;
using Newtonsoft.Json;
using OBVEVO.Domain.ItemInfo;
using AmaCore;
using App.Appointments;
using App.Data4;
using App.Resources;
using CreditorRegistry;
using DataAccess;

namespace Reporting2
{
    /// <summary>
    /// Класс для создания обменной информации.
    /// </summary>
    [ComVisible(true)]
    public class FileExporter
    {
        #region [ Static Members ]

        /// <summary>
        /// Shared by all instances; load and parse failures are logged here and the export
        /// continues with empty data instead of failing.
        /// </summary>
        private static readonly ILog _logger = LogManager.GetLogger(typeof(FileExporter));

        #endregion [ Static Members ]

        #region [ Public Methods ]

        /// <summary>
        /// Создать обменную информацию.
        /// </summary>
        /// <param name="documentId">Идентификатор документа.</param>
        /// <returns>Обменная информация.</returns>
        public TextContent ExportDocument(Guid documentId)
        {
            // A fresh GUID in the name gives each call its own file, so concurrent exports do not
            // share output.
            var tempFolder = AppConfig.Instance().TempFolder();
            var fileName = string.Format(StringTable.ExportFileNameFormat(), Guid.NewGuid().ToString());
            var path = Path.Combine(tempFolder, fileName);
            // Maps each non-deleted, non-subgroup category id to its name; it is both the block
            // title source and the gate that decides whether a group is written.
            var htGuids = new Dictionary<Guid, string>();
            // Same mapping for subgroup categories, used only in the subgroup pass at the end.
            var htSubgroups = new Dictionary<Guid, string>();
            // Caches bank and account labels by account id so that the cash group and its
            // subgroups resolve each account only once.
            var htAccounts = new Dictionary<Guid, RowLabels>();

            ItemGroup itemGroup = null;
            TextContent result;
            try
            {
                // Catalogue loading and both table fills share one try, so any failure there,
                // including a duplicate id in Dictionary.Add, ends the export.
                itemGroup = BalanceRepository.LoadAll((IDbConnection)null);
                FillItemKinds(itemGroup, htGuids);
                FillSubgroups(itemGroup, htSubgroups);
            }
            catch (Exception)
            {
                // Returns null before any file is created; callers must handle a null result.
                _logger.Error(StringTable.ExportLoadErrorMessage());
                return null;
            }

            // The buffer is 64 KB; append is false, so an existing file at this path is
            // overwritten.
            StreamWriter writer = new StreamWriter(path, false, Encoding.UTF8, 65536);
            using (writer)
            {
                writer.WriteLine(StringTable.DocumentStartLine());
                writer.WriteLine(StringTable.ExportStartLine());

                // The call order below fixes the block order in the output file; the category
                // array also fixes the order of rows inside a block.
                var categories = new[] { RecordHelper.PropertyCategory.Movable, RecordHelper.PropertyCategory.General };
                AppendItems(writer, documentId, RecordHelper.GetEnumGuid(RecordHelper.AssetGroup.FinishedProducts), categories, htGuids);

                // The debtors block comes from a separate data source and always sits after
                // finished products and before cash assets.
                AppendDebtors(writer, documentId);

                // Cash assets go through AppendAccounts because GetFuncAppendString has no
                // formatter for this group and throws.
                AppendAccounts(writer, documentId, RecordHelper.GetEnumGuid(RecordHelper.AssetGroup.CashAssets), htAccounts, htGuids);

                // Without a category list every loaded row is written, with no filtering by kind.
                AppendItems(writer, documentId, RecordHelper.GetEnumGuid(RecordHelper.AssetGroup.LongInvestments), htGuids);

                categories = new[] { RecordHelper.PropertyCategory.Movable, RecordHelper.PropertyCategory.General };
                AppendItems(writer, documentId, RecordHelper.GetEnumGuid(RecordHelper.AssetGroup.Resources), categories, htGuids);

                categories = new[] { RecordHelper.PropertyCategory.Dwelling, RecordHelper.PropertyCategory.Structure, RecordHelper.PropertyCategory.UnfinishedConstruction, RecordHelper.PropertyCategory.General };
                AppendItems(writer, documentId, RecordHelper.GetEnumGuid(RecordHelper.AssetGroup.Buildings), categories, htGuids);

                AppendItems(writer, documentId, RecordHelper.GetEnumGuid(RecordHelper.AssetGroup.LandPlot), htGuids);
                AppendItems(writer, documentId, RecordHelper.GetEnumGuid(RecordHelper.AssetGroup.InsulatedSpace), htGuids);
                AppendItems(writer, documentId, RecordHelper.GetEnumGuid(RecordHelper.AssetGroup.ShortInvestments), htGuids);

                categories = new[] { RecordHelper.PropertyCategory.Movable, RecordHelper.PropertyCategory.General };
                AppendItems(writer, documentId, RecordHelper.GetEnumGuid(RecordHelper.AssetGroup.Equipment), categories, htGuids);

                AppendItems(writer, documentId, RecordHelper.GetEnumGuid(RecordHelper.AssetGroup.ValueAddedTax), htGuids);
                AppendItems(writer, documentId, RecordHelper.GetEnumGuid(RecordHelper.AssetGroup.IncompleteProduction), htGuids);
                AppendItems(writer, documentId, RecordHelper.GetEnumGuid(RecordHelper.AssetGroup.IncompleteConstruction), htGuids);
                AppendItems(writer, documentId, RecordHelper.GetEnumGuid(RecordHelper.AssetGroup.IntangibleAssets), htGuids);

                categories = new[] { RecordHelper.PropertyCategory.Movable, RecordHelper.PropertyCategory.General };
                AppendItems(writer, documentId, RecordHelper.GetEnumGuid(RecordHelper.AssetGroup.FixedAssets), categories, htGuids);

                categories = new[] { RecordHelper.PropertyCategory.Movable, RecordHelper.PropertyCategory.General };
                AppendItems(writer, documentId, RecordHelper.GetEnumGuid(RecordHelper.AssetGroup.Others), categories, htGuids);

                categories = new[] { RecordHelper.PropertyCategory.Movable, RecordHelper.PropertyCategory.General };
                AppendItems(writer, documentId, RecordHelper.GetEnumGuid(RecordHelper.AssetGroup.ExtrafloatingOthers), categories, htGuids);

                categories = new[] { RecordHelper.PropertyCategory.Movable, RecordHelper.PropertyCategory.General };
                AppendItems(writer, documentId, RecordHelper.GetEnumGuid(RecordHelper.AssetGroup.FloatingOthers), categories, htGuids);

                categories = new[] { RecordHelper.PropertyCategory.Structure, RecordHelper.PropertyCategory.UnfinishedConstruction, RecordHelper.PropertyCategory.General };
                AppendItems(writer, documentId, RecordHelper.GetEnumGuid(RecordHelper.AssetGroup.Constructions), categories, htGuids);

                categories = new[] { RecordHelper.PropertyCategory.Movable, RecordHelper.PropertyCategory.General };
                AppendItems(writer, documentId, RecordHelper.GetEnumGuid(RecordHelper.AssetGroup.Transport), categories, htGuids);

                //Подгруппы по наименованию
                var cashAssetsId = RecordHelper.GetEnumGuid(RecordHelper.AssetGroup.CashAssets);
                // Subgroups are written after all top-level groups, sorted by name, skipping
                // deleted ones.
                foreach (var subgroup in itemGroup.AssetCategories.Where(c => !c.IsDeleted && c.IsSubgroup).OrderBy(c => c.Name))
                {
                    // Cash subgroups use the account writer, keyed by subgroup id with subgroup
                    // titles, and share the account cache with the main cash pass.
                    if (subgroup.GroupId == cashAssetsId)
                        AppendAccounts(writer, documentId, subgroup.Id, htAccounts, htSubgroups);
                    else
                        AppendItems(writer, documentId, subgroup.Id, subgroup.GroupId, htSubgroups);
                }

                writer.WriteLine(StringTable.ExportEndLine());
                writer.WriteLine(StringTable.DocumentEndLine());
                // The file is flushed and closed when the using block ends, before the result is
                // returned.
                result = new TextContent(path);
            }

            return result;
        }

        #endregion [ Public Methods ]

        #region [ Private Methods ]

        /// <summary>
        /// Writes nothing at all, not even a title, when the document has no debtor rows.
        /// </summary>
        private void AppendDebtors(TextWriter writer, Guid documentId)
        {
            DebtorsDataSet debtors = OrderDataAccess.FetchByIdOnConnection(documentId, null, null);
            if (debtors.Debtors.Any())
            {
                writer.WriteLine(StringTable.DebtorsBlockTitle());
                writer.WriteLine(StringTable.BlockStart());

                foreach (var row in debtors.Debtors)
                {
                    writer.Write(StringTable.RowStart());

                    // Rows are written even when this text is empty, unlike AppendAccounts, which
                    // skips empty rows.
                    var text = GetDebtorText(row);
                    writer.Write(text);

                    // The three suffixes are written in a fixed order after the row text, one for
                    // each set flag.
                    if (row.IsPrinted)
                        writer.Write(StringTable.MarkedSuffix());

                    if (row.IsFlagged)
                        writer.Write(StringTable.FlaggedSuffix());

                    if (row.IsVerified)
                        writer.Write(StringTable.VerifiedSuffix());

                    writer.WriteLine(StringTable.RowEnd());
                }
                writer.WriteLine(StringTable.BlockEnd());
            }
        }

        /// <summary>
        /// Writes one block for a cash group or subgroup; the title lookup uses htGuids, so callers
        /// pass either the top-level table or the subgroup table.
        /// </summary>
        private void AppendAccounts(TextWriter writer, Guid documentId, Guid groupId, Dictionary<Guid, RowLabels> htAccounts, Dictionary<Guid, string> htGuids)
        {
            DebtAccount itemsResult = null;
            try
            {
                // Loads the rows for this document restricted to groupId; a failure is logged and
                // treated as an empty result.
                itemsResult = RecordRepository2.LoadMatching(documentId, groupId);
            }
            catch (Exception)
            {
                _logger.Error(string.Format(StringTable.LoadItemsErrorFormat(), (object)groupId));
                itemsResult = new DebtAccount();
            }

            // Both conditions must hold: rows exist and the group has a name in the table passed
            // in.
            if (itemsResult.ItemList.Any() && htGuids.ContainsKey(groupId))
            {
                writer.WriteLine(StringTable.BlockTitleFormat(), htGuids[groupId]);
                writer.WriteLine(StringTable.BlockStart());

                foreach (var item in itemsResult.ItemList)
                {
                    var text = string.Empty;
                    // Rows with an account id are rendered as bank accounts; rows without one are
                    // rendered as cash.
                    if (!item.IsAccountIdNull())
                    {
                        RowLabels labels = null;
                        // A cache hit skips the account and bank lookups; on a miss the labels are
                        // built and cached.
                        if (htAccounts.ContainsKey(item.AccountId))
                        {
                            labels = htAccounts[item.AccountId];
                        }
                        else
                        {
                            // Only the first returned account is used; if none is found labels
                            // stay null and the row text stays empty.
                            AccountSet accounts = EntryRepository.LoadWithTransaction(item.AccountId, null);
                            if (accounts.Accounts.Count > 0)
                            {
                                labels = new RowLabels();
                                var account = accounts.Accounts[0];
                                labels.AccountNumber = account.Number;

                                // The bank name comes from the first contact of the account's
                                // bank; with no contact it stays null and AppendAccountString
                                // returns empty.
                                BankContactCollection contacts = AddressRepository.LoadByKey(account.BankId, null, null);
                                if (contacts.Contacts.Count > 0)
                                    labels.BankName = contacts.Contacts[0].Name;

                                // The cache entry is stored under the loaded account's own id.
                                htAccounts.Add(account.Id, labels);
                            }
                        }

                        if (labels != null)
                            text = AppendAccountString(item, labels);
                    }
                    else
                    {
                        text = AppendCashString(item);
                    }

                    // Rows whose text is empty are left out completely, including their start and
                    // end markers; the block frame is still written.
                    if (!string.IsNullOrEmpty(text))
                    {
                        writer.Write(StringTable.RowStart());
                        writer.Write(text);

                        if (item.IsMarked)
                            writer.Write(StringTable.MarkedSuffix());

                        if (item.IsFlagged)
                            writer.Write(StringTable.FlaggedSuffix());

                        writer.WriteLine(StringTable.RowEnd());
                    }
                }
                writer.WriteLine(StringTable.BlockEnd());
            }
        }

        /// <summary>
        /// Writes one top-level block whose rows are grouped by category kind, in the order the
        /// categories are listed.
        /// </summary>
        private void AppendItems(TextWriter writer, Guid documentId, Guid groupId, IEnumerable<RecordHelper.PropertyCategory> categories, Dictionary<Guid, string> htGuids)
        {
            // A null or empty category list falls back to the unfiltered overload, which writes
            // every row.
            if (categories != null && categories.Any())
            {
                DebtAccount itemsResult = null;
                try
                {
                    itemsResult = RecordRepository2.LoadMatching(documentId, groupId);
                }
                catch (Exception)
                {
                    _logger.Error(string.Format(StringTable.LoadItemsErrorFormat(), (object)groupId));
                    itemsResult = new DebtAccount();
                }

                // Data is loaded once and then filtered per category in memory instead of being
                // reloaded.
                if (itemsResult.ItemList.Any() && htGuids.ContainsKey(groupId))
                {
                    writer.WriteLine(StringTable.BlockTitleFormat(), htGuids[groupId]);
                    writer.WriteLine(StringTable.BlockStart());

                    // The formatter is chosen by the group id here, so any rows it cannot format
                    // still appear as empty rows.
                    var funcString2Writer = GetFuncAppendString(groupId);

                    foreach (var category in categories)
                    {
                        // Rows whose Kind is not in the list are never written. For example, with
                        // Movable and General a row of kind Dwelling is skipped.
                        var kind = (int)category;
                        // kind is a fresh local on each iteration, and AppendRows enumerates the
                        // filter at once, so each pass uses its own kind.
                        var filteredItems = itemsResult.ItemList.Where(i => i.Kind == kind);
                        AppendRows(filteredItems, writer, funcString2Writer);
                    }

                    writer.WriteLine(StringTable.BlockEnd());
                }
            }
            else
            {
                AppendItems(writer, documentId, groupId, htGuids);
            }
        }

        /// <summary>
        /// Uses the group itself both for loading and for choosing the formatter.
        /// </summary>
        private void AppendItems(TextWriter writer, Guid documentId, Guid groupId, Dictionary<Guid, string> htGuids)
        {
            AppendItems(writer, documentId, groupId, groupId, htGuids);
        }

        /// <summary>
        /// groupId drives loading and the title lookup, while keyGuid drives the formatter.
        /// Subgroups pass their parent group here, so a subgroup of Buildings gets the real-estate
        /// format.
        /// </summary>
        private void AppendItems(TextWriter writer, Guid documentId, Guid groupId, Guid keyGuid, Dictionary<Guid, string> htGuids)
        {
            DebtAccount itemsResult = null;
            try
            {
                itemsResult = RecordRepository2.LoadMatching(documentId, groupId);
            }
            catch (Exception)
            {
                _logger.Error(string.Format(StringTable.LoadItemsErrorFormat(), (object)groupId));
                itemsResult = new DebtAccount();
            }

            // Load failures leave ItemList empty, so such a group writes nothing.
            if (itemsResult.ItemList.Any() && htGuids.ContainsKey(groupId))
            {
                writer.WriteLine(StringTable.BlockTitleFormat(), htGuids[groupId]);
                writer.WriteLine(StringTable.BlockStart());

                var funcString2Writer = GetFuncAppendString(keyGuid);
                AppendRows(itemsResult, writer, funcString2Writer);

                writer.WriteLine(StringTable.BlockEnd());
            }
        }

        /// <summary>
        /// Delegates to the enumerable overload using the dataset's row list.
        /// </summary>
        private void AppendRows(DebtAccount items, TextWriter writer, Func<DebtAccount.ItemListRow, string> func2GetString2Export)
        {
            AppendRows(items.ItemList, writer, func2GetString2Export);
        }

        /// <summary>
        /// Writes every row, even when the formatter returns an empty string, followed by the
        /// marked and flagged suffixes when set.
        /// </summary>
        private void AppendRows(IEnumerable<DebtAccount.ItemListRow> items, TextWriter writer, Func<DebtAccount.ItemListRow, string> func2GetString2Export)
        {
            foreach (var itemRow in items)
            {
                writer.Write(StringTable.RowStart());
                var dataString = func2GetString2Export(itemRow);
                writer.Write(dataString);

                if (itemRow.IsMarked)
                    writer.Write(StringTable.MarkedSuffix());

                if (itemRow.IsFlagged)
                    writer.Write(StringTable.FlaggedSuffix());

                writer.WriteLine(StringTable.RowEnd());
            }
        }

        /// <summary>
        /// Dictionary.Add throws on a duplicate id; ExportDocument catches that and aborts the
        /// export.
        /// </summary>
        private void FillItemKinds(ItemGroup dataSet, Dictionary<Guid, string> htGuids)
        {
            foreach (var row in dataSet.AssetCategories.Where(c => !c.IsDeleted && !c.IsSubgroup))
            {
                htGuids.Add(row.Id, row.Name);
            }
        }

        /// <summary>
        /// Same as FillItemKinds but keeps only the subgroup categories.
        /// </summary>
        private void FillSubgroups(ItemGroup dataSet, Dictionary<Guid, string> htSubgroups)
        {
            foreach (var row in dataSet.AssetCategories.Where(c => !c.IsDeleted && c.IsSubgroup))
            {
                htSubgroups.Add(row.Id, row.Name);
            }
        }

        /// <summary>
        /// Maps a group id to the function that renders one row. Groups not listed here, such as
        /// custom categories, fall back to the name-only formatter.
        /// </summary>
        private Func<DebtAccount.ItemListRow, string> GetFuncAppendString(Guid guid)
        {
            if (guid == RecordHelper.GetEnumGuid(RecordHelper.AssetGroup.FixedAssets) || guid == RecordHelper.GetEnumGuid(RecordHelper.AssetGroup.Transport)
                || guid == RecordHelper.GetEnumGuid(RecordHelper.AssetGroup.Equipment) || guid == RecordHelper.GetEnumGuid(RecordHelper.AssetGroup.Others)
                || guid == RecordHelper.GetEnumGuid(RecordHelper.AssetGroup.Resources) || guid == RecordHelper.GetEnumGuid(RecordHelper.AssetGroup.IncompleteProduction)
                || guid == RecordHelper.GetEnumGuid(RecordHelper.AssetGroup.FinishedProducts) || guid == RecordHelper.GetEnumGuid(RecordHelper.AssetGroup.FloatingOthers))
            {
                // Value-type groups render name, quantity, amount and number.
                return new Func<DebtAccount.ItemListRow, string>(this.AppendValueString);
            }

            if (guid == RecordHelper.GetEnumGuid(RecordHelper.AssetGroup.Buildings) || guid == RecordHelper.GetEnumGuid(RecordHelper.AssetGroup.Constructions)
                || guid == RecordHelper.GetEnumGuid(RecordHelper.AssetGroup.LandPlot) || guid == RecordHelper.GetEnumGuid(RecordHelper.AssetGroup.InsulatedSpace))
            {
                // Real-estate groups render name plus details parsed from the Info JSON.
                return new Func<DebtAccount.ItemListRow, string>(this.AppendObjectString);
            }

            if (guid == RecordHelper.GetEnumGuid(RecordHelper.AssetGroup.IntangibleAssets) || guid == RecordHelper.GetEnumGuid(RecordHelper.AssetGroup.IncompleteConstruction)
                || guid == RecordHelper.GetEnumGuid(RecordHelper.AssetGroup.LongInvestments) || guid == RecordHelper.GetEnumGuid(RecordHelper.AssetGroup.ExtrafloatingOthers)
                || guid == RecordHelper.GetEnumGuid(RecordHelper.AssetGroup.ShortInvestments))
            {
                // These groups render the name only; the last line of the method returns the same
                // function for unknown ids.
                return new Func<DebtAccount.ItemListRow, string>(this.AppendItemRegistry);
            }

            if (guid == RecordHelper.GetEnumGuid(RecordHelper.AssetGroup.ValueAddedTax))
            {
                return new Func<DebtAccount.ItemListRow, string>(this.AppendDatedString);
            }

            if (guid == RecordHelper.GetEnumGuid(RecordHelper.AssetGroup.CashAssets))
            {
                // Cash rows need bank account labels, which only AppendAccounts supplies, so
                // callers must route cash groups there.
                throw new NotSupportedException(string.Format(StringTable.UnsupportedGroupFormat(), StringTable.CashAssetsName()));
            }

            return new Func<DebtAccount.ItemListRow, string>(this.AppendItemRegistry);
        }

        /// <summary>
        /// A row with no name renders as empty regardless of its other fields. Example: name,
        /// quantity 2, amount 500 and number set give the name, the quantity text, the amount text,
        /// a separator and then the number.
        /// </summary>
        private string AppendValueString(DebtAccount.ItemListRow item)
        {
            StringBuilder str = new StringBuilder();

            if (!string.IsNullOrEmpty(item.Name))
            {
                str.Append(item.Name);
            }
            else return string.Empty;

            if (!item.IsQuantityNull())
            {
                str.AppendFormat(StringTable.QuantityFormat(), item.Quantity);
            }

            // The number is written only when the amount is present; a number with no amount is
            // dropped.
            if (!item.IsAmountNull())
            {
                str.AppendFormat(StringTable.AmountFormat(), item.Amount);
                if (!item.IsNumberNull() && !string.IsNullOrEmpty(item.Number))
                {
                    if (str.Length > 0) str.Append(StringTable.ListSeparator());
                    str.Append(item.Number);
                }
            }
            return str.ToString();
        }

        /// <summary>
        /// Returns the name, followed by any real-estate details that parse from the Info JSON, in
        /// a fixed order.
        /// </summary>
        private string AppendObjectString(DebtAccount.ItemListRow item)
        {
            StringBuilder str = new StringBuilder();

            if (!string.IsNullOrEmpty(item.Name))
            {
                str.Append(item.Name);
            }
            else return string.Empty;

            if (!item.IsInfoNull() && !string.IsNullOrEmpty(item.Info))
            {
                RealEstateInfo realEstate = null;
                try
                {
                    // Invalid JSON is logged with the row id and the row then falls back to the
                    // name alone.
                    realEstate = JsonConvert.DeserializeObject<RealEstateInfo>(item.Info);
                }
                catch (Exception)
                {
                    _logger.Error(string.Format(StringTable.InfoParseErrorFormat(), (object)item.Id));
                }

                if (realEstate != null)
                {
                    if (!string.IsNullOrEmpty(realEstate.KadastrNumber))
                    {
                        str.AppendFormat(StringTable.KadastrNumberFormat(), realEstate.KadastrNumber);
                    }
                    if (!string.IsNullOrEmpty(realEstate.Appointment))
                    {
                        str.AppendFormat(StringTable.AppointmentFormat(), realEstate.Appointment);
                    }
                    // The area is written only when it is strictly positive, so zero or negative
                    // values are omitted.
                    if (realEstate.SquareObject > 0d)
                    {
                        str.AppendFormat(StringTable.SquareFormat(), realEstate.SquareObject);
                    }
                    if (!string.IsNullOrEmpty(realEstate.Address))
                    {
                        str.AppendFormat(StringTable.AddressFormat(), realEstate.Address);
                    }
                }
            }
            return str.ToString();
        }

        /// <summary>
        /// An empty or null name becomes string.Empty, so the row is written without text.
        /// </summary>
        private string AppendItemRegistry(DebtAccount.ItemListRow item)
        {
            if (string.IsNullOrEmpty(item.Name))
                return string.Empty;

            return item.Name;
        }

        /// <summary>
        /// Builds the debtor line from the code and a net total; a row with no code yields empty
        /// text.
        /// </summary>
        private string GetDebtorText(DebtorsDataSet.DebtorsRow row)
        {
            if (string.IsNullOrEmpty(row.Code))
                return string.Empty;

            // Flagged rows keep a total of zero. Otherwise the total is balance minus interest,
            // limit, rate and ceiling, with null fields skipped: 1000, 100, 50, null, 0 gives 850.
            decimal total = default(decimal);
            if (!row.IsFlagged)
            {
                // Each step is computed in double arithmetic and converted back to decimal, so the
                // total carries double precision.
                if (!row.IsBalanceNull())
                    total = new decimal(Convert.ToDouble(total) + row.Balance);

                if (!row.IsInterestNull())
                    total = new decimal(Convert.ToDouble(total) - row.Interest);

                if (!row.IsLimitNull())
                    total = new decimal(Convert.ToDouble(total) - row.Limit);

                if (!row.IsRateNull())
                    total = new decimal(Convert.ToDouble(total) - row.Rate);

                if (!row.IsCeilingNull())
                    total = new decimal(Convert.ToDouble(total) - row.Ceiling);
            }
            return string.Format(StringTable.DebtorFormat(), total, row.Code);
        }

        /// <summary>
        /// Renders the name plus the formatted date when present; it is used for the value added
        /// tax group.
        /// </summary>
        private string AppendDatedString(DebtAccount.ItemListRow item)
        {
            StringBuilder str = new StringBuilder();

            if (!string.IsNullOrEmpty(item.Name))
            {
                str.Append(item.Name);
            }
            else return string.Empty;

            if (!item.IsDateNull())
            {
                str.AppendFormat(StringTable.DateFormat(), CommonHelpers.FormatDateWithMarkers(item.Date));
            }
            return str.ToString();
        }

        /// <summary>
        /// A missing bank name returns empty text, which makes AppendAccounts skip the row.
        /// </summary>
        private string AppendAccountString(DebtAccount.ItemListRow item, RowLabels labels)
        {
            StringBuilder str = new StringBuilder();

            if (!string.IsNullOrEmpty(labels.BankName))
            {
                str.AppendFormat(StringTable.AccountFormat(), labels.BankName, labels.AccountNumber);
            }
            else return string.Empty;

            // The number part is written only when a date exists; without a date the line ends
            // after the bank and account.
            if (!item.IsDateNull())
            {
                str.AppendFormat(StringTable.AccountDateFormat(), CommonHelpers.FormatDateWithMarkers(item.Date));
                // A number that is empty, null, or equal to the table string after lowercasing is
                // treated as absent and replaced by the no-number text.
                if (!item.IsNumberNull() && !string.IsNullOrEmpty(item.Number) && item.Number.ToLower() != StringTable.CachedString993())
                    str.AppendFormat(StringTable.NumberFormat(), item.Number);
                else
                    str.Append(StringTable.NoNumberText());
            }
            return str.ToString();
        }

        /// <summary>
        /// Cash rows follow the same date and number rules as account rows but start with the item
        /// name and not with bank data.
        /// </summary>
        private string AppendCashString(DebtAccount.ItemListRow item)
        {
            StringBuilder str = new StringBuilder();

            if (!string.IsNullOrEmpty(item.Name))
            {
                str.Append(item.Name);
            }
            else return string.Empty;

            if (!item.IsDateNull())
            {
                str.AppendFormat(StringTable.AccountDateFormat(), CommonHelpers.FormatDateWithMarkers(item.Date));
                if (!item.IsNumberNull() && !string.IsNullOrEmpty(item.Number) && item.Number.ToLower() != StringTable.CachedString993())
                    str.AppendFormat(StringTable.NumberFormat(), item.Number);
                else
                    str.Append(StringTable.NoNumberText());
            }
            return str.ToString();
        }

        #endregion [ Private Methods ]

        /// <summary>
        /// Holds the bank name and account number resolved for one account; instances live in the
        /// htAccounts cache for one export.
        /// </summary>
        private class RowLabels
        {
            public string BankName { get; set; }

            public string AccountNumber { get; set; }
        }
    }
}
