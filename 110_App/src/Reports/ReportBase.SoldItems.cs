/*
 * Turns a debtor's item records into ItemListSoldInfo rows for sold and pledged items, and finds
 * the meeting row and meeting dates the report prints. Meeting selection goes through
 * SelectItemRecord, which takes the legacy or the newer lookup based on abky. Both lookups load
 * the procedure identified by abjx, read the page kind of abju, and then fetch bulletin meetings
 * for the chosen stage. Each list builder appends to the caller's list and returns that same list,
 * so a caller can pass one list through several builders. The JSON builders parse each row's
 * ItemData into late-bound dictionaries and read its fields by keys taken from StringTable.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
using System.Web.Script.Serialization;
using Microsoft.VisualBasic.CompilerServices;
using Newtonsoft.Json;
using OBVEVO.Domain.ItemList;
using OBVEVO.Domain.PersonalProperty.PropertyItemsSerialization;
using StringTable = global::App.Resources.StringTable;
using CommonHelpers = global::AmaCore.CommonHelpers;
using ProcedureStage = global::AppointmentSync.ProcedureStage;
using BulletinRepository = global::AppointmentSync.BulletinRepository;
using ItemCollection2 = global::DataSync.ItemCollection2;
using CreditorMeetingRow = global::DataSync.ItemCollection2.CreditorMeetingRow;
using ManagerProcedureDataSet = global::CreditorRegistry.ManagerProcedureDataSet;
using ManagerProcedureRow = global::CreditorRegistry.ManagerProcedureDataSet.ManagerProcedureRow;
using DebtAccount = global::CreditorRegistry.DebtAccount;
using ItemListRow = global::CreditorRegistry.DebtAccount.ItemListRow;

namespace Reports
{
    public abstract partial class ReportBase
    {
        /// <summary>
        /// Returns the rendered row for the first image in Owners().ItemImages, or an empty string
        /// when there is no image or the image has no stored path.
        /// </summary>
        public string GetItemImagePath()
        {
            global::CreditorRegistry.DocumentRecord.ItemImageRecord image = Enumerable.FirstOrDefault(this.Owners().ItemImages);
            string result;
            if (image != null && !image.IsPathNull())
            {
                // A missing width or height stays 0. If both are missing, neither bound can be
                // exceeded, so the image is passed to RenderItemsRow without scaling.
                long width = 0;
                long height = 0;
                if (!image.IsWidthNull())
                {
                    width = image.Width;
                }
                if (!image.IsHeightNull())
                {
                    height = image.Height;
                }
                // The bounds are 662 by 935 scaled by abke and rounded. The checked casts throw
                // OverflowException instead of wrapping when abke is very large.
                long maxWidth = checked((long)Math.Round((double)(662f * this.abke)));
                long maxHeight = checked((long)Math.Round((double)(935f * this.abke)));
                // The non-short-circuit | still tests both sides. Dividing both sides by the
                // larger ratio keeps the aspect ratio and fits the image inside both bounds. With
                // abke 1 and a 1324x900 image, the ratios are 2.0 and about 0.96, so scale is 2
                // and the result is 662x450.
                if (width > maxWidth | height > maxHeight)
                {
                    float scale = (float)Math.Max((double)width / maxWidth, (double)height / maxHeight);
                    width = checked((long)Math.Round((double)(width / scale)));
                    height = checked((long)Math.Round((double)(height / scale)));
                }
                // The output folder is set before RenderItemsRow runs, so the render sees the
                // image folder under the user folder.
                if (this.SaveImageToDisk)
                {
                    this.SetOutputFolder(Path.Combine(global::AmaCore.AppConfig.Instance().UserFolder(), StringTable.ItemImageFileName()));
                }
                // The checked context makes the long-to-int casts throw OverflowException if a
                // dimension is beyond int range.
                result = checked(this.RenderItemsRow(image.Path, (int)width, (int)height));
            }
            else
            {
                result = string.Empty;
            }
            return result;
        }

        /// <summary>
        /// When abky is true, uses the legacy meeting lookup; otherwise it uses FindItemRecord.
        /// Either way the result may be null when no meeting qualifies.
        /// </summary>
        private CreditorMeetingRow SelectItemRecord()
        {
            CreditorMeetingRow result;
            if (this.abky)
            {
                result = this.SelectLegacyItemRecord();
            }
            else
            {
                result = this.FindItemRecord();
            }
            return result;
        }

        /// <summary>
        /// Picks one meeting row based on the page kind of abju and on which columns of the first
        /// procedure row are set. It returns null when no branch finds a row.
        /// </summary>
        private CreditorMeetingRow SelectLegacyItemRecord()
        {
            FirstEntryFilter filter = new FirstEntryFilter();
            // Source is assigned before any filter predicate runs. Procedures[0] is read without a
            // count check, so this load must return at least one procedure row.
            filter.Source = global::DataSync.ProcedureService.LoadByIdentifier(this.abjx);
            ProcedureStage stage = global::DataAccess.PageGateway.GetPageKind(this.abju);
            CreditorMeetingRow result = null;
            // For Stage2 and Stage3, the meeting is fetched directly by an identifier on the
            // procedure row, and the first returned meeting is taken.
            if (stage == ProcedureStage.Stage2)
            {
                if (!filter.Source.Procedures[0].IsColumn40Null())
                {
                    ItemCollection2 meetings = BulletinRepository.FetchByMeeting(filter.Source.Procedures[0].IdentifierValue10);
                    if (meetings.Meetings.Count > 0)
                    {
                        result = meetings.Meetings[0];
                    }
                }
            }
            else if (stage == ProcedureStage.Stage3)
            {
                if (!filter.Source.Procedures[0].IsColumn41Null())
                {
                    ItemCollection2 meetings = BulletinRepository.FetchByMeeting(filter.Source.Procedures[0].AlternateMeetingId);
                    if (meetings.Meetings.Count > 0)
                    {
                        result = meetings.Meetings[0];
                    }
                }
            }
            else
            {
                // The document row is used only in the default-debtor branch. Its KindId must be
                // in ExcludedGuids before the Stage4 date match is tried.
                var document = global::DataAccess.RecordLoader.FindRowByGuid(this.abju);
                if (!global::DataAccess.DebtorRepository.HasDefaultDebtor(filter.Source.Procedures[0].DebtorId, null))
                {
                    // For a debtor without a default, Stage0 meetings are fetched even when
                    // Column39 is null, but in that case nothing is chosen from them and the
                    // result stays null.
                    ItemCollection2 meetings = BulletinRepository.FetchByTypeWithLog(this.abjx, ProcedureStage.Stage0);
                    if (!filter.Source.Procedures[0].IsColumn39Null())
                    {
                        result = Enumerable.FirstOrDefault(meetings.Meetings, new Func<CreditorMeetingRow, bool>(filter.MatchesFirstEntryCode));
                    }
                }
                else if (!filter.Source.Procedures[0].IsColumn42Null() && document != null && Enumerable.Contains(global::DataAccess.RecordQueries.ExcludedGuids, document.KindId))
                {
                    // The Stage4 date match takes precedence over the Stage1 code match. The
                    // Stage1 branch runs only when the Column42 and document-kind test fails.
                    result = Enumerable.FirstOrDefault(BulletinRepository.FetchByTypeWithLog(this.abjx, ProcedureStage.Stage4).Meetings, new Func<CreditorMeetingRow, bool>(filter.MatchesFirstEntryDate));
                }
                else if (!filter.Source.Procedures[0].IsColumn39Null())
                {
                    result = Enumerable.FirstOrDefault(BulletinRepository.FetchByTypeWithLog(this.abjx, ProcedureStage.Stage1).Meetings, new Func<CreditorMeetingRow, bool>(filter.MatchesFirstEntryCodeStrict));
                }
            }
            return result;
        }

        /// <summary>
        /// The newer meeting lookup. Most branches fill meetings and fall through to take the first
        /// row. The branches for the page identified by GuidFromLong(162) use the filter predicates
        /// instead, and two of them return early.
        /// </summary>
        private CreditorMeetingRow FindItemRecord()
        {
            ItemFilterFallback filter = new ItemFilterFallback();
            filter.Source = global::DataSync.ProcedureService.LoadByIdentifier(this.abjx);
            ProcedureStage stage = global::DataAccess.PageGateway.GetPageKind(this.abju);
            // meetings starts as an empty collection, so any branch that leaves it unassigned ends
            // with a null result rather than a null reference.
            ItemCollection2 meetings = new ItemCollection2();
            if (stage == ProcedureStage.Stage2)
            {
                meetings = BulletinRepository.FetchLatestBulletin(this.abjx, DateTime.Now, stage, false);
            }
            else if (stage == ProcedureStage.Stage3)
            {
                // For Stage3, the last argument to FetchLatestBulletin is the IsReverseMortgage()
                // result. All calls use DateTime.Now as the reference time.
                if (this.IsReverseMortgage())
                {
                    meetings = BulletinRepository.FetchLatestBulletin(this.abjx, DateTime.Now, stage, true);
                }
                else
                {
                    meetings = BulletinRepository.FetchLatestBulletin(this.abjx, DateTime.Now, stage, false);
                }
            }
            else
            {
                var document = global::DataAccess.RecordLoader.FindRowByGuid(this.abju);
                if (!global::DataAccess.DebtorRepository.HasDefaultDebtor(filter.Source.Procedures[0].DebtorId, null))
                {
                    // This page gets a typed Stage0 fetch with a predicate match instead of the
                    // latest bulletin.
                    if (this.abju == CommonHelpers.GuidFromLong(162L))
                    {
                        meetings = BulletinRepository.FetchByTypeWithLog(this.abjx, ProcedureStage.Stage0);
                        if (!filter.Source.Procedures[0].IsColumn39Null())
                        {
                            CreditorMeetingRow found = Enumerable.FirstOrDefault(meetings.Meetings, new Func<CreditorMeetingRow, bool>(filter.MatchesPrimaryEntryCode));
                            if (found != null)
                            {
                                // A predicate match returns at once. If there is no match, or
                                // Column39 is null, control falls through and the first Stage0
                                // meeting is returned instead.
                                return found;
                            }
                        }
                    }
                    else if (this.IsReverseMortgage())
                    {
                        meetings = BulletinRepository.FetchLatestBulletin(this.abjx, DateTime.Now, ProcedureStage.Stage0, true);
                    }
                    else
                    {
                        meetings = BulletinRepository.FetchLatestBulletin(this.abjx, DateTime.Now, ProcedureStage.Stage0, false);
                    }
                }
                else
                {
                    // The stage from the page kind is replaced by Stage4 or Stage1 under the same
                    // tests the legacy lookup uses. If neither test holds, the page kind's stage
                    // is kept for the FetchLatestBulletin calls below.
                    if (!filter.Source.Procedures[0].IsColumn42Null() && document != null && Enumerable.Contains(global::DataAccess.RecordQueries.ExcludedGuids, document.KindId))
                    {
                        stage = ProcedureStage.Stage4;
                    }
                    else if (!filter.Source.Procedures[0].IsColumn39Null())
                    {
                        stage = ProcedureStage.Stage1;
                    }
                    // For this page, the chosen predicate's result is returned directly, so a
                    // failed match yields null with no fallback to the first row. If both column
                    // tests fail, meetings stays empty and the result is null.
                    if (this.abju == CommonHelpers.GuidFromLong(162L))
                    {
                        if (!filter.Source.Procedures[0].IsColumn42Null() && document != null && Enumerable.Contains(global::DataAccess.RecordQueries.ExcludedGuids, document.KindId))
                        {
                            meetings = BulletinRepository.FetchByTypeWithLog(this.abjx, ProcedureStage.Stage4);
                            // The Stage4 date test repeats the one used to set stage above, so
                            // this branch is taken exactly when stage became Stage4.
                            return Enumerable.FirstOrDefault(meetings.Meetings, new Func<CreditorMeetingRow, bool>(filter.MatchesPrimaryEntryDate));
                        }
                        if (!filter.Source.Procedures[0].IsColumn39Null())
                        {
                            meetings = BulletinRepository.FetchByTypeWithLog(this.abjx, ProcedureStage.Stage1);
                            return Enumerable.FirstOrDefault(meetings.Meetings, new Func<CreditorMeetingRow, bool>(filter.MatchesPrimaryEntryCodeStrict));
                        }
                    }
                    else if (this.IsReverseMortgage())
                    {
                        // Example: with a default debtor, Column42 null, Column39 set, another
                        // page and no reverse mortgage, the method calls FetchLatestBulletin(abjx,
                        // now, Stage1, false) and returns its first meeting.
                        meetings = BulletinRepository.FetchLatestBulletin(this.abjx, DateTime.Now, stage, true);
                    }
                    else
                    {
                        meetings = BulletinRepository.FetchLatestBulletin(this.abjx, DateTime.Now, stage, false);
                    }
                }
            }
            CreditorMeetingRow result;
            // An empty fetch returns null instead of throwing on index 0.
            if (meetings.Meetings.Count > 0)
            {
                result = meetings.Meetings[0];
            }
            else
            {
                result = null;
            }
            return result;
        }

        /// <summary>
        /// Reads the first procedure row of Loans(). DateValue5 wins whenever Column03 is set.
        /// DateValue11 is used only for Stage1 when Column28 is set. Otherwise the method returns
        /// DateTime.MinValue.
        /// </summary>
        private DateTime GetStatusDate(ProcedureStage stage)
        {
            DateTime result;
            if (!this.Loans().Procedures[0].IsColumn03Null())
            {
                result = this.Loans().Procedures[0].DateValue5;
            }
            else if (stage == ProcedureStage.Stage1 && !this.Loans().Procedures[0].IsColumn28Null())
            {
                result = this.Loans().Procedures[0].DateValue11;
            }
            else
            {
                result = DateTime.MinValue;
            }
            return result;
        }

        /// <summary>
        /// Starts from abjr.GetTimestamp(). It is replaced by the first meeting's date only when
        /// there is a procedure row, its Column39 is set, and the meeting fetch by IdentifierValue9
        /// returns at least one row. An empty procedure set keeps the timestamp.
        /// </summary>
        private static DateTime GetDocumentDate(ManagerProcedureDataSet procedures)
        {
            DateTime result = abjr.GetTimestamp();
            if (procedures.Procedures.Count > 0)
            {
                ManagerProcedureRow procedure = procedures.Procedures[0];
                if (!procedure.IsColumn39Null())
                {
                    ItemCollection2 meetings = BulletinRepository.FetchByMeeting(procedure.IdentifierValue9);
                    if (meetings.Meetings.Count > 0)
                    {
                        result = meetings.Meetings[0].MeetingDate;
                    }
                }
            }
            return result;
        }

        /// <summary>
        /// Returns a long-format meeting date. In legacy mode it comes from Summary(). Otherwise it
        /// is the first qualifying meeting for a stage derived from the document kind, or the
        /// default text from StringTable when no meeting qualifies.
        /// </summary>
        protected string GetDescription()
        {
            string text = StringTable.DefaultMeetingDateText();
            string result;
            if (this.abky)
            {
                result = CommonHelpers.FormatDate(this.Summary().MeetingDate, CommonHelpers.DateMode.Long);
            }
            else
            {
                ProcedureStage stage = ProcedureStage.Stage0;
                int kind = CommonHelpers.GuidToInt(global::DataAccess.RecordLoader.FindRowByGuid(this.abju).KindId);
                // The kind integer maps to a stage: 14 to Stage4, 17 to Stage2 and 16 to Stage3.
                // Any other kind stays Stage0, except kind 10, which becomes Stage1 when abks has
                // a default debtor. For example, kind 17 fetches Stage2 meetings.
                if (kind == 14)
                {
                    stage = ProcedureStage.Stage4;
                }
                else if (kind == 17)
                {
                    stage = ProcedureStage.Stage2;
                }
                else if (kind == 16)
                {
                    stage = ProcedureStage.Stage3;
                }
                if (kind == 10 && global::DataAccess.DebtorRepository.HasDefaultDebtor(this.abks, null))
                {
                    stage = ProcedureStage.Stage1;
                }
                ItemCollection2 meetings = BulletinRepository.FetchByTypeWithLog(this.abjx, stage);
                // The explicit enumerator with try/finally behaves like foreach: Dispose runs even
                // if status evaluation throws or the loop breaks early.
                IEnumerator<CreditorMeetingRow> enumerator = null;
                try
                {
                    enumerator = meetings.Meetings.GetEnumerator();
                    while (enumerator.MoveNext())
                    {
                        CreditorMeetingRow current = enumerator.Current;
                        global::Analysis.Dialogs.ItemStatusHelper status = new global::Analysis.Dialogs.ItemStatusHelper(current);
                        // A meeting qualifies when it is completed, or when its ItemStatusHelper
                        // status is 3. The break keeps the first qualifying meeting in collection
                        // order.
                        if (current.IsCompleted || status.GetStatus() == 3)
                        {
                            text = CommonHelpers.FormatDate(current.MeetingDate, CommonHelpers.DateMode.Long);
                            break;
                        }
                    }
                }
                finally
                {
                    if (enumerator != null)
                    {
                        enumerator.Dispose();
                    }
                }
                result = text;
            }
            return result;
        }

        /// <summary>
        /// Classifies the first procedure of Loans() by its type id or its parent type id. For
        /// Secondary or Tertiary it loads the debtor's Primary document set. For Primary it sets
        /// isPrimary to true and returns null. Any other type returns null and leaves isPrimary
        /// unchanged.
        /// </summary>
        private ManagerProcedureDataSet FindActiveSaleRecord([Optional, DefaultParameterValue(false)] ref bool isPrimary)
        {
            ManagerProcedureDataSet result = null;
            ManagerProcedureRow procedure = this.Loans().Procedures[0];
            global::CreditorRegistry.RecordSet2.ProcedureTypeRecord procedureType = global::DataSync.RecordQueries.LoadByIdInTransaction(procedure.ProcedureTypeId, null, null).ProcedureTypes[0];
            // Procedures[0] and ProcedureTypes[0] are indexed without count checks, so both loads
            // must return at least one row. Each ParentId comparison is guarded by IsParentIdNull.
            if (procedure.ProcedureTypeId == global::App.Data4.RecordHelper.GetEnumGuid(global::App.Data4.RecordHelper.OwnershipType2.Secondary) || (!procedureType.IsParentIdNull() && procedureType.ParentId == global::App.Data4.RecordHelper.GetEnumGuid(global::App.Data4.RecordHelper.OwnershipType2.Secondary)) || (procedure.ProcedureTypeId == global::App.Data4.RecordHelper.GetEnumGuid(global::App.Data4.RecordHelper.OwnershipType2.Tertiary) || (!procedureType.IsParentIdNull() && procedureType.ParentId == global::App.Data4.RecordHelper.GetEnumGuid(global::App.Data4.RecordHelper.OwnershipType2.Tertiary))))
            {
                result = global::DataSync.ProcedureService.LoadDocumentSet(procedure.DebtorId, global::App.Data4.RecordHelper.GetEnumGuid(global::App.Data4.RecordHelper.OwnershipType2.Primary));
            }
            else if (procedure.ProcedureTypeId == global::App.Data4.RecordHelper.GetEnumGuid(global::App.Data4.RecordHelper.OwnershipType2.Primary) || (!procedureType.IsParentIdNull() && procedureType.ParentId == global::App.Data4.RecordHelper.GetEnumGuid(global::App.Data4.RecordHelper.OwnershipType2.Primary)))
            {
                // isPrimary is only ever set to true, never reset, so it keeps any value true the
                // caller passed in.
                isPrimary = true;
            }
            return result;
        }

        /// <summary>
        /// Appends sale and pledge rows from Payments().Items, then sale rows from
        /// Adjustments().Debtors, to soldItems and returns the same list instance.
        /// </summary>
        protected List<ItemListSoldInfo> AddSoldItems(DateTime date, List<ItemListSoldInfo> soldItems)
        {
            IEnumerator<ItemListRow> enumerator = null;
            try
            {
                enumerator = this.Payments().Items.GetEnumerator();
                while (enumerator.MoveNext())
                {
                    ItemListRow current = enumerator.Current;
                    if (!current.IsSoldDateNull())
                    {
                        DateTime soldDate = current.SoldDate;
                        // Only calendar days are compared, so an item sold later on the same day
                        // as date is still included. Items with no sold date, or not flagged as
                        // sold, add no sale row.
                        if (DateTime.Compare(soldDate.Date, date.Date) <= 0 && current.IsSold)
                        {
                            soldItems.Add(this.CreateItemListSoldInfo(current.Name, Conversions.ToString(current.SoldDate), current.SoldDocumentNumber, Conversions.ToString(current.SoldAmount), false, StringTable.EmptyMortgageeName()));
                        }
                    }
                    // The pledge check is independent of the sale check, so one item can add both
                    // a sale row and a pledge row. A pledge row has a null sold date.
                    if (current.IsPledged)
                    {
                        // The mortgagee name is looked up by MortgageeId for every pledged item,
                        // and .Name is read from the result without a null check.
                        string mortgageeName = global::DataAccess.AmountQueries.LoadFirst(current.MortgageeId, null).Name;
                        soldItems.Add(this.CreateItemListSoldInfo(current.Name, null, current.PledgeDocumentNumber, Conversions.ToString(current.PledgeAmount), current.IsPledged, mortgageeName));
                    }
                }
            }
            finally
            {
                if (enumerator != null)
                {
                    enumerator.Dispose();
                }
            }
            IEnumerator<global::CreditorRegistry.DebtorsDataSet.DebtorsRow> enumerator2 = null;
            try
            {
                enumerator2 = this.Adjustments().Debtors.GetEnumerator();
                while (enumerator2.MoveNext())
                {
                    global::CreditorRegistry.DebtorsDataSet.DebtorsRow current2 = enumerator2.Current;
                    if (!current2.IsCategoryNull())
                    {
                        // Each debtor row with a Category is deserialized as DebtSaleData and adds
                        // a sale row named by Code. These rows are not filtered by the date
                        // argument.
                        GARTARO.Domain.DebtorDebt.DebtSaleData saleData = new JavaScriptSerializer().Deserialize<GARTARO.Domain.DebtorDebt.DebtSaleData>(current2.Category);
                        soldItems.Add(this.CreateItemListSoldInfo(current2.Code, saleData.SoldDate, saleData.SoldDocNum, saleData.SoldSum, false, StringTable.EmptyMortgageeName()));
                    }
                }
            }
            finally
            {
                if (enumerator2 != null)
                {
                    enumerator2.Dispose();
                }
            }
            return soldItems;
        }

        /// <summary>
        /// Appends a sale row and/or a pledge row for each item of account, reading fields from the
        /// item's ItemData JSON, and returns the same list.
        /// </summary>
        protected List<ItemListSoldInfo> AddJsonItems(DebtAccount account, List<ItemListSoldInfo> soldItems)
        {
            IEnumerator<ItemListRow> enumerator = null;
            try
            {
                enumerator = account.Items.GetEnumerator();
                while (enumerator.MoveNext())
                {
                    ItemListRow current = enumerator.Current;
                    // The JSON is parsed twice: once as a late-bound object for indexed reads, and
                    // once as a dictionary that ExtractItemValue can probe for the date keys.
                    object item = RuntimeHelpers.GetObjectValue(new JavaScriptSerializer().DeserializeObject(current.ItemData));
                    Dictionary<string, object> values = new JavaScriptSerializer().Deserialize<Dictionary<string, object>>(current.ItemData);
                    // The sold and excluded keys are read by the indexer without a presence check,
                    // so each ItemData must contain both. The pledge key, by contrast, is first
                    // probed below.
                    bool isSold = Conversions.ToBoolean(NewLateBinding.LateIndexGet(item, new object[] { StringTable.IsSoldKey() }, null));
                    // NotObject negates the excluded flag, so a sold item yields a sale row only
                    // when it is not excluded.
                    if (isSold && Conversions.ToBoolean(Operators.NotObject(NewLateBinding.LateIndexGet(item, new object[] { StringTable.IsExcludedKey() }, null))))
                    {
                        // The sale date is taken from ExtractItemValue, which prefers the
                        // sold-date key over the sale-date key.
                        object soldDate = RuntimeHelpers.GetObjectValue(this.ExtractItemValue(values));
                        soldItems.Add(this.CreateItemListSoldInfo(
                            Conversions.ToString(NewLateBinding.LateIndexGet(item, new object[] { StringTable.NameKey() }, null)),
                            Conversions.ToString(soldDate),
                            Conversions.ToString(NewLateBinding.LateIndexGet(item, new object[] { StringTable.SoldDocumentKey() }, null)),
                            Conversions.ToString(NewLateBinding.LateIndexGet(item, new object[] { StringTable.SoldAmountKey() }, null)),
                            false,
                            StringTable.EmptyMortgageeName()));
                    }
                    // The pledge flag is probed by a late-bound call to the method named by
                    // StringTable.ContainsKeyMethod(). Its value is read only when the key exists,
                    // so items without it add no pledge row.
                    bool hasPledge = Conversions.ToBoolean(NewLateBinding.LateGet(item, null, StringTable.ContainsKeyMethod(), new object[] { StringTable.IsPledgedKey() }, null, null, null));
                    if (hasPledge && Conversions.ToBoolean(NewLateBinding.LateIndexGet(item, new object[] { StringTable.IsPledgedKey() }, null)))
                    {
                        // The mortgagee is a nested JSON object. Its name key is read from that
                        // sub-dictionary, and the pledge row's flag repeats the pledge value just
                        // tested.
                        Dictionary<string, object> mortgagee = (Dictionary<string, object>)NewLateBinding.LateIndexGet(item, new object[] { StringTable.MortgageeKey() }, null);
                        soldItems.Add(this.CreateItemListSoldInfo(
                            Conversions.ToString(NewLateBinding.LateIndexGet(item, new object[] { StringTable.NameKey() }, null)),
                            null,
                            Conversions.ToString(NewLateBinding.LateIndexGet(item, new object[] { StringTable.PledgeDocumentKey() }, null)),
                            Conversions.ToString(NewLateBinding.LateIndexGet(item, new object[] { StringTable.PledgeAmountKey() }, null)),
                            Conversions.ToBoolean(NewLateBinding.LateIndexGet(item, new object[] { StringTable.IsPledgedKey() }, null)),
                            Conversions.ToString(mortgagee[StringTable.MortgageeNameKey()])));
                    }
                }
            }
            finally
            {
                if (enumerator != null)
                {
                    enumerator.Dispose();
                }
            }
            return soldItems;
        }

        /// <summary>
        /// Returns the item's date value from the parsed ItemData dictionary: the sold-date key if
        /// present, otherwise the sale-date key, otherwise null. A null dictionary returns an empty
        /// string.
        /// </summary>
        private object ExtractItemValue(Dictionary<string, object> values)
        {
            object result;
            if (values == null)
            {
                result = string.Empty;
            }
            else
            {
                object value = null;
                try
                {
                    object soldDate = null;
                    object saleDate = null;
                    // Because of else-if, the sale-date key is consulted only when the sold-date
                    // key is absent. A sold-date key holding null therefore yields null, even if a
                    // sale date exists.
                    if (values.ContainsKey(StringTable.SoldDateKey()))
                    {
                        soldDate = RuntimeHelpers.GetObjectValue(values[StringTable.SoldDateKey()]);
                    }
                    else if (values.ContainsKey(StringTable.SaleDateKey()))
                    {
                        saleDate = RuntimeHelpers.GetObjectValue(values[StringTable.SaleDateKey()]);
                    }
                    if (soldDate != null)
                    {
                        value = RuntimeHelpers.GetObjectValue(soldDate);
                    }
                    else if (saleDate != null)
                    {
                        value = RuntimeHelpers.GetObjectValue(saleDate);
                    }
                }
                catch (Exception ex)
                {
                    // Any exception is logged through abjk with the format from StringTable, and
                    // null is returned rather than rethrown, so the caller still adds a row.
                    this.abjk.ErrorFormat(StringTable.SoldDateErrorFormat(), ex);
                }
                result = value;
            }
            return result;
        }

        /// <summary>
        /// Applies the same per-item sale and pledge handling as AddJsonItems to each row of
        /// account, appending to and returning soldItems.
        /// </summary>
        protected List<ItemListSoldInfo> AddNestedJsonItems(DebtAccount account, List<ItemListSoldInfo> soldItems)
        {
            IEnumerator<ItemListRow> enumerator = null;
            try
            {
                enumerator = account.Items.GetEnumerator();
                while (enumerator.MoveNext())
                {
                    ItemListRow current = enumerator.Current;
                    object item = RuntimeHelpers.GetObjectValue(new JavaScriptSerializer().DeserializeObject(current.ItemData));
                    Dictionary<string, object> values = new JavaScriptSerializer().Deserialize<Dictionary<string, object>>(current.ItemData);
                    bool isSold = Conversions.ToBoolean(NewLateBinding.LateIndexGet(item, new object[] { StringTable.IsSoldKey() }, null));
                    if (isSold && Conversions.ToBoolean(Operators.NotObject(NewLateBinding.LateIndexGet(item, new object[] { StringTable.IsExcludedKey() }, null))))
                    {
                        object soldDate = RuntimeHelpers.GetObjectValue(this.ExtractItemValue(values));
                        soldItems.Add(this.CreateItemListSoldInfo(
                            Conversions.ToString(NewLateBinding.LateIndexGet(item, new object[] { StringTable.NameKey() }, null)),
                            Conversions.ToString(soldDate),
                            Conversions.ToString(NewLateBinding.LateIndexGet(item, new object[] { StringTable.SoldDocumentKey() }, null)),
                            Conversions.ToString(NewLateBinding.LateIndexGet(item, new object[] { StringTable.SoldAmountKey() }, null)),
                            false,
                            StringTable.EmptyMortgageeName()));
                    }
                    bool hasPledge = Conversions.ToBoolean(NewLateBinding.LateGet(item, null, StringTable.ContainsKeyMethod(), new object[] { StringTable.IsPledgedKey() }, null, null, null));
                    if (hasPledge && Conversions.ToBoolean(NewLateBinding.LateIndexGet(item, new object[] { StringTable.IsPledgedKey() }, null)))
                    {
                        Dictionary<string, object> mortgagee = (Dictionary<string, object>)NewLateBinding.LateIndexGet(item, new object[] { StringTable.MortgageeKey() }, null);
                        soldItems.Add(this.CreateItemListSoldInfo(
                            Conversions.ToString(NewLateBinding.LateIndexGet(item, new object[] { StringTable.NameKey() }, null)),
                            null,
                            Conversions.ToString(NewLateBinding.LateIndexGet(item, new object[] { StringTable.PledgeDocumentKey() }, null)),
                            Conversions.ToString(NewLateBinding.LateIndexGet(item, new object[] { StringTable.PledgeAmountKey() }, null)),
                            Conversions.ToBoolean(NewLateBinding.LateIndexGet(item, new object[] { StringTable.IsPledgedKey() }, null)),
                            Conversions.ToString(mortgagee[StringTable.MortgageeNameKey()])));
                    }
                }
            }
            finally
            {
                if (enumerator != null)
                {
                    enumerator.Dispose();
                }
            }
            return soldItems;
        }

        /// <summary>
        /// Like AddJsonItems, but sale and pledge are chosen by the numeric status key instead of
        /// the boolean sold and pledge flags. A status of 3 gives a sale row and a status of 4
        /// gives a pledge row.
        /// </summary>
        protected List<ItemListSoldInfo> AddJsonItemsByType(DebtAccount account, List<ItemListSoldInfo> soldItems)
        {
            IEnumerator<ItemListRow> enumerator = null;
            try
            {
                enumerator = account.Items.GetEnumerator();
                while (enumerator.MoveNext())
                {
                    ItemListRow current = enumerator.Current;
                    object item = RuntimeHelpers.GetObjectValue(new JavaScriptSerializer().DeserializeObject(current.ItemData));
                    Dictionary<string, object> values = new JavaScriptSerializer().Deserialize<Dictionary<string, object>>(current.ItemData);
                    // ConditionalCompareObjectEqual compares the late-bound status value with 3 as
                    // a number. Since one status cannot be both 3 and 4, each item adds at most
                    // one row here.
                    bool isSoldStatus = Operators.ConditionalCompareObjectEqual(NewLateBinding.LateIndexGet(item, new object[] { StringTable.StatusKey() }, null), 3, false);
                    if (isSoldStatus && Conversions.ToBoolean(Operators.NotObject(NewLateBinding.LateIndexGet(item, new object[] { StringTable.IsExcludedKey() }, null))))
                    {
                        object soldDate = RuntimeHelpers.GetObjectValue(this.ExtractItemValue(values));
                        soldItems.Add(this.CreateItemListSoldInfo(
                            Conversions.ToString(NewLateBinding.LateIndexGet(item, new object[] { StringTable.NameKey() }, null)),
                            Conversions.ToString(soldDate),
                            Conversions.ToString(NewLateBinding.LateIndexGet(item, new object[] { StringTable.SoldDocumentKey() }, null)),
                            Conversions.ToString(NewLateBinding.LateIndexGet(item, new object[] { StringTable.SoldAmountKey() }, null)),
                            false,
                            StringTable.EmptyMortgageeName()));
                    }
                    // A status of 4 adds a pledge row with the pledged flag set to true. The
                    // mortgagee sub-object must be present, because it is cast and indexed without
                    // a check.
                    if (Operators.ConditionalCompareObjectEqual(NewLateBinding.LateIndexGet(item, new object[] { StringTable.StatusKey() }, null), 4, false))
                    {
                        Dictionary<string, object> mortgagee = (Dictionary<string, object>)NewLateBinding.LateIndexGet(item, new object[] { StringTable.MortgageeKey() }, null);
                        soldItems.Add(this.CreateItemListSoldInfo(
                            Conversions.ToString(NewLateBinding.LateIndexGet(item, new object[] { StringTable.NameKey() }, null)),
                            null,
                            Conversions.ToString(NewLateBinding.LateIndexGet(item, new object[] { StringTable.PledgeDocumentKey() }, null)),
                            Conversions.ToString(NewLateBinding.LateIndexGet(item, new object[] { StringTable.PledgeAmountKey() }, null)),
                            true,
                            Conversions.ToString(mortgagee[StringTable.MortgageeNameKey()])));
                    }
                }
            }
            finally
            {
                if (enumerator != null)
                {
                    enumerator.Dispose();
                }
            }
            return soldItems;
        }

        /// <summary>
        /// Walks every asset category, loads the rows of account abjx in that category, and appends
        /// their sale and pledge rows to soldItems. It returns the same list.
        /// </summary>
        protected List<ItemListSoldInfo> AddPropertyItems(List<ItemListSoldInfo> soldItems)
        {
            global::CreditorRegistry.ItemGroup categories = global::DataAccess.BalanceRepository.LoadAllRows();
            IEnumerator<global::CreditorRegistry.ItemGroup.AssetCategoryRow> enumerator = null;
            try
            {
                enumerator = categories.Categories.GetEnumerator();
                while (enumerator.MoveNext())
                {
                    global::CreditorRegistry.ItemGroup.AssetCategoryRow category = enumerator.Current;
                    // One load is made per category, so the number of queries grows with the
                    // number of categories.
                    DebtAccount group = global::DataAccess.RecordRepository2.LoadMatching(this.abjx, category.Id);
                    IEnumerator<ItemListRow> enumerator2 = null;
                    try
                    {
                        enumerator2 = group.Items.GetEnumerator();
                        while (enumerator2.MoveNext())
                        {
                            ItemListRow current = enumerator2.Current;
                            object parsed = RuntimeHelpers.GetObjectValue(new JavaScriptSerializer().DeserializeObject(current.ItemData));
                            // Newtonsoft also deserializes ItemData into CustomItem. The typed
                            // object is used only for the mortgagee name, while every other field
                            // is read from the late-bound parse.
                            CustomItem customItem = JsonConvert.DeserializeObject<CustomItem>(current.ItemData);
                            object item = RuntimeHelpers.GetObjectValue(parsed);
                            Dictionary<string, object> values = new JavaScriptSerializer().Deserialize<Dictionary<string, object>>(current.ItemData);
                            bool isSold = Conversions.ToBoolean(NewLateBinding.LateIndexGet(item, new object[] { StringTable.IsSoldKey() }, null));
                            if (isSold && Conversions.ToBoolean(Operators.NotObject(NewLateBinding.LateIndexGet(item, new object[] { StringTable.IsExcludedKey() }, null))))
                            {
                                object soldDate = RuntimeHelpers.GetObjectValue(this.ExtractItemValue(values));
                                soldItems.Add(this.CreateItemListSoldInfo(
                                    Conversions.ToString(NewLateBinding.LateIndexGet(item, new object[] { StringTable.NameKey() }, null)),
                                    Conversions.ToString(soldDate),
                                    Conversions.ToString(NewLateBinding.LateIndexGet(item, new object[] { StringTable.SoldDocumentKey() }, null)),
                                    Conversions.ToString(NewLateBinding.LateIndexGet(item, new object[] { StringTable.SoldAmountKey() }, null)),
                                    false,
                                    StringTable.EmptyMortgageeName()));
                            }
                            bool hasPledge = Conversions.ToBoolean(NewLateBinding.LateGet(item, null, StringTable.ContainsKeyMethod(), new object[] { StringTable.IsPledgedKey() }, null, null, null));
                            if (hasPledge && Conversions.ToBoolean(NewLateBinding.LateIndexGet(item, new object[] { StringTable.IsPledgedKey() }, null)))
                            {
                                // Unlike the other JSON builders, the mortgagee name comes from
                                // CustomItem.MortgageeItem.Name, read without a null check, rather
                                // than from the nested dictionary.
                                MortgageeItem mortgageeItem = customItem.MortgageeItem;
                                soldItems.Add(this.CreateItemListSoldInfo(
                                    Conversions.ToString(NewLateBinding.LateIndexGet(item, new object[] { StringTable.NameKey() }, null)),
                                    null,
                                    Conversions.ToString(NewLateBinding.LateIndexGet(item, new object[] { StringTable.PledgeDocumentKey() }, null)),
                                    Conversions.ToString(NewLateBinding.LateIndexGet(item, new object[] { StringTable.PledgeAmountKey() }, null)),
                                    Conversions.ToBoolean(NewLateBinding.LateIndexGet(item, new object[] { StringTable.IsPledgedKey() }, null)),
                                    mortgageeItem.Name));
                            }
                        }
                    }
                    finally
                    {
                        // The inner enumerator is disposed per category inside the outer loop, so
                        // each category's enumerator is released before the next category is
                        // loaded.
                        if (enumerator2 != null)
                        {
                            enumerator2.Dispose();
                        }
                    }
                }
            }
            finally
            {
                if (enumerator != null)
                {
                    enumerator.Dispose();
                }
            }
            return soldItems;
        }
    }
}
