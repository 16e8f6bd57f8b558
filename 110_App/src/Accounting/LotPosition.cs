/*
 * Wraps one transaction for review and matching against ledger lots and payment entries, with text
 * for display. The constructor fills a private Transaction2 from the caller's source, and every
 * later read and label works on that instance. BuildLots and GetEntries query the payment service
 * once each and cache the result. Both filter candidates using the allocated-amount dictionaries
 * the caller passes in, and they add zero entries to those dictionaries for ids not seen before.
 * ClassifyRequest, AssignRequest and ResetRequest act on whatever Transaction2 they are given, not
 * on the wrapped request.
 */
namespace Accounting
{
    using App.Resources;
    using System;
    using System.Collections.Generic;
    using System.Globalization;
    using System.Linq;
    using System.Text;

    internal class LotPosition
    {
        private readonly PaymentService paymentService;
        private readonly Guid recordId;
        private readonly Transaction2 request;
        private readonly ReferenceNode referenceNode;
        private string displayName;
        /// <summary>
        /// Lazily built by BuildLots; null means the service has not been queried yet.
        /// </summary>
        private List<RecordDetail> lots;
        /// <summary>
        /// Amount already allocated per ledger row id. The dictionary belongs to the caller, so
        /// rows added here are visible to the caller and to anything else holding it.
        /// </summary>
        private Dictionary<Guid, decimal> allocatedLedgerAmounts;
        /// <summary>
        /// Lazily built by GetEntries; null means not yet loaded.
        /// </summary>
        private IList<LedgerEntry> entries;
        private Dictionary<Guid, decimal> allocatedEntryAmounts;
        /// <summary>
        /// Cache for LoadItem, keyed by id; it holds only non-null results.
        /// </summary>
        private readonly Dictionary<Guid, ProfileRecord> profiles;

        public Transaction2 Request
        {
            get
            {
                return this.request;
            }
        }

        public Guid RecordId
        {
            get
            {
                return this.recordId;
            }
        }

        public LotPosition(PaymentService service, Transaction2 source, ReferenceNode node, Guid id, Dictionary<Guid, decimal> ledgerAmounts, Dictionary<Guid, decimal> entryAmounts)
        {
            this.paymentService = service;
            this.recordId = id;
            this.referenceNode = node;
            this.allocatedLedgerAmounts = ledgerAmounts;
            this.allocatedEntryAmounts = entryAmounts;
            this.profiles = new Dictionary<Guid, ProfileRecord>();
            // The state checks and display name below read this new instance, which CopyValues
            // fills from source.
            this.request = new Transaction2();
            Transaction2.CopyValues(source, this.request);
            // For Retry and Skipped, displayName stays null, and BuildDescription uses fixed text
            // for those states instead.
            if ((this.request.State != StatusCode.Retry) && (this.request.State != StatusCode.Skipped))
            {
                // Without an id, the name comes from Source if present, otherwise from a label
                // looked up by Subcategory.
                if (this.request.Id == Guid.Empty)
                {
                    if (string.IsNullOrEmpty(this.request.Source))
                    {
                        this.displayName = service.GetPrimaryLabelByKey(this.request.Subcategory);
                        return;
                    }
                    this.displayName = this.request.Source;
                }
                else
                {
                    this.displayName = service.GetPrimaryLabel(this.request.Id);
                }
            }
        }

        public string Caption()
        {
            return string.Format(StringTable.CachedString13046(), this.referenceNode.Code, this.referenceNode.Label);
        }

        /// <summary>
        /// Distinct drops repeated names returned by the search. The three List methods differ only
        /// in the search key.
        /// </summary>
        public IEnumerable<string> ListCategoryNames()
        {
            return this.paymentService.SearchNames(StringTable.CachedString971()).Distinct<string>();
        }

        public IEnumerable<string> ListStatusNames()
        {
            return this.paymentService.SearchNames(StringTable.CachedString2129()).Distinct<string>();
        }

        public IEnumerable<string> ListRegionNames()
        {
            return this.paymentService.SearchNames(StringTable.CachedString961()).Distinct<string>();
        }

        /// <summary>
        /// Only Skipped, Warning, Retry and Ok produce text; any other state returns an empty
        /// string.
        /// </summary>
        public string BuildDescription()
        {
            StringBuilder builder = new StringBuilder();
            if (this.request.State == StatusCode.Skipped)
            {
                // Skipped and Retry share the same text apart from the second fragment.
                builder.Append(StringTable.CachedString13047());
                builder.Append(StringTable.CachedString13048());
                builder.AppendLine();
                builder.AppendLine();
                builder.Append(StringTable.CachedString13049());
                builder.Append(StringTable.CachedString13050());
            }
            else if (this.request.State == StatusCode.Warning)
            {
                // For Warning the amount is shown with its own sign. For Ok it is negated first,
                // so -25 is shown as 25.
                string str = this.FormatAmount(this.request.Amount);
                builder.AppendFormat(StringTable.CachedString13051(), str, this.displayName);
                builder.AppendLine();
                builder.AppendLine();
                builder.AppendFormat(StringTable.CachedString13052(), this.request.Payee, this.request.PostedDate.ToString(StringTable.CachedString277()));
                // The tag line is added only when Tag is non-empty.
                if (!string.IsNullOrEmpty(this.request.Tag))
                {
                    builder.AppendFormat(StringTable.CachedString13053(), this.request.Tag);
                }
            }
            else if (this.request.State == StatusCode.Retry)
            {
                builder.Append(StringTable.CachedString13047());
                builder.Append(StringTable.CachedString13054());
                builder.AppendLine();
                builder.AppendLine();
                builder.Append(StringTable.CachedString13049());
                builder.Append(StringTable.CachedString13050());
            }
            else if (this.request.State == StatusCode.Ok)
            {
                string str2 = this.FormatAmount(this.request.Amount * -1M);
                builder.AppendFormat(StringTable.CachedString13055(), str2, this.displayName);
                builder.AppendLine();
                builder.AppendLine();
                builder.AppendFormat(StringTable.CachedString13052(), this.request.Payee, this.request.PostedDate.ToString(StringTable.CachedString277()));
                if (!string.IsNullOrEmpty(this.request.Tag))
                {
                    builder.AppendFormat(StringTable.CachedString13053(), this.request.Tag);
                }
            }
            return builder.ToString();
        }

        public string FormatAmount(decimal amount)
        {
            IFormatProvider invariantCulture = CultureInfo.InvariantCulture;
            // The Replace calls run in order. Occurrences of the first marker are rewritten before
            // the second Replace inserts that same marker, so the inserted ones are not rewritten
            // again.
            return amount.ToString(StringTable.CachedString1957(), invariantCulture).Replace(StringTable.CachedString1571(), StringTable.CachedString7()).Replace(StringTable.CachedString122(), StringTable.CachedString1571());
        }

        public IList<RecordDetail> BuildLots()
        {
            // The query and filtering run once; later calls return the cached list even if the
            // allocation dictionary has changed since.
            if (this.lots == null)
            {
                LedgerSet pData = this.paymentService.FindPaymentByPartyName(this.request.Subcategory, this.request.Amount, this.request.DueDate.Date, this.referenceNode.ParentId);
                // Iterating backwards lets rows be removed without skipping the rows not yet
                // visited.
                for (int i = pData.Ledger.Count - 1; i >= 0; i--)
                {
                    LedgerSet.LedgerRow row = pData.Ledger[i];
                    if (this.allocatedLedgerAmounts.ContainsKey(row.Id))
                    {
                        // A West request whose BudgetId is this row is never filtered out, because
                        // the request's own amount is already part of the allocation.
                        if ((this.request.Kind != Region.West) || (this.request.BudgetId != row.Id))
                        {
                            // Remaining capacity of the row. With Amount 100 and 70 allocated, 30
                            // remains: a request of 50 removes the row, while a request of 30
                            // keeps it.
                            decimal num2 = row.Amount - this.allocatedLedgerAmounts[row.Id];
                            if (this.request.Amount > num2)
                            {
                                pData.Ledger.RemoveLedgerRow(row);
                            }
                        }
                    }
                    else
                    {
                        // A row with no allocation yet is kept and registered with 0, so later
                        // positions sharing the dictionary see it.
                        this.allocatedLedgerAmounts.Add(row.Id, 0M);
                    }
                }
                pData.AcceptChanges();
                List<RecordDetail> list = new List<RecordDetail>();
                foreach (LedgerSet.LedgerRow source in pData.Ledger)
                {
                    RecordDetail item = new RecordDetail();
                    item.Key = source.Id;
                    item.Name = source.Name;
                    // A null ParentId maps to a null ParentKey. The other optional columns are
                    // copied only when present, leaving the RecordDetail defaults otherwise.
                    if (source.IsParentIdNull())
                    {
                        item.ParentKey = null;
                    }
                    else
                    {
                        item.ParentKey = source.ParentId;
                    }
                    if (!source.IsCreatedAtNull())
                    {
                        item.CreatedAt = source.CreatedAt;
                    }
                    if (!source.IsAliasNull())
                    {
                        item.Alias = source.Alias;
                    }
                    if (!source.IsContactNull())
                    {
                        item.Contact = source.Contact;
                    }
                    if (!source.IsRegionNull())
                    {
                        item.Region = source.Region;
                    }
                    if (!source.IsCityNull())
                    {
                        item.City = source.City;
                    }
                    if (!source.IsArchivedNull())
                    {
                        item.IsArchived = source.Archived;
                    }
                    if (!source.IsUpdatedAtNull())
                    {
                        item.UpdatedAt = source.UpdatedAt;
                    }
                    // Total is always non-negative; a row amount of -120 becomes 120.
                    item.Total = Math.Abs(source.Amount);
                    list.Add(item);
                }
                this.lots = list;
            }
            return this.lots;
        }

        public IList<LedgerEntry> GetEntries()
        {
            // Same filtering as BuildLots, applied to payment entries. Here the exemption is a
            // Central request whose CategoryId matches the entry.
            if (this.entries == null)
            {
                IList<LedgerEntry> list = this.paymentService.ListPaymentRecords(this.request.Subcategory, this.request.Amount, this.request.PostedDate);
                for (int i = list.Count - 1; i >= 0; i--)
                {
                    LedgerEntry entry = list[i];
                    if (this.allocatedEntryAmounts.ContainsKey(entry.Id))
                    {
                        if ((this.request.Kind != Region.Central) || (this.request.CategoryId != entry.Id))
                        {
                            decimal num2 = entry.Amount - this.allocatedEntryAmounts[entry.Id];
                            if (this.request.Amount > num2)
                            {
                                // Removing at i while counting down leaves the indexes still to
                                // visit unchanged.
                                list.RemoveAt(i);
                            }
                        }
                    }
                    else
                    {
                        // Registers the unseen entry with 0 allocated in the caller's dictionary.
                        this.allocatedEntryAmounts.Add(entry.Id, 0M);
                    }
                }
                this.entries = list;
            }
            return this.entries;
        }

        public string GetDisplayName()
        {
            return this.displayName;
        }

        public string FormatKind(LinkedRecordSet.LinkedRecordInfo record)
        {
            return this.paymentService.FormatPartyName(record);
        }

        public LinkedRecordSet.LinkedRecordInfo LookupKind(Guid id)
        {
            return this.paymentService.FindFirstRow(id);
        }

        /// <summary>
        /// Parts are appended in a fixed order: title, then date, number and name, each only when
        /// present.
        /// </summary>
        public string ComposeSummaryLine(string title, DateTime date, string number, string fallbackName, string name)
        {
            StringBuilder builder = new StringBuilder();
            // A null title is replaced by a default string; an empty title is kept as is.
            builder.Append(title ?? StringTable.CachedString13056());
            // DateTime.MinValue is treated as "no date" and leaves the date part out.
            if (date != DateTime.MinValue)
            {
                builder.AppendFormat(StringTable.CachedString11700(), date.ToString(StringTable.CachedString277()));
            }
            if (!string.IsNullOrEmpty(number))
            {
                builder.AppendFormat(StringTable.CachedString11699(), number);
            }
            // name takes priority; fallbackName is used only when name is null or empty, with the
            // same format.
            if (!string.IsNullOrEmpty(name))
            {
                builder.AppendFormat(StringTable.CachedString1814(), name);
            }
            else if (!string.IsNullOrEmpty(fallbackName))
            {
                builder.AppendFormat(StringTable.CachedString1814(), fallbackName);
            }
            return builder.ToString();
        }

        public bool CanEdit()
        {
            return this.paymentService.IsSpecialKind(this.recordId);
        }

        public ProfileRecord LoadItem(Guid id)
        {
            // Only misses go to the service. A null result is not cached, so that id is requested
            // again on each call.
            if (!this.profiles.ContainsKey(id))
            {
                ProfileRecord item = this.paymentService.LoadProfile(id);
                if (item != null)
                {
                    this.profiles.Add(id, item);
                }
            }
            ProfileRecord cached;
            return this.profiles.TryGetValue(id, out cached) ? cached : null;
        }

        public void ClassifyRequest(Transaction2 value)
        {
            // Values already in Ok or Warning keep their state. For the rest, the checks run in
            // priority order, and the first match sets the state.
            if ((value.State != StatusCode.Ok) && (value.State != StatusCode.Warning))
            {
                // Paid values are settled by id alone: Cancelled when an id exists, Skipped
                // otherwise. Budget and category links are ignored.
                if (value.IsPaid)
                {
                    if (value.Id != Guid.Empty)
                    {
                        value.State = StatusCode.Cancelled;
                    }
                    else
                    {
                        value.State = StatusCode.Skipped;
                    }
                }
                else if ((value.BudgetId != Guid.Empty) && (value.Kind == Region.West))
                {
                    value.State = StatusCode.Error;
                }
                else if ((value.CategoryId != Guid.Empty) && (value.Kind == Region.Central))
                {
                    value.State = StatusCode.Pending;
                }
                else if (value.Id != Guid.Empty)
                {
                    value.State = StatusCode.Timeout;
                }
                else if (value.Id == Guid.Empty)
                {
                    value.State = StatusCode.Retry;
                }
            }
        }

        /// <summary>
        /// Fills the given value by id through the service; the wrapped request is not touched.
        /// </summary>
        public void AssignRequest(Transaction2 value, Guid id)
        {
            this.paymentService.FillDocumentById(value, id);
        }

        /// <summary>
        /// Clearing Id means a later ClassifyRequest on this value yields Retry or Skipped, unless
        /// an unpaid value's budget or category link takes priority.
        /// </summary>
        public void ResetRequest(Transaction2 value)
        {
            value.Id = Guid.Empty;
            value.Source = string.Empty;
            value.Destination = string.Empty;
        }
    }
}
