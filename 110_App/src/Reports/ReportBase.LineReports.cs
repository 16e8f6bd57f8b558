/*
 * Builds HTML-like report fragments for a procedure and its debtor by appending fixed markup
 * pieces from StringTable around values from data sets and repositories. RenderItemList emits one
 * row per daily registry entry for each creditor given. RenderRateTable lists summary packages and
 * their tracks with scaled totals and percentages. BuildLineReport and BuildFilteredLineReport
 * walk the Payments() rows, grouped by row.M, and write numbered item rows with per-group and
 * grand subtotals for the fact and plan columns. The filtered variant first keeps only rows whose
 * owner passes a GuidOwnerFilter, and it emits some extra cells.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using System.Text;
using System.Web;
using System.Web.Script.Serialization;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;
using AmaCore;
using DataAccess;
using CreditorRegistry;
using Reporting;
using App.Reporting;
using DataSync;
using App.Data4;
using App.Resources;

namespace Reports
{
    public abstract partial class ReportBase
    {
        /// <summary>
        /// Returns the markup between the bRc and bRF fragments. An empty creditorIds array yields
        /// only those two fragments, and a creditor with no loaded entries adds nothing.
        /// </summary>
        protected internal string RenderItemList(Guid[] creditorIds)
        {
            StringBuilder builder = new StringBuilder();
            builder.Append(StringTable.bRc());
            ManagerProcedureDataSet loans = Loans();
            DateTime entryDate = TimeSource.GetTimestamp();
            // The entry date is the first loan row's DateValue5 when the loans table has rows (au
            // > 0) and IsColumn03Null is false. Otherwise it is CommonHelpers.BaseDate(). In both
            // cases the TimeSource value is overwritten.
            if (loans.A.au > 0 && !loans.A[0].IsColumn03Null())
            {
                entryDate = loans.A[0].DateValue5;
            }
            else
            {
                entryDate = CommonHelpers.BaseDate();
            }
            for (int index = 0; index < creditorIds.Length; index++)
            {
                Guid creditorId = creditorIds[index];
                CreditorRegistryDataSet entries = new CreditorRegistryDataSet();
                // Fills the fresh data set with the creditor's daily entries for ProcedureId as of
                // entryDate. The byte arguments are passed through unchanged to AmountQueries.
                AmountQueries.LoadDailyEntriesForOwner(ProcedureId, creditorId, (byte)3, entryDate, (byte)4, (byte)0, entries);
                // The address is loaded and HTML-encoded once per creditor, then every occurrence
                // of the Vj fragment is replaced by the d fragment. The result is reused for every
                // entry row of that creditor.
                string address = HttpUtility.HtmlEncode(AddressRepository.GetDisplayAddress(creditorId, true, false)).Replace(StringTable.Vj(), StringTable.d());
                // Each registry row becomes one output row: address, date, debtor field and
                // balance, followed by the closing bRe fragment.
                foreach (CreditorRegistryDataSet.CreditorRegistryRow entry in entries.a)
                {
                    builder.Append(StringTable.bRD() + address);
                    // When Reference is null the row shows the long form of BaseDate(). Otherwise
                    // it shows the entry's EndDate.
                    if (entry.IsReferenceNull())
                    {
                        builder.Append(CommonHelpers.FormatDate(CommonHelpers.BaseDate(), CommonHelpers.DateMode.Long));
                    }
                    else
                    {
                        builder.Append(CommonHelpers.FormatDate(entry.EndDate, CommonHelpers.DateMode.Long));
                    }
                    // The debtor field depends only on DebtorId, so every row in the list repeats
                    // the same HTML-encoded value.
                    builder.Append(StringTable.bRf() + HttpUtility.HtmlEncode(DebtorRepository.GetDebtorField(DebtorId, (DebtorTable)null, (IDbTransaction)null)));
                    // CalculateBalance is called again for every entry, with only the creditor id.
                    // Two entries of the same creditor therefore show the same balance.
                    builder.Append(StringTable.bRE() + Conversions.ToString(CalculateBalance(creditorId)));
                    builder.Append(StringTable.bRe());
                }
            }
            builder.Append(StringTable.bRF());
            return builder.ToString();
        }

        /// <summary>
        /// Builds one block per summary package from ReportBuilder.BuildSummary, followed by its
        /// visible tracks. Returns a fixed placeholder row set when no package was produced.
        /// </summary>
        protected internal string RenderRateTable(DateTime reportDate)
        {
            // The assignment takes the outline flag from AppConfig and then the four permission
            // flags. It must be fully set up before BuildSummary reads it.
            Assignment assignment = new Assignment(RecordId, GetPrimaryGuid(), DebtorId) { ram = AppConfig.k().ShowOutline };
            AppConfig config = AppConfig.k();
            assignment.ApplyPermissions(config.AllowSharedAccess, config.AllowLocking, config.AllowVersioning, config.AllowRollback);
            config = null;
            StringBuilder builder = new StringBuilder();
            // Both true flags and DebtorId are handed to BuildSummary, and the date only affects
            // which figures the packages hold.
            List<Package> packages = ReportBuilder.BuildSummary(assignment, reportDate, true, DebtorId, true);
            // Package and track amounts are multiplied by scale before formatting. By default a
            // Total of 2.5 prints as 2500 through CachedString973. When the config flag that
            // matches the record's joint-ownership state is set, scale drops to 1 and
            // CachedString974 is used instead, so 2.5 prints through that format unchanged.
            int scale = 1000;
            string numberFormat = StringTable.CachedString973();
            // Joint ownership is checked in the database. Non-joint records switch on
            // UseAntialiasing, and joint records switch on UseHighContrast.
            if ((!RecordHelper.IsJointOwnershipInDb(GetPrimaryGuid()) && AppConfig.k().UseAntialiasing) || (RecordHelper.IsJointOwnershipInDb(GetPrimaryGuid()) && AppConfig.k().UseHighContrast))
            {
                scale = 1;
                numberFormat = StringTable.CachedString974();
            }

            bool highlighted = false;
            foreach (Package package in packages)
            {
                // A package is highlighted when Major is 0 or 3, or Minor is 0. Highlighting picks
                // the aCO and aCo fragments for the two placeholders in bRG. Otherwise both
                // placeholders get ao.
                highlighted = package.Major == 0 || package.Major == 3 || package.Minor == 0;
                builder.AppendFormat(StringTable.bRG(), HttpUtility.HtmlEncode(package.Name), Interaction.IIf(highlighted, StringTable.aCO(), StringTable.ao()), Interaction.IIf(highlighted, StringTable.aCo(), StringTable.ao()));
                // Package row amounts are Total then Completed, both scaled and formatted with the
                // chosen numberFormat, followed by the percent via bRg.
                builder.Append(StringTable.BPe() + string.Format(numberFormat, (double)(((Progress)package).Total * scale)) + StringTable.bqm() + string.Format(numberFormat, (double)(package.Completed * scale)) + StringTable.BoV());
                builder.AppendFormat(StringTable.bRg(), ((Progress)package).Percent);
                // The procedure's first row is loaded again for every package. Its a value decides
                // the layout: when it equals the Guid for OwnershipType2.E, the package header
                // gets an extra bRH cell and each track gets bqB and bRj in place of its
                // timestamps.
                ManagerProcedureDataSet.ManagerProcedureRow procedure = ProcedureService.LoadByIdentifier(ProcedureId).A[0];
                if (procedure.a == RecordHelper.GetEnumGuid(RecordHelper.OwnershipType2.E))
                {
                    builder.Append(StringTable.bRH());
                    builder.Append(StringTable.bRh());
                }
                else
                {
                    builder.Append(StringTable.bRh());
                }
                // Track numbering restarts at 1 for each package and counts only the tracks that
                // are written, so skipped tracks leave no gaps.
                int trackNumber = 0;
                foreach (Track track in package.raw)
                {
                    // Tracks with Mode 1 and nothing completed are skipped. A Mode 1 track with
                    // Completed 0.5 is still shown.
                    if (!(track.Mode == 1 & track.Completed == 0.0d))
                    {
                        trackNumber += 1;
                        builder.Append(StringTable.bRI());
                        builder.Append(trackNumber.ToString());
                        builder.Append(StringTable.bRi());
                        builder.Append(XmlHelper.EscapeText(track.Title)).Append(StringTable.bRJ());
                        // For Mode 1 tracks both amount cells show Completed. Other tracks show
                        // Total and Completed, like the package row.
                        if (track.Mode == 1)
                        {
                            builder.Append(StringTable.BPe() + string.Format(numberFormat, (double)(track.Completed * scale)) + StringTable.BoV());
                            builder.Append(StringTable.BPe() + string.Format(numberFormat, (double)(track.Completed * scale)) + StringTable.BoV());
                        }
                        else
                        {
                            builder.Append(StringTable.BPe() + string.Format(numberFormat, (double)(((Progress)track).Total * scale)) + StringTable.BoV());
                            builder.Append(StringTable.BPe() + string.Format(numberFormat, (double)(track.Completed * scale)) + StringTable.BoV());
                        }
                        builder.AppendFormat(StringTable.bRg(), track.Percent);
                        if (procedure.a == RecordHelper.GetEnumGuid(RecordHelper.OwnershipType2.E))
                        {
                            builder.Append(StringTable.bqB());
                            builder.Append(StringTable.bRj());
                        }
                        else if (track.Timestamps.Count > 0)
                        {
                            // Each timestamp is written as a short date followed by the Bpt
                            // separator, so the last one is also followed by it before bqh closes
                            // the cell.
                            builder.Append(StringTable.BPC());
                            foreach (DateTime timestamp in track.Timestamps)
                            {
                                builder.Append(timestamp.ToShortDateString());
                                builder.Append(StringTable.Bpt());
                            }
                            builder.Append(StringTable.bqh());
                        }
                        else
                        {
                            builder.Append(StringTable.bRK());
                        }
                    }
                }
            }
            // Every package appends markup, so the builder stays empty only when BuildSummary
            // returned no packages. Then a placeholder row is written instead.
            if (builder.Length == 0)
            {
                builder.Append(StringTable.bRk()).Append(StringTable.bRL()).Append(StringTable.bRL()).Append(StringTable.bRl());
            }
            return builder.ToString();
        }

        /// <summary>
        /// Writes the payment item table from Payments().A. When plannedOnly is true, it keeps only
        /// rows with o set and O clear. When it is false, it keeps every row, because &amp; binds
        /// tighter than |.
        /// </summary>
        protected string BuildLineReport(bool plannedOnly = false)
        {
            StringBuilder builder = new StringBuilder();
            int rowNumber = 1;
            // totals[1] sums fact amounts and totals[2] sums plan amounts. totals[0] only takes
            // part in the final > 0 test.
            double[] totals = new double[3];
            string currentGroup = string.Empty;
            // The three tables are keyed by group name (row.M). Each key is added once with 0.0,
            // and factTotals and planTotals accumulate per-group sums that the subtotal rows read
            // back.
            Hashtable groups = new Hashtable();
            Hashtable factTotals = new Hashtable();
            Hashtable planTotals = new Hashtable();
            JavaScriptSerializer serializer = new JavaScriptSerializer();
            foreach (DebtAccount.ItemListRow row in Payments().A)
            {
                if (plannedOnly & row.o & !row.O | !plannedOnly)
                {
                    // Groups are runs of consecutive rows with the same M. A change in M closes
                    // the previous run with a subtotal row and opens a header for the new one.
                    if (Operators.CompareString(currentGroup, row.M, false) != 0)
                    {
                        // Comparing currentGroup with the StringTable.ao() value decides whether a
                        // group is open to be closed. The subtotal shows the group's fact sum, a
                        // bqB cell and its plan sum.
                        if (Operators.CompareString(currentGroup, StringTable.ao(), false) != 0)
                        {
                            builder.Append(StringTable.bRM());
                            builder.Append(StringTable.bRm());
                            builder.Append(StringTable.bRN());
                            builder.Append(StringTable.bnY() + Conversions.ToDouble(factTotals[currentGroup]).ToString() + StringTable.bnZ());
                            builder.Append(StringTable.bqB());
                            builder.Append(StringTable.bnY() + Conversions.ToDouble(planTotals[currentGroup]).ToString() + StringTable.bnZ());
                            builder.Append(StringTable.bRj());
                        }
                        currentGroup = row.M;
                        // Keys are never reset. With runs A, B, A, the second A header is written
                        // again, and its subtotal includes the amounts from both A runs.
                        if (!groups.Contains(row.M))
                        {
                            groups.Add(row.M, 0.0d);
                        }
                        if (!factTotals.Contains(row.M))
                        {
                            factTotals.Add(row.M, 0.0d);
                        }
                        if (!planTotals.Contains(row.M))
                        {
                            planTotals.Add(row.M, 0.0d);
                        }
                        // The header shows the HTML-encoded group name between bRn and bqg.
                        builder.Append(StringTable.bRn() + HttpUtility.HtmlEncode(row.M) + StringTable.bqg());
                    }
                    // rowNumber counts only the rows that pass the filter, and it continues across
                    // groups.
                    builder.Append(StringTable.bRI() + Conversions.ToString(rowNumber) + StringTable.BoV());
                    if (!row.af())
                    {
                        // Rows whose group equals one of four StringTable names get a description
                        // enriched from JSON. Other rows show only the encoded C text.
                        if (Operators.CompareString(row.M, StringTable.BFq(), false) == 0 || Operators.CompareString(row.M, StringTable.bRO(), false) == 0 || Operators.CompareString(row.M, StringTable.BFr(), false) == 0 || Operators.CompareString(row.M, StringTable.atK(), false) == 0)
                        {
                            string description = HttpUtility.HtmlEncode(row.C);
                            // The JSON in row.T is read only when Bn() is false. The description
                            // then starts with the encoded C and gets each non-empty field
                            // appended after its label fragment.
                            if (!row.Bn())
                            {
                                // Deserializing with JavaScriptSerializer throws if T is not valid
                                // JSON for RealEstateInfo, and that exception ends the whole
                                // report.
                                OBVEVO.Domain.ItemInfo.RealEstateInfo realEstate = serializer.Deserialize<OBVEVO.Domain.ItemInfo.RealEstateInfo>(row.T);
                                if (Operators.CompareString(realEstate.KadastrNumber, StringTable.ao(), false) != 0)
                                {
                                    description = description + StringTable.bhp() + HttpUtility.HtmlEncode(realEstate.KadastrNumber);
                                }
                                if (Operators.CompareString(realEstate.Appointment, StringTable.ao(), false) != 0)
                                {
                                    description = description + StringTable.bRo() + HttpUtility.HtmlEncode(realEstate.Appointment);
                                }
                                // SquareObject is numeric and is appended without HTML encoding,
                                // between bRP and bRp, only when it is not zero.
                                if (realEstate.SquareObject != 0.0d)
                                {
                                    description = description + StringTable.bRP() + realEstate.SquareObject.ToString() + StringTable.bRp();
                                }
                                if (Operators.CompareString(realEstate.Address, StringTable.ao(), false) != 0)
                                {
                                    description = description + StringTable.bRQ() + HttpUtility.HtmlEncode(realEstate.Address);
                                }
                                if (Operators.CompareString(realEstate.VidRight, StringTable.ao(), false) != 0)
                                {
                                    description = description + StringTable.bRq() + HttpUtility.HtmlEncode(realEstate.VidRight);
                                }
                                if (Operators.CompareString(realEstate.DateGosReg, StringTable.ao(), false) != 0)
                                {
                                    description = description + StringTable.bRR() + HttpUtility.HtmlEncode(realEstate.DateGosReg);
                                }
                                if (Operators.CompareString(realEstate.NumberGosReg, StringTable.ao(), false) != 0)
                                {
                                    description = description + StringTable.bRr() + HttpUtility.HtmlEncode(realEstate.NumberGosReg);
                                }
                                if (Operators.CompareString(realEstate.FoundationGosReg, StringTable.ao(), false) != 0)
                                {
                                    description = description + StringTable.bRS() + HttpUtility.HtmlEncode(realEstate.FoundationGosReg);
                                }
                                if (Operators.CompareString(realEstate.RestrictionRight, StringTable.ao(), false) != 0)
                                {
                                    description = description + StringTable.bRs() + HttpUtility.HtmlEncode(realEstate.RestrictionRight);
                                }
                            }
                            builder.Append(StringTable.BpE() + description + StringTable.BoV());
                        }
                        else
                        {
                            builder.Append(StringTable.BpE() + HttpUtility.HtmlEncode(row.C) + StringTable.BoV());
                        }
                    }
                    else
                    {
                        // af() true replaces the description cell with the fixed bRT fragment.
                        builder.Append(StringTable.bRT());
                    }
                    // Each of the c and D columns falls back to an empty bqB cell when its null
                    // check is true. D is truncated to int before printing.
                    if (!row.ag())
                    {
                        builder.Append(StringTable.BPC() + row.c + StringTable.BoV());
                    }
                    else
                    {
                        builder.Append(StringTable.bqB());
                    }
                    if (!row.ah())
                    {
                        builder.Append(StringTable.BPC() + Conversions.ToString((int)row.D) + StringTable.BoV());
                    }
                    else
                    {
                        builder.Append(StringTable.bqB());
                    }
                    // The fact block appears only for rows with O set. It shows the unit (d, plus
                    // k when aw() is false, or bRt when ai() is true) and the amount e. Rows
                    // without O get two bRU cells.
                    if (row.O)
                    {
                        builder.Append(StringTable.BPC());
                        if (!row.ai())
                        {
                            builder.Append(row.d);
                            if (!row.aw())
                            {
                                builder.Append(row.k);
                            }
                        }
                        else
                        {
                            builder.Append(StringTable.bRt());
                        }
                        builder.Append(StringTable.BoV());
                        if (!row.ak())
                        {
                            builder.Append(StringTable.BPC() + Conversions.ToString(row.e) + StringTable.BoV());
                            // The same e value feeds the group's fact sum and the grand fact
                            // total. A null amount (ak() true) adds nothing.
                            factTotals[row.M] = Conversions.ToDouble(factTotals[row.M]) + (double)row.e;
                            totals[1] += (double)row.e;
                        }
                        else
                        {
                            builder.Append(StringTable.bqB());
                        }
                    }
                    else
                    {
                        builder.Append(StringTable.bRU());
                        builder.Append(StringTable.bRU());
                    }
                    // The unit cell before the plan amount is written for every row, whether or
                    // not the plan flag is set.
                    builder.Append(StringTable.BPC());
                    if (!row.ai())
                    {
                        builder.Append(row.d);
                        if (!row.aw())
                        {
                            builder.Append(row.k);
                        }
                    }
                    else
                    {
                        builder.Append(StringTable.bRt());
                    }
                    builder.Append(StringTable.BoV());
                    // Rows with o set add e to the plan sums as well. A row with both O and o
                    // counts the same amount in the fact and plan columns.
                    if (row.o)
                    {
                        if (!row.ak())
                        {
                            builder.Append(StringTable.BPC() + Conversions.ToString(row.e) + StringTable.BoV());
                            planTotals[row.M] = Conversions.ToDouble(planTotals[row.M]) + (double)row.e;
                            totals[2] += (double)row.e;
                        }
                        else
                        {
                            builder.Append(StringTable.bqB());
                        }
                    }
                    else
                    {
                        builder.Append(StringTable.bRU());
                    }
                    // The note cell holds the HTML-encoded h only when h is not null and not blank
                    // after trimming. Otherwise it holds bRu.
                    if (!row.aq() && row.h.Trim().Length > 0)
                    {
                        builder.Append(StringTable.BPC() + HttpUtility.HtmlEncode(row.h) + StringTable.bqh());
                    }
                    else
                    {
                        builder.Append(StringTable.bRu());
                    }
                    rowNumber += 1;
                }
            }

            // After the loop, the last open group is closed with its subtotal, provided the
            // payments table has rows (ae > 0).
            if (Payments().A.ae > 0)
            {
                builder.Append(StringTable.bRM());
                builder.Append(StringTable.bRm());
                builder.Append(StringTable.bRN());
                builder.Append(StringTable.bnY() + Conversions.ToDouble(factTotals[currentGroup]).ToString() + StringTable.bnZ());
                builder.Append(StringTable.bqB());
                builder.Append(StringTable.bnY() + Conversions.ToDouble(planTotals[currentGroup]).ToString() + StringTable.bnZ());
                builder.Append(StringTable.bRj());
            }
            // The grand total row is written only when the summed totals are positive. Its layout
            // matches the group subtotal: fact total, bqB, plan total.
            if (totals[0] + totals[1] + totals[2] > 0.0d)
            {
                builder.Append(StringTable.bRM());
                builder.Append(StringTable.bRV());
                builder.Append(StringTable.bRN());
                builder.Append(StringTable.bnY() + Conversions.ToString(totals[1]) + StringTable.bnZ());
                builder.Append(StringTable.bqB());
                builder.Append(StringTable.bnY() + Conversions.ToString(totals[2]) + StringTable.bnZ());
                builder.Append(StringTable.bRj());
            }
            return builder.ToString();
        }

        /// <summary>
        /// Works like BuildLineReport on a subset of Payments().A. It uses bRv for group headers,
        /// adds an extra bRU cell before the plan unit column, and adds an extra bqB cell in
        /// subtotal and total rows.
        /// </summary>
        protected string BuildFilteredLineReport(bool plannedOnly = false)
        {
            GuidOwnerFilter ownerFilter = new GuidOwnerFilter(null);
            StringBuilder builder = new StringBuilder();
            int rowNumber = 1;
            double[] totals = new double[3];
            string currentGroup = string.Empty;
            Hashtable groups = new Hashtable();
            Hashtable factTotals = new Hashtable();
            Hashtable planTotals = new Hashtable();
            // The Guid built from 16 is used both to look up related balances and as an allowed
            // owner id itself.
            Guid relatedKindId = CommonHelpers.GuidFromLong(16L);
            // The filter's ids are the ids of the balance rows loaded for ProcedureId with that
            // reference, taken through DelegateCache.Instance.GetId.
            ownerFilter.Ids = BalanceRepository.LoadByReference(ProcedureId, relatedKindId).A.Select(DelegateCache.Instance.GetId).ToList();
            ownerFilter.Ids.Add(relatedKindId);
            // Only rows accepted by ownerFilter.ContainsOwner are kept, and the list is
            // materialized before the loop. Grouping, numbering and totals therefore apply to this
            // subset alone.
            List<DebtAccount.ItemListRow> rows = Payments().A.Where(ownerFilter.ContainsOwner).ToList();
            JavaScriptSerializer serializer = new JavaScriptSerializer();
            foreach (DebtAccount.ItemListRow row in rows)
            {
                // The same plannedOnly rule as BuildLineReport applies, now to the filtered rows.
                if (plannedOnly & row.o & !row.O | !plannedOnly)
                {
                    if (Operators.CompareString(currentGroup, row.M, false) != 0)
                    {
                        if (Operators.CompareString(currentGroup, StringTable.ao(), false) != 0)
                        {
                            builder.Append(StringTable.bRM());
                            builder.Append(StringTable.bRm());
                            builder.Append(StringTable.bRN());
                            builder.Append(StringTable.bnY() + Conversions.ToDouble(factTotals[currentGroup]).ToString() + StringTable.bnZ());
                            builder.Append(StringTable.bqB());
                            builder.Append(StringTable.bnY() + Conversions.ToDouble(planTotals[currentGroup]).ToString() + StringTable.bnZ());
                            builder.Append(StringTable.bRj());
                        }
                        currentGroup = row.M;
                        if (!groups.Contains(row.M))
                        {
                            groups.Add(row.M, 0.0d);
                        }
                        if (!factTotals.Contains(row.M))
                        {
                            factTotals.Add(row.M, 0.0d);
                        }
                        if (!planTotals.Contains(row.M))
                        {
                            planTotals.Add(row.M, 0.0d);
                        }
                        // The header uses bRv in place of bRn. The rest of the group handling and
                        // the row cells match BuildLineReport.
                        builder.Append(StringTable.bRv() + HttpUtility.HtmlEncode(row.M) + StringTable.bqg());
                    }
                    builder.Append(StringTable.bRI() + Conversions.ToString(rowNumber) + StringTable.BoV());
                    if (!row.af())
                    {
                        if (Operators.CompareString(row.M, StringTable.BFq(), false) == 0 || Operators.CompareString(row.M, StringTable.bRO(), false) == 0 || Operators.CompareString(row.M, StringTable.BFr(), false) == 0 || Operators.CompareString(row.M, StringTable.atK(), false) == 0)
                        {
                            string description = HttpUtility.HtmlEncode(row.C);
                            if (!row.Bn())
                            {
                                OBVEVO.Domain.ItemInfo.RealEstateInfo realEstate = serializer.Deserialize<OBVEVO.Domain.ItemInfo.RealEstateInfo>(row.T);
                                if (Operators.CompareString(realEstate.KadastrNumber, StringTable.ao(), false) != 0)
                                {
                                    description = description + StringTable.bhp() + HttpUtility.HtmlEncode(realEstate.KadastrNumber);
                                }
                                if (Operators.CompareString(realEstate.Appointment, StringTable.ao(), false) != 0)
                                {
                                    description = description + StringTable.bRo() + HttpUtility.HtmlEncode(realEstate.Appointment);
                                }
                                if (realEstate.SquareObject != 0.0d)
                                {
                                    description = description + StringTable.bRP() + realEstate.SquareObject.ToString() + StringTable.bRp();
                                }
                                if (Operators.CompareString(realEstate.Address, StringTable.ao(), false) != 0)
                                {
                                    description = description + StringTable.bRQ() + HttpUtility.HtmlEncode(realEstate.Address);
                                }
                                if (Operators.CompareString(realEstate.VidRight, StringTable.ao(), false) != 0)
                                {
                                    description = description + StringTable.bRq() + HttpUtility.HtmlEncode(realEstate.VidRight);
                                }
                                if (Operators.CompareString(realEstate.DateGosReg, StringTable.ao(), false) != 0)
                                {
                                    description = description + StringTable.bRR() + HttpUtility.HtmlEncode(realEstate.DateGosReg);
                                }
                                if (Operators.CompareString(realEstate.NumberGosReg, StringTable.ao(), false) != 0)
                                {
                                    description = description + StringTable.bRr() + HttpUtility.HtmlEncode(realEstate.NumberGosReg);
                                }
                                if (Operators.CompareString(realEstate.FoundationGosReg, StringTable.ao(), false) != 0)
                                {
                                    description = description + StringTable.bRS() + HttpUtility.HtmlEncode(realEstate.FoundationGosReg);
                                }
                                if (Operators.CompareString(realEstate.RestrictionRight, StringTable.ao(), false) != 0)
                                {
                                    description = description + StringTable.bRs() + HttpUtility.HtmlEncode(realEstate.RestrictionRight);
                                }
                            }
                            builder.Append(StringTable.BpE() + description + StringTable.BoV());
                        }
                        else
                        {
                            builder.Append(StringTable.BpE() + HttpUtility.HtmlEncode(row.C) + StringTable.BoV());
                        }
                    }
                    else
                    {
                        builder.Append(StringTable.bRT());
                    }
                    if (!row.ag())
                    {
                        builder.Append(StringTable.BPC() + row.c + StringTable.BoV());
                    }
                    else
                    {
                        builder.Append(StringTable.bqB());
                    }
                    if (!row.ah())
                    {
                        builder.Append(StringTable.BPC() + Conversions.ToString((int)row.D) + StringTable.BoV());
                    }
                    else
                    {
                        builder.Append(StringTable.bqB());
                    }
                    if (row.O)
                    {
                        builder.Append(StringTable.BPC());
                        if (!row.ai())
                        {
                            builder.Append(row.d);
                            if (!row.aw())
                            {
                                builder.Append(row.k);
                            }
                        }
                        else
                        {
                            builder.Append(StringTable.bRt());
                        }
                        builder.Append(StringTable.BoV());
                        if (!row.ak())
                        {
                            builder.Append(StringTable.BPC() + Conversions.ToString(row.e) + StringTable.BoV());
                            factTotals[row.M] = Conversions.ToDouble(factTotals[row.M]) + (double)row.e;
                            totals[1] += (double)row.e;
                        }
                        else
                        {
                            builder.Append(StringTable.bqB());
                        }
                    }
                    else
                    {
                        builder.Append(StringTable.bRU());
                        builder.Append(StringTable.bRU());
                    }
                    // This extra bRU cell shifts the plan unit and plan amount one column to the
                    // right of their place in BuildLineReport.
                    builder.Append(StringTable.bRU());
                    builder.Append(StringTable.BPC());
                    if (!row.ai())
                    {
                        builder.Append(row.d);
                        if (!row.aw())
                        {
                            builder.Append(row.k);
                        }
                    }
                    else
                    {
                        builder.Append(StringTable.bRt());
                    }
                    builder.Append(StringTable.BoV());
                    if (row.o)
                    {
                        if (!row.ak())
                        {
                            builder.Append(StringTable.BPC() + Conversions.ToString(row.e) + StringTable.BoV());
                            planTotals[row.M] = Conversions.ToDouble(planTotals[row.M]) + (double)row.e;
                            totals[2] += (double)row.e;
                        }
                        else
                        {
                            builder.Append(StringTable.bqB());
                        }
                    }
                    else
                    {
                        builder.Append(StringTable.bRU());
                    }
                    if (!row.aq() && row.h.Trim().Length > 0)
                    {
                        builder.Append(StringTable.BPC() + HttpUtility.HtmlEncode(row.h) + StringTable.bqh());
                    }
                    else
                    {
                        builder.Append(StringTable.bRu());
                    }
                    rowNumber += 1;
                }
            }

            // The closing subtotal is guarded by the count of the full payments table, as in
            // BuildLineReport.
            if (Payments().A.ae > 0)
            {
                builder.Append(StringTable.bRM());
                builder.Append(StringTable.bRm());
                builder.Append(StringTable.bRN());
                builder.Append(StringTable.bnY() + Conversions.ToDouble(factTotals[currentGroup]).ToString() + StringTable.bnZ());
                builder.Append(StringTable.bqB());
                // The second bqB cell here, and in the grand total row, keeps the plan sum aligned
                // under the shifted plan amount column.
                builder.Append(StringTable.bqB());
                builder.Append(StringTable.bnY() + Conversions.ToDouble(planTotals[currentGroup]).ToString() + StringTable.bnZ());
                builder.Append(StringTable.bRj());
            }
            // totals only hold amounts from the filtered rows, so this grand total row reflects
            // that subset.
            if (totals[0] + totals[1] + totals[2] > 0.0d)
            {
                builder.Append(StringTable.bRM());
                builder.Append(StringTable.bRV());
                builder.Append(StringTable.bRN());
                builder.Append(StringTable.bnY() + Conversions.ToString(totals[1]) + StringTable.bnZ());
                builder.Append(StringTable.bqB());
                builder.Append(StringTable.bqB());
                builder.Append(StringTable.bnY() + Conversions.ToString(totals[2]) + StringTable.bnZ());
                builder.Append(StringTable.bRj());
            }
            return builder.ToString();
        }
    }
}
