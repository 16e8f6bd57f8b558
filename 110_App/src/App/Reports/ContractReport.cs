/*
 * Groups ReadModel records into ReportGroup sections and writes them to an Excel worksheet through
 * Office interop, with a final totals row. The constructor stores the period, the records and the
 * check-box states, and rebuilds the static header and width arrays from those states. BuildGroups
 * must run next: it resolves counterparties through a per-call cache, fills Sections and
 * accumulates the two running totals. WriteReport then lays out each section as merged cell blocks
 * from row 2, using the same check-box flags to add or leave out the INN, OGRN and bank-details
 * columns. It ends by calling WriteTotalsRow, which writes on the row after the last section.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Data;
using System.IO;
using System.Runtime.InteropServices;
using System.Linq;

using GARTARO.Domain;
using OBVEVO.Domain.Bank;

using Excel = Microsoft.Office.Interop.Excel;

using App.Data5;
using App.Resources;
using CreditorRegistry;
using DataAccess;

namespace App.Reports
{
    public class ContractReport : IWorksheetExporter
    {
		/// <summary>
		/// These arrays are static, so all instances share them: each constructor call overwrites
		/// both from its own check-box states, and the most recently constructed report decides
		/// what ColumnHeaders, ColumnWidths and WriteTotalsRow see.
		/// </summary>
		static string[] headerNames;
		static double[] columnsSizes;

        /// <summary>
        /// Passed to DocumentPaths.GetFirstAccountPath to choose the folder that FilePath points
        /// into.
        /// </summary>
        private readonly Guid _invoiceCreatorInstanceId = Guid.Empty;

        /// <summary>
        /// Дата составления
        /// </summary>
        private readonly DateTime _invoiceDateFrom;
        /// <summary>
        /// Like _invoiceDateFrom, only printed as a short date in Title; neither date filters the
        /// records in this class.
        /// </summary>
        private readonly DateTime _invoiceDateTo;
        /// <summary>
        /// Полный путь к файлу
        /// </summary>
        private string _sourceFilePath;

        /// <summary>
        /// Built on first read by combining the account folder with StringTable.InvoiceFileName,
        /// then cached for later reads.
        /// </summary>
        public string FilePath
        {
            get
            {
                // A null or empty cached value counts as not yet computed.
                if (!string.IsNullOrEmpty(_sourceFilePath)) return _sourceFilePath;
                return _sourceFilePath = Path.Combine(DocumentPaths.GetFirstAccountPath(_invoiceCreatorInstanceId), StringTable.InvoiceFileName);
            }
        }

        private string _invoiceHeaderText = string.Empty;

        /// <summary>
        /// Built on first read, so the timestamp inside it is the time of that first read, not of
        /// construction.
        /// </summary>
        public string Title
        {
            get
            {
                if (string.IsNullOrEmpty(_invoiceHeaderText)) _invoiceHeaderText = GenerateInvoiceHeaderText();
                return _invoiceHeaderText;
            }
        }

        public string[] ColumnHeaders { get { return headerNames; } }
        public double[] ColumnWidths { get { return columnsSizes; } }

        /// <summary>
        /// Stays null until BuildGroups or the setter fills it; WriteReport casts every element to
        /// ReportGroup, so any other IRowData type here makes that cast throw.
        /// </summary>
        public IEnumerable<IRowData> Sections
        {
            get { return _groupedViolations; }
            set { _groupedViolations = value; }
        }

        /// <summary>
        /// Enumerated once, by BuildGroups.
        /// </summary>
        private readonly IEnumerable<ReadModel> _violations;
        private IEnumerable<IRowData> _groupedViolations;
        /// <summary>
        /// Next worksheet row to write. WriteReport advances it past every payment and child row,
        /// and WriteTotalsRow then writes at whatever row it has reached, so the totals come last.
        /// </summary>
        private int _currentRow;

        /// <summary>
        /// Общая сумма
        /// </summary>
        private decimal _overallCost;

        /// <summary>
        /// Общее количество
        /// </summary>
        private decimal _overallAmount;


        /// <summary>
        /// Read both by GenerateHeaderNames and by WriteReport, so the optional header columns and
        /// the written cells line up only while the same flags are in force.
        /// </summary>
        private readonly CheckBoxStates _checkBoxStates;

        /// <summary>
        /// Does not group anything; BuildGroups must be called before WriteReport, otherwise
        /// Sections is still null.
        /// </summary>
        public ContractReport(Guid invoiceCreatorInstanceId, DateTime invoiceDateFrom, DateTime invoiceDateTo,
            IEnumerable<ReadModel> violations, CheckBoxStates checkBoxStates)
        {
            _invoiceCreatorInstanceId = invoiceCreatorInstanceId;

            _invoiceDateFrom = invoiceDateFrom;
            _invoiceDateTo = invoiceDateTo;
            _violations = violations;
            _checkBoxStates = checkBoxStates;

            GenerateHeaderNames();
        }

        /// <summary>
        /// Builds the header names and column widths as two parallel lists whose positions must
        /// match each other and the column order WriteReport uses. Example: with only INN checked,
        /// the headers are debtor, bank, INN, article, measuring, count, and the widths are 36, 58,
        /// 22, 22, 16, 22.
        /// </summary>
        private void GenerateHeaderNames()
        {
            List<string> names = new List<string>() { StringTable.DebitorHeader, StringTable.DebitorBankHeader };

            if (_checkBoxStates.isInnChecked) names.Add(StringTable.DebitorInnHeader);
            if (_checkBoxStates.isOgrnChecked) names.Add(StringTable.DebitorOgrnHeader);
            if (_checkBoxStates.isBankDetailsChecked) names.Add(StringTable.CreditorHeader);

            names.Add(StringTable.ArcticleShortDesignHeader);
            names.Add(StringTable.MeasuringHeader);
            names.Add(StringTable.CountHeader);

            headerNames = names.ToArray();


            // One width for each header added above, in the same order; adding a header without
            // its width shifts every later width by one column.
            List<double> sizes = new List<double>() { 36, 58 };

            if (_checkBoxStates.isInnChecked) sizes.Add(22);
            if (_checkBoxStates.isOgrnChecked) sizes.Add(22);
            if (_checkBoxStates.isBankDetailsChecked) sizes.Add(65);

            sizes.Add(22);
            sizes.Add(16);
            sizes.Add(22);
            columnsSizes = sizes.ToArray();
        }

        /// <summary>
        /// InvoiceFormedHeader gets three arguments: the start date and end date as short date
        /// strings, and the current time formatted with TimeStampFormat.
        /// </summary>
        private string GenerateInvoiceHeaderText()
        {
            string formedHeader = string.Format(StringTable.InvoiceFormedHeader, _invoiceDateFrom.ToShortDateString(), _invoiceDateTo.ToShortDateString(),
                DateTime.Now.ToString(StringTable.TimeStampFormat));
            return formedHeader;
        }

        /// <summary>
        /// Returns null for Guid.Empty without a lookup. Otherwise it answers from the cache or
        /// loads the contact by key and keeps the first row returned.
        /// </summary>
        public static BankContactCollection.ContactRow FindCounterparty(Dictionary<Guid, BankContactCollection.ContactRow> cache, Guid id)
        {
            if (id == Guid.Empty) return null;
            BankContactCollection.ContactRow contact = null;
            if (cache.ContainsKey(id)) contact = cache[id];
            else
            {
                BankContactCollection contacts = AddressRepository.LoadByKey(id, null, null);
                if (contacts.Objects.Any())
                {
                    contact = contacts.Objects[0];
                    // Only found contacts are cached; an id with no rows returns null and is
                    // looked up again on every later call.
                    cache.Add(id, contact);
                }
            }
            return contact;
        }

        /// <summary>
        /// Null gives an empty string. A non-person contact, or a person with a non-empty fullName,
        /// gives fullName, even when a non-person's fullName is empty. Only a person with an empty
        /// fullName falls back to name.
        /// </summary>
        public static string GetCounterpartyName(BankContactCollection.ContactRow contact)
        {
            if (contact == null) return string.Empty;
            if (!contact.IsPerson() || !string.IsNullOrEmpty(contact.fullName)) return contact.fullName;
            return contact.name;

        }

        /// <summary>
        /// Null gives an empty string. IsIP contacts get their details assembled from five separate
        /// fields; all other contacts use the single BankInfo text. A contact with no details gets
        /// NotSignedPlaceholder.
        /// </summary>
        public static string GetBankDetails(BankContactCollection.ContactRow contact)
        {
            if (contact == null) return string.Empty;
            if (contact.IsIP)
            {
                BankDetailsInfo info = new BankDetailsInfo();
                // Each field becomes empty when the row flags it as empty or its text is empty, so
                // no null reaches BankDetailsInfo.
                info.PaymentAccount = contact.IsPaymentAccountEmpty() || string.IsNullOrEmpty(contact.PaymentAccount) ? string.Empty : contact.PaymentAccount;
                info.Branch = contact.IsBranchEmpty() || string.IsNullOrEmpty(contact.Branch) ? string.Empty : contact.Branch;
                info.Name = contact.IsBankNameEmpty() || string.IsNullOrEmpty(contact.BankName) ? string.Empty : contact.BankName;
                info.BIK = contact.IsBankBikEmpty() || string.IsNullOrEmpty(contact.Bik) ? string.Empty : contact.Bik;
                info.CorrespondentAccount = contact.IsCorrespondentAccountEmpty() || string.IsNullOrEmpty(contact.CorrespondentAccount) ? string.Empty : contact.CorrespondentAccount;
                // When all five fields are blank, the placeholder is returned instead of whatever
                // BankDetailsInfo.ToString would format from empty parts.
                if (string.IsNullOrEmpty(info.PaymentAccount) && string.IsNullOrEmpty(info.Branch) && string.IsNullOrEmpty(info.Name) && string.IsNullOrEmpty(info.BIK) && string.IsNullOrEmpty(info.CorrespondentAccount))
                {
                    return StringTable.NotSignedPlaceholder;
                }
                return info.ToString();
            }
            else
            {
                if (contact.IsBankInfoEmpty() || string.IsNullOrEmpty(contact.BankInfo)) return StringTable.NotSignedPlaceholder;
                return contact.BankInfo;
            }
        }

        /// <summary>
        /// Builds one group per distinct TenantId, but records that share a non-empty UserId
        /// collapse into the first group created for that UserId. Example: A(T1, U1), B(T2, U1),
        /// C(T1, no user). A creates G1, registered under T1 and U1. B finds G1 through U1. C finds
        /// G1 through T1. G1 ends with three payments, and only A's Amount goes into _overallCost.
        /// </summary>
        public void BuildGroups()
        {
            // Groups keyed by TenantId; its values become Sections.
            Dictionary<Guid, ReportGroup> legalProfileDict = new Dictionary<Guid, ReportGroup>();
            // Contact cache shared by every FindCounterparty call in this build.
            Dictionary<Guid, BankContactCollection.ContactRow> innOrganizationDict = new Dictionary<Guid, BankContactCollection.ContactRow>();
            // Groups keyed by UserId, so different tenants with the same user reuse one group.
            Dictionary<Guid, ReportGroup> mergedViolations = new Dictionary<Guid, ReportGroup>();

            foreach (ReadModel violation in _violations)
            {
                ReportGroup holder = null;
                // A tenant already seen reuses its group, whichever branch created it.
                if (legalProfileDict.ContainsKey(violation.TenantId))
                {
                    holder = legalProfileDict[violation.TenantId];
                }
                else if (violation.UserId != default(Guid))
                {
                    // Reached only when the record has a non-empty UserId.
                    if (mergedViolations.ContainsKey(violation.UserId))
                    {
                        // The reused group is not registered under this record's TenantId, so the
                        // group appears once in Sections, and later records for that tenant come
                        // back through this same lookup.
                        holder = mergedViolations[violation.UserId];
                    }
                    else
                    {
                        // The contact is found by the record's Id, not by TenantId or UserId.
                        BankContactCollection.ContactRow debtorOrganization = FindCounterparty(innOrganizationDict, violation.Id);

                        // In this branch, Inn and Ogrn come from the record's Name and
                        // Description, with the placeholder used when they are empty, instead of
                        // from the contact.
                        holder = new ReportGroup
                        {
                            	Name = ReportGroup.GetCaption(violation.Status, violation.Version, violation.IsActive),
                            	Reference = GetCounterpartyName(debtorOrganization),
                            	Inn = string.IsNullOrEmpty(violation.Name) ? StringTable.NotSignedPlaceholder : violation.Name,
                            	Ogrn = string.IsNullOrEmpty(violation.Description) ? StringTable.NotSignedPlaceholder : violation.Description,
                            	BankDetails = GetBankDetails(debtorOrganization),
                            	Amount = violation.Amount
                        };

                        // Each registry row loaded for this UserId becomes a child line pointing
                        // to another profile, except the row for the current tenant.
                        foreach (CreditorRegistryDataSet.CreditorRegistryRow registryRow in AmountQueries.LoadRecord(violation.UserId, null).Violations)
                        {
                            // Skips the current tenant's own row so the group does not list itself
                            // as a duplicate.
                            if (registryRow.Identifier == violation.TenantId) continue;
                            debtorOrganization = FindCounterparty(innOrganizationDict, registryRow.ContactId);

                            var duplicateHolder = new ReportGroup
                            {
                                Reference = string.Format(StringTable.SeeInvoiceProfile, GetCounterpartyName(debtorOrganization)),
                                Inn = debtorOrganization == null || string.IsNullOrEmpty(debtorOrganization.Inn) ? StringTable.NotSignedPlaceholder : debtorOrganization.Inn,
                                Ogrn = debtorOrganization == null || string.IsNullOrEmpty(debtorOrganization.Ogrn) ? StringTable.NotSignedPlaceholder : debtorOrganization.Ogrn,
                                BankDetails = GetBankDetails(debtorOrganization),
                            };

                            holder.Children.Add(duplicateHolder);
                        }


                        // Both Add calls follow lookups that just missed, so neither key can
                        // already be present.
                        legalProfileDict.Add(violation.TenantId, holder);
                        mergedViolations.Add(violation.UserId, holder);

                        // The group's Amount is counted once, when the group is created; later
                        // records merged into it add nothing to the cost.
                        _overallCost += violation.Amount;
                    }
                }
                else
                {
                    // Records without a UserId are never merged and get no child lines; Inn and
                    // Ogrn come from the contact here.
                    BankContactCollection.ContactRow debtorOrganization = FindCounterparty(innOrganizationDict, violation.Id);

                    holder = new ReportGroup
                    {
                        	Name = ReportGroup.GetCaption(violation.Status, violation.Version, violation.IsActive),
                        	Reference = GetCounterpartyName(debtorOrganization),
                        	Inn = debtorOrganization == null || string.IsNullOrEmpty(debtorOrganization.Inn) ? StringTable.NotSignedPlaceholder : debtorOrganization.Inn,
                        	Ogrn = debtorOrganization == null || string.IsNullOrEmpty(debtorOrganization.Ogrn) ? StringTable.NotSignedPlaceholder : debtorOrganization.Ogrn,
                        	BankDetails = GetBankDetails(debtorOrganization),
                        	Amount = violation.Amount
                    };

                    legalProfileDict.Add(violation.TenantId, holder);

                    _overallCost += violation.Amount;
                }

                // Every record adds exactly one payment, so each group built here has at least one
                // payment row.
                List<PaymentEntry> rows = holder.Payments;

                PaymentEntry newRow = new PaymentEntry();
                newRow.Date = violation.CreatedAt;
                newRow.Amount = violation.Total;

                rows.Add(newRow);
                // Unlike the cost, every record's Total counts toward the overall amount.
                _overallAmount += violation.Total;
            }



            // OrderBy is deferred, so each enumeration of Sections sorts the dictionary values by
            // caption again.
            Sections = legalProfileDict.Values.OrderBy(h => h.Name);
        }


        /// <summary>
        /// Returns false for every call, so no cell is skipped.
        /// </summary>
        public bool ShouldSkipCell(Excel.Range lastRow, object overallCost)
        {
            return false;
        }



        /// <summary>
        /// Writes each section as a block of rows: the caption and cost cells span all of the
        /// section's rows, the reference and optional columns span only its payment rows, and child
        /// lines fill the rows below. It then adds the totals row, borders, autofit, font size and
        /// wrapping, and always returns true.
        /// </summary>
        public bool WriteReport(Action<string, int> updateExcelProgressInfo, Excel.Worksheet worksheet)
        {

            ((Excel._Worksheet)worksheet).get_Range(((Excel._Worksheet)worksheet).Cells[1, 1], ((Excel._Worksheet)worksheet).Cells[1, 6]).Font.Bold = true;

            // Serves both as the first data row, under the header row, and as the counter handed
            // to the progress computation.
            int initialProgress = 2;

            // Share of progress for each section. Example: 4 sections give 50 / 5 = 10.
            double singleInvoicePercentage = 50d / (Sections.Count() + 1);

            _currentRow = initialProgress;

            foreach (ReportGroup h in Sections.Cast<ReportGroup>())
            {
                int headerColumn = 1;
                int rowCount = h.Payments.Count();
                int duplicatesCount = h.Children.Count();

                // The caption spans payments plus children. Example: from row 5, with 2 payments
                // and 1 child, it merges rows 5 to 7.
                Excel.Range debtorNameString = ((Excel._Worksheet)worksheet).get_Range(((Excel._Worksheet)worksheet).Cells[_currentRow, headerColumn], ((Excel._Worksheet)worksheet).Cells[_currentRow + rowCount + duplicatesCount - 1, headerColumn]);
                debtorNameString.Merge(Type.Missing);
                debtorNameString.VerticalAlignment = Excel.XlVAlign.xlVAlignCenter;
                debtorNameString.HorizontalAlignment = Excel.XlHAlign.xlHAlignCenter;
                debtorNameString.Value = h.Name;
                ++headerColumn;

                // Covers only the payment rows, because each child line writes its own reference
                // in this column.
                Excel.Range debtorBankString = ((Excel._Worksheet)worksheet).get_Range(((Excel._Worksheet)worksheet).Cells[_currentRow, headerColumn], ((Excel._Worksheet)worksheet).Cells[_currentRow + rowCount - 1, headerColumn]);
                debtorBankString.Merge(Type.Missing);
                debtorBankString.VerticalAlignment = Excel.XlVAlign.xlVAlignCenter;
                debtorBankString.HorizontalAlignment = Excel.XlHAlign.xlHAlignLeft;
                debtorBankString.Value = h.Reference;
                ++headerColumn;

                // The optional columns are written in the same order GenerateHeaderNames adds
                // them, so headerColumn stays aligned with the headers.
                if (_checkBoxStates.isInnChecked)
                {
                    Excel.Range innString = ((Excel._Worksheet)worksheet).get_Range(((Excel._Worksheet)worksheet).Cells[_currentRow, headerColumn], ((Excel._Worksheet)worksheet).Cells[_currentRow + rowCount - 1, headerColumn]);
                    innString.Merge(Type.Missing);
                    innString.VerticalAlignment = Excel.XlVAlign.xlVAlignCenter;
                    innString.HorizontalAlignment = Excel.XlHAlign.xlHAlignLeft;
                    // The text number format keeps identifiers as typed text rather than letting
                    // Excel turn them into numbers.
                    innString.NumberFormat = StringTable.TextNumberFormat;
                    string inn = h.Inn;
                    innString.Value = inn;
                    ++headerColumn;
                }

                if (_checkBoxStates.isOgrnChecked)
                {
                    Excel.Range ogrnString = ((Excel._Worksheet)worksheet).get_Range(((Excel._Worksheet)worksheet).Cells[_currentRow, headerColumn], ((Excel._Worksheet)worksheet).Cells[_currentRow + rowCount - 1, headerColumn]);
                    ogrnString.Merge(Type.Missing);
                    ogrnString.VerticalAlignment = Excel.XlVAlign.xlVAlignCenter;
                    ogrnString.HorizontalAlignment = Excel.XlHAlign.xlHAlignLeft;
                    ogrnString.NumberFormat = StringTable.TextNumberFormat;
                    string ogrn = h.Ogrn;
                    ogrnString.Value = ogrn;
                    ++headerColumn;
                }

                if (_checkBoxStates.isBankDetailsChecked)
                {
                    Excel.Range creditorString = ((Excel._Worksheet)worksheet).get_Range(((Excel._Worksheet)worksheet).Cells[_currentRow, headerColumn], ((Excel._Worksheet)worksheet).Cells[_currentRow + rowCount - 1, headerColumn]);
                    creditorString.Merge(Type.Missing);
                    creditorString.VerticalAlignment = Excel.XlVAlign.xlVAlignTop;
                    creditorString.HorizontalAlignment = Excel.XlHAlign.xlHAlignLeft;
                    creditorString.Value = h.BankDetails;
                    ++headerColumn;
                }

                // The cost spans every row of the section, so it appears once per group.
                Excel.Range overallCostString = ((Excel._Worksheet)worksheet).get_Range(((Excel._Worksheet)worksheet).Cells[_currentRow, headerColumn], ((Excel._Worksheet)worksheet).Cells[_currentRow + rowCount + duplicatesCount - 1, headerColumn]);
                overallCostString.Merge(Type.Missing);
                // The format is applied to the whole column and is set again for each section.
                overallCostString.EntireColumn.NumberFormat = StringTable.CurrencyFormat();
                overallCostString.VerticalAlignment = Excel.XlVAlign.xlVAlignCenter;
                overallCostString.HorizontalAlignment = Excel.XlHAlign.xlHAlignRight;
                overallCostString.Value = h.Amount;
                ++headerColumn;

                // This is the entry written last. The loop below runs in descending date order,
                // so the extended merge falls on the final payment row.
                PaymentEntry lastRowInSection = h.Payments.OrderByDescending(p => p.Date).Last();

                // Writes newest payments first, one row each.
                foreach (PaymentEntry row in h.Payments.OrderByDescending(p => p.Date))
                {
                    int rowSpan = 0;

                    // Only the last-written payment spans the child rows. Example: with 2 payments
                    // and 1 child starting at row 5, the first takes row 5 and the second merges
                    // rows 6 to 7 in the date and amount columns.
                    if (lastRowInSection == row) rowSpan = duplicatesCount;
                    // With rowSpan 0, the range is the single cell on the current row.
                    Excel.Range codeRange = ((Excel._Worksheet)worksheet).get_Range(((Excel._Worksheet)worksheet).Cells[_currentRow, headerColumn], ((Excel._Worksheet)worksheet).Cells[_currentRow + rowSpan, headerColumn]);
                    codeRange.Merge(Type.Missing);
                    codeRange.EntireColumn.NumberFormat = StringTable.DateFormatString;
                    codeRange.VerticalAlignment = Excel.XlVAlign.xlVAlignBottom;
                    codeRange.HorizontalAlignment = Excel.XlHAlign.xlHAlignRight;
                    codeRange.Value = row.Date;

                    Excel.Range amountRange = ((Excel._Worksheet)worksheet).get_Range(((Excel._Worksheet)worksheet).Cells[_currentRow, headerColumn + 1], ((Excel._Worksheet)worksheet).Cells[_currentRow + rowSpan, headerColumn + 1]);
                    amountRange.Merge(Type.Missing);
                    amountRange.EntireColumn.NumberFormat = StringTable.CurrencyFormat();
                    amountRange.VerticalAlignment = Excel.XlVAlign.xlVAlignBottom;
                    amountRange.HorizontalAlignment = Excel.XlHAlign.xlHAlignRight;
                    amountRange.Value = row.Amount;
                    // Advances one row even after a merged span, so child lines start inside the
                    // date and amount merge and fill only the earlier columns.
                    _currentRow++;
                }

                foreach (ReportGroup duplicateNotice in h.Children)
                {
                    // Column 1 is skipped because the caption merge already covers these rows.
                    int currentColumn = 2;

                    Excel.Range duplicateShortName = (Excel.Range)((Excel._Worksheet)worksheet).Cells[_currentRow, currentColumn];
                    duplicateShortName.VerticalAlignment = Excel.XlVAlign.xlVAlignCenter;
                    duplicateShortName.HorizontalAlignment = Excel.XlHAlign.xlHAlignLeft;
                    duplicateShortName.Value = duplicateNotice.Reference;
                    ++currentColumn;

                    if (_checkBoxStates.isInnChecked)
                    {
                        Excel.Range duplicateInn = (Excel.Range)((Excel._Worksheet)worksheet).Cells[_currentRow, currentColumn];
                        duplicateInn.VerticalAlignment = Excel.XlVAlign.xlVAlignTop;
                        duplicateInn.HorizontalAlignment = Excel.XlHAlign.xlHAlignLeft;
                        duplicateInn.NumberFormat = StringTable.TextNumberFormat;
                        duplicateInn.Value = duplicateNotice.Inn;
                        ++currentColumn;
                    }

                    if (_checkBoxStates.isOgrnChecked)
                    {
                        Excel.Range duplicateOgrn = (Excel.Range)((Excel._Worksheet)worksheet).Cells[_currentRow, currentColumn];
                        duplicateOgrn.VerticalAlignment = Excel.XlVAlign.xlVAlignTop;
                        duplicateOgrn.HorizontalAlignment = Excel.XlHAlign.xlHAlignLeft;
                        duplicateOgrn.NumberFormat = StringTable.TextNumberFormat;
                        duplicateOgrn.Value = duplicateNotice.Ogrn;
                        ++currentColumn;
                    }

                    if (_checkBoxStates.isBankDetailsChecked)
                    {
                        Excel.Range duplicatePrn = (Excel.Range)((Excel._Worksheet)worksheet).Cells[_currentRow, currentColumn];
                        duplicatePrn.VerticalAlignment = Excel.XlVAlign.xlVAlignTop;
                        duplicatePrn.HorizontalAlignment = Excel.XlHAlign.xlHAlignLeft;
                        // No column increment is needed because this is the last optional column.
                        duplicatePrn.Value = duplicateNotice.BankDetails;
                    }

                    _currentRow++;
                }
                // The counter rises by one per section, starting from the first data row value.
                updateExcelProgressInfo(StringTable.WritingInvoice, ExcelExporter.ComputeProgress(singleInvoicePercentage, initialProgress++));

            }

            // Must run after the loop so that _currentRow points below the last section.
            WriteTotalsRow(worksheet);
            updateExcelProgressInfo(StringTable.ManualAdjustment, 90);
            // Spans from the header row to the totals row across all header columns, so borders
            // and autofit also cover the totals.
            Excel.Range rng = ((Excel._Worksheet)worksheet).get_Range(((Excel._Worksheet)worksheet).Cells[1, 1], ((Excel._Worksheet)worksheet).Cells[_currentRow, ColumnHeaders.Length]);
            rng.EntireColumn.AutoFit();
            Excel.Borders border = rng.Borders;
            border.LineStyle = Excel.XlLineStyle.xlContinuous;
            border.Weight = 2d;
            ((Excel._Worksheet)worksheet).Cells.Font.Size = 11;
            ((Excel._Worksheet)worksheet).Cells.WrapText = true;

            return true;
        }

        /// <summary>
        /// Writes the label across every column before the last three, the overall cost under the
        /// cost column, and the overall amount under the amount column. Example: with all options
        /// checked there are 8 headers, so the label fills columns 1 to 5, the cost goes in column
        /// 6 and the amount in column 8.
        /// </summary>
        public void WriteTotalsRow(Excel.Worksheet worksheet)
        {
            // The last three headers are the cost, date and amount columns that WriteReport writes
            // after the optional ones.
            int totalColumns = headerNames.Length - 3;

            Excel.Range totalCustomRange = ((Excel._Worksheet)worksheet).get_Range(((Excel._Worksheet)worksheet).Cells[_currentRow, 1], ((Excel._Worksheet)worksheet).Cells[_currentRow, totalColumns]);
            totalCustomRange.Merge(Type.Missing);
            totalCustomRange.HorizontalAlignment = Excel.XlHAlign.xlHAlignRight;
            totalCustomRange.Value = StringTable.TotalText;

            // Column totalColumns + 2 is the date column and is left empty.
            ExcelExporter.WriteCell((Excel.Range)((Excel._Worksheet)worksheet).Cells[_currentRow, totalColumns + 1], _overallCost);
            ExcelExporter.WriteCell((Excel.Range)((Excel._Worksheet)worksheet).Cells[_currentRow, totalColumns + 3], _overallAmount);

            ((Excel._Worksheet)worksheet)
                .get_Range(((Excel._Worksheet)worksheet).Cells[_currentRow, 1],
                    ((Excel._Worksheet)worksheet).Cells[_currentRow, totalColumns + 3]).Font.Bold = true;
        }
    }
}
