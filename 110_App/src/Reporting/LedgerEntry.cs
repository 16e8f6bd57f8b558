/*
 * Builds four COM-visible report models from typed dataset rows. LedgerEntry can be built in two
 * ways. From a registry row, it creates a new CreditorRow2 record in a fresh dataset and takes its
 * effective date from ScheduledOn. From an existing CreditorRow2, it keeps that row and takes its
 * effective date from CreatedOn. FilteredRecord turns a creditor row into display text through
 * DataSetLoader.BuildRecord and, when given a target id, decides HasMatch, loading linked registry
 * records if the direct comparison fails. ReportRow copies a registry row into display fields with
 * text forms of its amounts, and TotalsSummary carries caller-set totals with text accessors.
 */
#region Using directives

using System;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using AmaCore;
using App.Data4;
using App.Resources;
using CreditorRegistry;
using DataAccess;

#endregion

namespace Reporting
{
    [System.Runtime.InteropServices.ComVisible(true)]
    public class LedgerEntry
    {
        /// <summary>
        /// Stays -1 unless the CreditorRow2 constructor finds a non-null ColB; the registry-row
        /// constructor never assigns it.
        /// </summary>
        public long OwnerId;
        public long SourceId;
        public string SourceName;
        public long Number;
        /// <summary>
        /// Chooses the date EffectiveDate returns: true picks ScheduledOn, false picks CreatedOn.
        /// </summary>
        public bool UsesAltDate;
        public string Title;
        public DateTime CreatedOn;
        public DateTime UpdatedOn;
        public string Remarks;
        public string Code;
        public DateTime ScheduledOn;
        public Guid ExternalId;
        public Guid GroupId;
        public bool IsEnabled;
        /// <summary>
        /// Either the row handed to the CreditorRow2 constructor or the new row built by
        /// CreateRecord; returned by Record().
        /// </summary>
        private CreditorRegistryDataSet.CreditorRow2 record;

        public DateTime EffectiveDate()
        {
            // IIf evaluates both dates and returns object, so the result is converted back to
            // DateTime; for an entry built from a registry row this yields ScheduledOn, which
            // ApplyScheduleFrom copied from source.Created.
            return Conversions.ToDate(Interaction.IIf(UsesAltDate, ScheduledOn, CreatedOn));
        }

        public CreditorRegistryDataSet.CreditorRow2 Record()
        {
            return this.record;
        }

        public LedgerEntry(CreditorRegistryDataSet.CreditorRegistryRow source, bool isEnabled)
        {
            // Defaults set before reading the source; SourceId stays 0 and SourceName stays null
            // when their null checks below fail.
            this.OwnerId = -1L;
            this.Title = string.Empty;
            this.Remarks = string.Empty;
            this.Code = string.Empty;
            this.ScheduledOn = DateTime.MinValue;
            this.IsEnabled = true;
            // Typed dataset getters throw on DBNull, so each nullable column is checked before it
            // is read.
            if (!source.IsColumn08Null())
            {
                this.SourceId = source.Sequence;
            }
            if (!source.IsColumn50Null())
            {
                this.SourceName = source.Title;
            }
            this.Number = source.Amount;
            this.GroupId = source.Identifier;
            // CreatedOn is never assigned in this constructor and so stays DateTime.MinValue,
            // which is why UsesAltDate is forced true and EffectiveDate reads the ScheduledOn set
            // here.
            this.ApplyScheduleFrom(source);
            this.UsesAltDate = true;
            this.IsEnabled = isEnabled;
            // Runs last, after the public fields are filled, so Record() returns a row mirroring
            // the same source.
            this.CreateRecord(source);
        }

        public LedgerEntry(CreditorRegistryDataSet.CreditorRow2 row, bool includeCode, bool isEnabled)
        {
            this.OwnerId = -1L;
            this.Title = string.Empty;
            this.Remarks = string.Empty;
            this.Code = string.Empty;
            this.ScheduledOn = DateTime.MinValue;
            this.IsEnabled = true;
            // The caller's row object itself is stored, so Record() hands back that same instance.
            this.record = row;
            if (!row.IsColBNull())
            {
                this.OwnerId = row.Number;
            }
            if (!row.IsColhNull())
            {
                this.SourceId = row.Sequence;
            }
            if (!row.IsNameNull())
            {
                this.SourceName = row.Name2;
            }
            this.Number = row.Rank;
            this.Title = row.Name;
            this.UpdatedOn = row.ModifiedDate;
            this.CreatedOn = row.CreatedDate;
            this.ExternalId = row.RegistryId;
            // Code stays empty unless includeCode is true.
            if (includeCode)
            {
                this.Code = row.Code;
            }
            // Entries built from CreditorRow2 take their effective date from CreatedDate.
            this.UsesAltDate = false;
            this.GroupId = row.AltId;
            this.IsEnabled = isEnabled;
        }

        /// <summary>
        /// Public, so a caller can refresh ScheduledOn and Remarks from another registry row later;
        /// UsesAltDate is left unchanged.
        /// </summary>
        public void ApplyScheduleFrom(CreditorRegistryDataSet.CreditorRegistryRow source)
        {
            this.ScheduledOn = source.Created;
            this.Remarks = source.Notes;
        }

        private void CreateRecord(CreditorRegistryDataSet.CreditorRegistryRow source)
        {
            // Each entry gets its own new dataset, and the row is created in it through
            // LedgerRepository.
            var dataSet = new CreditorRegistryDataSet(); this.record = LedgerRepository.CreateEntry(dataSet);
            // RegistryId is set to Guid.Empty, and DueDate, CreatedDate and ModifiedDate all take
            // source.Created.
            this.record.RegistryId = Guid.Empty;
            this.record.DueDate = source.Created;
            this.record.Title = source.Notes;
            this.record.AltId = source.ProfileId;
            this.record.CreatedDate = source.Created;
            this.record.ModifiedDate = source.Created;
            this.record.LinkId = source.ContactId;
            // Sequence is copied only when Column08 is non-null, the same check the constructor
            // uses for SourceId.
            if (!source.IsColumn08Null())
            {
                this.record.Sequence = source.Sequence;
            }
            this.record.Rank = source.Amount;
        }
    }

    [System.Runtime.InteropServices.ComVisible(true)]
    public class FilteredRecord
    {
        public long NumericId;
        public string TextId;
        public DateTime Timestamp;
        public long Ordinal;
        public string Description;
        public string Title;
        public string Subtitle;
        public string Notes;
        public string Category;
        public string Group;
        public string Reference;
        /// <summary>
        /// Remains true when targetId is Guid.Empty; otherwise it reflects the matching below.
        /// </summary>
        public bool HasMatch;

        public FilteredRecord(CreditorRegistryDataSet.CreditorRow row, RecordTable.DocumentHeader header, bool useReference, Guid targetId, string reference)
        {
            this.NumericId = -1L;
            this.TextId = string.Empty;
            this.Timestamp = DateTime.MinValue;
            this.Description = string.Empty;
            this.Subtitle = string.Empty;
            this.Notes = string.Empty;
            this.Category = string.Empty;
            this.Group = string.Empty;
            this.Reference = string.Empty;
            this.HasMatch = true;
            // Supplies the text for Title, Subtitle, Notes, Category and Group.
            TextColumns columns = DataSetLoader.BuildRecord(row);
            // When Value4 is null, NumericId and TextId keep -1 and the empty string; otherwise
            // both come from row.C.
            if (!row.IsValue4Null())
            {
                this.NumericId = System.Convert.ToInt64(row.C);
                this.TextId = Conversions.ToString(row.C);
            }
            this.Timestamp = row.c;
            this.Ordinal = row.b;
            // Formats header.B and row.b with the StringTable.aVJ() template, the same pattern
            // ReportRow uses for Name and DisplayId.
            this.Description = string.Format(StringTable.aVJ(), header.B, row.b);
            this.Title = columns.Key;
            // The label is wrapped in the aZx template only when the account is not the Person2
            // group and the label is non-empty; otherwise the raw label, possibly null or empty,
            // is used.
            if (row.AccountId != RecordHelper.GetEnumGuid(RecordHelper.CreditorGroup.Person2) && !string.IsNullOrEmpty(columns.Label))
            {
                this.Subtitle = string.Format(StringTable.aZx(), columns.Label);
            }
            else
            {
                this.Subtitle = columns.Label;
            }
            this.Notes = columns.Street;
            this.Category = columns.Detail;
            this.Group = columns.Region;
            // Reference stays empty when useReference is false; when true, a non-empty reference
            // argument takes priority over row.E.
            if (useReference)
            {
                if (string.IsNullOrEmpty(reference))
                {
                    this.Reference = row.E;
                }
                else
                {
                    this.Reference = reference;
                }
            }
            if (targetId != Guid.Empty)
            {
                // The direct comparison on row.a is tried first; related records are loaded only
                // if it fails.
                this.HasMatch = (row.a == targetId);
                if (!this.HasMatch)
                {
                    var dataSet = new CreditorRegistryDataSet();
                    AmountQueries.LoadRecords(row.A, (row.D == 3 && row.d == 3), dataSet, false, false, DateTime.MinValue, false);
                    if (dataSet.a.RowCount > 0)
                    {
                        // Only registry rows with a non-null Column45 are searched, and each one
                        // triggers a LoadRecord by SupplierId.
                        List<CreditorRegistryDataSet.CreditorRegistryRow> rows = dataSet.a
                            .Cast<CreditorRegistryDataSet.CreditorRegistryRow>()
                            .Where(r => !r.IsColumn45Null())
                            .ToList();
                        foreach (CreditorRegistryDataSet.CreditorRegistryRow item in rows)
                        {
                            CreditorRegistryDataSet linked = AmountQueries.LoadRecord(item.SupplierId, null);
                            // HasMatch is overwritten for every searched item, so the loop stops
                            // at the first match; if no row qualifies, HasMatch keeps the false
                            // from the direct comparison.
                            this.HasMatch = linked.a.Any(r => r.ContactId == targetId);
                            if (this.HasMatch)
                            {
                                // Leaves the constructor early; every other field was already
                                // assigned above.
                                return;
                            }
                        }
                    }
                }
            }
        }
    }

    [System.Runtime.InteropServices.ComVisible(true)]
    public class ReportRow
    {
        public long Key;
        public DateTime CreatedAt;
        public string SourceNumber;
        public string Name;
        public long Serial;
        public string DisplayId;
        public string Code;
        public string Kind;
        public decimal Amount;
        public string AmountText;
        public decimal Balance;
        public string BalanceText;
        public string Note;
        public string Comment;
        public bool IsIncluded;
        /// <summary>
        /// The registry row this report row was built from, returned by Source().
        /// </summary>
        private CreditorRegistryDataSet.CreditorRegistryRow source;

        public CreditorRegistryDataSet.CreditorRegistryRow Source()
        {
            return this.source;
        }

        public ReportRow(CreditorRegistryDataSet.CreditorRegistryRow row, RecordTable.DocumentHeader header, bool includeComment, bool isIncluded)
        {
            this.Comment = string.Empty;
            this.IsIncluded = true;
            this.source = row;
            this.Key = System.Convert.ToInt64(row.Count);
            this.CreatedAt = row.StartDate2;
            if (!row.IsColumn08Null())
            {
                this.SourceNumber = row.Sequence.ToString();
            }
            // Name prefers a non-empty Title; otherwise, when Sequence exists, it is built from
            // header.B and SourceNumber; when both columns are null, Name stays null.
            if (!row.IsColumn50Null() && !string.IsNullOrEmpty(row.Title))
            {
                this.Name = row.Title;
            }
            else if (!row.IsColumn08Null())
            {
                this.Name = string.Format(StringTable.aVJ(), header.B, this.SourceNumber);
            }
            this.Serial = row.Amount;
            // DisplayId always uses Amount, so it is set even when Name stays null.
            this.DisplayId = string.Format(StringTable.aVJ(), header.B, row.Amount);
            this.Code = row.Address;
            this.Kind = row.Name;
            this.Amount = row.Balance2;
            // Each amount is kept both as a decimal and as text from CommonHelpers.DecimalToText.
            this.AmountText = CommonHelpers.DecimalToText(row.Balance2);
            this.Balance = row.Total;
            this.BalanceText = CommonHelpers.DecimalToText(row.Total);
            this.Note = row.Phone;
            if (includeComment)
            {
                // Comment stays empty unless includeComment is true.
                this.Comment = row.City2;
            }
            this.IsIncluded = isIncluded;
        }
    }

    [System.Runtime.InteropServices.ComVisible(true)]
    public class TotalsSummary
    {
        /// <summary>
        /// The constructor assigns nothing, so every field is zero until the caller sets it.
        /// </summary>
        public int StartYear;
        public int EndYear;
        public decimal Total;
        public decimal Average;
        public int PageNumber;
        public int PageSize;

        public TotalsSummary()
        {
        }

        public string TotalText()
        {
            // Uses the same DecimalToText formatting as ReportRow's AmountText and BalanceText.
            return CommonHelpers.DecimalToText(this.Total);
        }

        public string AverageText()
        {
            return CommonHelpers.DecimalToText(this.Average);
        }
    }
}
