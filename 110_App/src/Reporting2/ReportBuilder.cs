/*
 * Builds two text reports from the asset rows stored under one record id: a sectioned report with
 * four totals (Render) and a numbered list with one total (RenderSummary). Both load the record,
 * decode each row's JSON and sort it into per-category lists with DistributeRows. They then walk
 * the categories in a fixed order, parsing amounts with ParseAmount and dividing them by a scale
 * of 1 or 1000 for display. Render also filters each list with SplitByLink and writes rows through
 * AppendSection, AppendRow and AddToTotals. Those helpers share the instance fields for totals,
 * scale, format and the linked-only switch, which each render call overwrites. Fixed text pieces
 * and dictionary keys all come from StringTable calls.
 */
using App.Data4;
using App.Resources;
using AmaCore;
using CreditorRegistry;
using DataAccess;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using System.Runtime.CompilerServices;
using System.Text;
using System.Web.Script.Serialization;

namespace Reporting2
{
    using System.Runtime.InteropServices;

    /// <summary>
    /// ComVisible(true) marks the class and its public members as visible to COM callers.
    /// </summary>
    [ComVisible(true)]
    public class ReportBuilder
    {
        /// <summary>
        /// Key passed to RecordRepository2.LoadByKind; each render call reloads the record with it,
        /// so nothing read from the store is kept between calls.
        /// </summary>
        private Guid RecordId { get; set; }
        /// <summary>
        /// Running sum of first values for rows whose bgv flag is false, kept unscaled and divided
        /// by scale only when printed. Render and RenderSummary both set it to zero at their start.
        /// </summary>
        double mainTotal;
        /// <summary>
        /// Sum of second values (CDJ, or CDM with the alternative key set) for unflagged rows; only
        /// AddToTotals adds to it and only Render prints it.
        /// </summary>
        double secondTotal;
        /// <summary>
        /// Sum of first values for rows whose bgv flag is true. Render resets and prints it;
        /// RenderSummary neither resets nor prints it.
        /// </summary>
        double flaggedMainTotal;
        /// <summary>
        /// Second-value counterpart of flaggedMainTotal, fed only by AddToTotals and printed only
        /// by Render.
        /// </summary>
        double flaggedSecondTotal;
        /// <summary>
        /// Divisor applied to every displayed amount: 1, or 1000 when amounts are shown in
        /// thousands. Totals stay undivided, so a total of 2,500,000 with scale 1000 is passed to
        /// amountFormat as 2500.
        /// </summary>
        int scale;
        /// <summary>
        /// Composite format string with one placeholder, used for every amount; it is chosen
        /// together with scale so the format suits the divided values.
        /// </summary>
        string amountFormat;
        /// <summary>
        /// Selects which half of each linked/unlinked split Render shows. It is set in Render
        /// before any SplitByLink call, because SplitByLink reads this field to decide where each
        /// item goes. RenderSummary never sets it.
        /// </summary>
        bool linkedOnly;

        /// <summary>
        /// Only stores the id; loading and all other work happen in the render methods.
        /// </summary>
        public ReportBuilder(Guid recordId)
        {
            this.RecordId = recordId;
        }

        /// <summary>
        /// Produces the sectioned report. By default only rows without a link value are written;
        /// with linkedOnly true only rows that have one are written, and cash is left out. The
        /// output ends with a totals line whose header differs between the two modes, or with the
        /// CDj text when nothing qualifies. Missing amounts are written as bRH() text and swapped
        /// for a formatted zero at the end.
        /// </summary>
        public string Render(bool linkedOnly = false)
        {
            // Each category gets a linked/unlinked pair filled by SplitByLink. Since SplitByLink
            // adds only to the list that matches this.linkedOnly, one list of every pair stays
            // empty for the whole call.
            ArrayList immovable1Linked = new ArrayList();
            ArrayList immovable1Unlinked = new ArrayList();
            ArrayList immovable2Linked = new ArrayList();
            ArrayList immovable2Unlinked = new ArrayList();
            ArrayList immovable3Linked = new ArrayList();
            ArrayList immovable3Unlinked = new ArrayList();
            ArrayList immovable4Linked = new ArrayList();
            ArrayList immovable4Unlinked = new ArrayList();
            ArrayList immovable5Linked = new ArrayList();
            ArrayList immovable5Unlinked = new ArrayList();
            ArrayList movable1Linked = new ArrayList();
            ArrayList movable1Unlinked = new ArrayList();
            ArrayList movable2Linked = new ArrayList();
            ArrayList movable2Unlinked = new ArrayList();
            ArrayList movable3Linked = new ArrayList();
            ArrayList movable3Unlinked = new ArrayList();
            ArrayList movable4Linked = new ArrayList();
            ArrayList movable4Unlinked = new ArrayList();
            ArrayList movable5Linked = new ArrayList();
            ArrayList movable5Unlinked = new ArrayList();
            ArrayList movable6Linked = new ArrayList();
            ArrayList movable6Unlinked = new ArrayList();
            ArrayList movable7Linked = new ArrayList();
            ArrayList movable7Unlinked = new ArrayList();
            ArrayList sharesLinked = new ArrayList();
            ArrayList sharesUnlinked = new ArrayList();
            ArrayList otherSecuritiesLinked = new ArrayList();
            ArrayList otherSecuritiesUnlinked = new ArrayList();
            ArrayList valuable1Linked = new ArrayList();
            ArrayList valuable1Unlinked = new ArrayList();
            ArrayList valuable2Linked = new ArrayList();
            ArrayList valuable2Unlinked = new ArrayList();
            ArrayList valuable3Linked = new ArrayList();
            ArrayList valuable3Unlinked = new ArrayList();
            ArrayList valuable4Linked = new ArrayList();
            ArrayList valuable4Unlinked = new ArrayList();
            ArrayList receivablesLinked = new ArrayList();
            ArrayList receivablesUnlinked = new ArrayList();
            ArrayList intellectualLinked = new ArrayList();
            ArrayList intellectualUnlinked = new ArrayList();
            ArrayList otherLinked = new ArrayList();
            ArrayList otherUnlinked = new ArrayList();
            // Raw per-category lists filled by DistributeRows from the record's decoded rows. The
            // two cash lists are never split by link and are shown only in unlinked mode.
            List<object> immovable1 = new List<object>();
            List<object> immovable2 = new List<object>();
            List<object> immovable3 = new List<object>();
            List<object> immovable4 = new List<object>();
            List<object> immovable5 = new List<object>();
            List<object> movable1 = new List<object>();
            List<object> movable2 = new List<object>();
            List<object> movable3 = new List<object>();
            List<object> movable4 = new List<object>();
            List<object> movable5 = new List<object>();
            List<object> movable6 = new List<object>();
            List<object> movable7 = new List<object>();
            List<object> cashMain = new List<object>();
            List<object> cashOther = new List<object>();
            List<object> shares = new List<object>();
            List<object> otherSecurities = new List<object>();
            List<object> valuable1 = new List<object>();
            List<object> valuable2 = new List<object>();
            List<object> valuable3 = new List<object>();
            List<object> valuable4 = new List<object>();
            List<object> receivables = new List<object>();
            List<object> intellectual = new List<object>();
            List<object> otherItems = new List<object>();
            DebtAccount account = RecordRepository2.LoadByKind(this.RecordId);
            // Sorts every decoded row of the account into one list by asset kind and, for some
            // kinds, by subtype; a row whose subtype has no matching case goes into no list.
            this.DistributeRows(ref immovable1, ref immovable2, ref immovable3, ref immovable4, ref immovable5, ref movable1, ref movable2, ref movable3, ref movable4, ref movable5, ref movable6, ref movable7, ref cashMain, ref cashOther, ref shares, ref otherSecurities, ref valuable1, ref valuable2, ref valuable3, ref valuable4, ref receivables, ref intellectual, ref otherItems, account);
            StringBuilder stringBuilder = new StringBuilder();
            // The totals are reset on every call so that a reused instance does not carry sums
            // over from the previous report.
            this.mainTotal = 0.0;
            this.secondTotal = 0.0;
            this.flaggedMainTotal = 0.0;
            this.flaggedSecondTotal = 0.0;
            // Must be stored before the SplitByLink calls below, which read this field rather than
            // taking the flag as an argument.
            this.linkedOnly = linkedOnly;

            // Here the scale comes from the application setting, while RenderSummary takes it as a
            // parameter; each branch pairs a divisor with its own amount format from StringTable.
            if (AppConfig.k().UseHighContrast) {
                this.scale = 1000;
                this.amountFormat = StringTable.CachedString974();
            }
            else {
                this.scale = 1;
                this.amountFormat = StringTable.CachedString973();
            }

            // Zero in the current amount format, used by the final Replace to fill every
            // missing-amount marker.
            string zeroAmount = string.Format(this.amountFormat, 0);
            // Category rows used only by the other-items section near the end, to group otherItems
            // entries under category headings.
            ItemGroup categories = BalanceRepository.LoadAllRows();
            // SplitByLink must run after this.linkedOnly is set, because it copies items into the
            // linked or the unlinked list depending on that field.
            this.SplitByLink(ref immovable1Linked, ref immovable1Unlinked, immovable1);
            this.SplitByLink(ref immovable2Linked, ref immovable2Unlinked, immovable2);
            this.SplitByLink(ref immovable3Linked, ref immovable3Unlinked, immovable3);
            this.SplitByLink(ref immovable4Linked, ref immovable4Unlinked, immovable4);
            this.SplitByLink(ref immovable5Linked, ref immovable5Unlinked, immovable5);

            // The group heading CDc is written only when at least one subtype list has entries;
            // AppendSection writes nothing for an empty list, so empty subtypes leave no trace in
            // the text.
            if (!this.linkedOnly) {
                if (immovable1Unlinked.Count > 0 || immovable2Unlinked.Count > 0 || immovable3Unlinked.Count > 0 || immovable4Unlinked.Count > 0 || immovable5Unlinked.Count > 0) {
                    stringBuilder.Append(StringTable.CDc());
                    this.AppendSection(ref stringBuilder, immovable1Unlinked, StringTable.BpH(), false, false);
                    this.AppendSection(ref stringBuilder, immovable2Unlinked, StringTable.atk(), false, false);
                    this.AppendSection(ref stringBuilder, immovable3Unlinked, StringTable.atL(), false, false);
                    this.AppendSection(ref stringBuilder, immovable4Unlinked, StringTable.atl(), false, false);
                    this.AppendSection(ref stringBuilder, immovable5Unlinked, StringTable.atM(), false, false);
                }
            }

            // Linked mode repeats the same group layout with the linked lists; only one of the two
            // blocks can run, since linkedOnly has a single value.
            if (this.linkedOnly) {
                if (immovable1Linked.Count > 0 || immovable2Linked.Count > 0 || immovable3Linked.Count > 0 || immovable4Linked.Count > 0 || immovable5Linked.Count > 0) {
                    stringBuilder.Append(StringTable.CDc());
                    this.AppendSection(ref stringBuilder, immovable1Linked, StringTable.BpH(), false, false);
                    this.AppendSection(ref stringBuilder, immovable2Linked, StringTable.atk(), false, false);
                    this.AppendSection(ref stringBuilder, immovable3Linked, StringTable.atL(), false, false);
                    this.AppendSection(ref stringBuilder, immovable4Linked, StringTable.atl(), false, false);
                    this.AppendSection(ref stringBuilder, immovable5Linked, StringTable.atM(), false, false);
                }
            }

            // Movable property follows the same split-then-write pattern as immovable property,
            // with seven subtype lists under the CDD heading.
            this.SplitByLink(ref movable1Linked, ref movable1Unlinked, movable1);
            this.SplitByLink(ref movable2Linked, ref movable2Unlinked, movable2);
            this.SplitByLink(ref movable3Linked, ref movable3Unlinked, movable3);
            this.SplitByLink(ref movable4Linked, ref movable4Unlinked, movable4);
            this.SplitByLink(ref movable5Linked, ref movable5Unlinked, movable5);
            this.SplitByLink(ref movable6Linked, ref movable6Unlinked, movable6);
            this.SplitByLink(ref movable7Linked, ref movable7Unlinked, movable7);

            if (!this.linkedOnly) {
                if (movable1Unlinked.Count > 0 || movable2Unlinked.Count > 0 || movable3Unlinked.Count > 0 || movable4Unlinked.Count > 0 || movable5Unlinked.Count > 0 || movable6Unlinked.Count > 0 || movable7Unlinked.Count > 0) {
                    stringBuilder.Append(StringTable.CDD());
                    this.AppendSection(ref stringBuilder, movable1Unlinked, StringTable.ato(), false, false);
                    this.AppendSection(ref stringBuilder, movable2Unlinked, StringTable.atP(), false, false);
                    this.AppendSection(ref stringBuilder, movable3Unlinked, StringTable.atp(), false, false);
                    this.AppendSection(ref stringBuilder, movable4Unlinked, StringTable.atQ(), false, false);
                    this.AppendSection(ref stringBuilder, movable5Unlinked, StringTable.atq(), false, false);
                    this.AppendSection(ref stringBuilder, movable6Unlinked, StringTable.atR(), false, false);
                    this.AppendSection(ref stringBuilder, movable7Unlinked, StringTable.atr(), false, false);
                }
            }

            if (this.linkedOnly) {
                if (movable1Linked.Count > 0 || movable2Linked.Count > 0 || movable3Linked.Count > 0 || movable4Linked.Count > 0 || movable5Linked.Count > 0 || movable6Linked.Count > 0 || movable7Linked.Count > 0) {
                    stringBuilder.Append(StringTable.CDD());
                    this.AppendSection(ref stringBuilder, movable1Linked, StringTable.ato(), false, false);
                    this.AppendSection(ref stringBuilder, movable2Linked, StringTable.atP(), false, false);
                    this.AppendSection(ref stringBuilder, movable3Linked, StringTable.atp(), false, false);
                    this.AppendSection(ref stringBuilder, movable4Linked, StringTable.atQ(), false, false);
                    this.AppendSection(ref stringBuilder, movable5Linked, StringTable.atq(), false, false);
                    this.AppendSection(ref stringBuilder, movable6Linked, StringTable.atR(), false, false);
                    this.AppendSection(ref stringBuilder, movable7Linked, StringTable.atr(), false, false);
                }
            }

            // Cash is written only in unlinked mode and is never passed through SplitByLink, so
            // link values on cash rows play no role. The CDd heading appears when either cash list
            // has entries.
            if (!this.linkedOnly) {
                if (cashMain.Count > 0 || cashOther.Count > 0) {
                    stringBuilder.Append(StringTable.CDd());
                    if (cashMain.Count > 0) {
                        stringBuilder.Append(StringTable.CDE());
                        // Each cashMain row gets its own line: the name from the bHa key, then the
                        // amount from BPM. An amount equal to the ao() text is written as the bRH
                        // marker, which becomes a zero at the end.
                        foreach (object item in cashMain) {
                            // unit starts as d(), and the row's aky value is appended when that
                            // value is present and differs from bIb(); the result follows the
                            // formatted amount, so rows in the bIb() unit show no extra text.
                            string unit = StringTable.d();
                            if (NewLateBinding.LateIndexGet(item, new object[] { StringTable.aky() }, null) != null && !NewLateBinding.LateIndexGet(item, new object[] { StringTable.aky() }, null).Equals(StringTable.bIb()))
                            {
                                unit = Conversions.ToString(Operators.AddObject(unit, NewLateBinding.LateIndexGet(item, new object[] { StringTable.aky() }, null)));
                            }

                            stringBuilder.Append(StringTable.bqL());
                            stringBuilder.Append(RuntimeHelpers.GetObjectValue(NewLateBinding.LateIndexGet(item, new object[] { StringTable.bHa() }, null)));
                            stringBuilder.Append(StringTable.BoV());

                            // Rows with a false bgv flag get the amount followed by CDe; flagged
                            // rows get CDF before the amount and bRh after, the same CDF lead-in
                            // that AppendRow uses for flagged rows.
                            if (Conversions.ToBoolean(Operators.NotObject(NewLateBinding.LateIndexGet(item, new object[] { StringTable.bgv() }, null))))
                            {
                                if (!NewLateBinding.LateIndexGet(item, new object[] { StringTable.BPM() }, null).Equals(StringTable.ao()))
                                {
                                    stringBuilder.AppendFormat(StringTable.bqF(), string.Format(this.amountFormat, this.ParseAmount(Conversions.ToString(NewLateBinding.LateIndexGet(item, new object[] { StringTable.BPM() }, null))) / this.scale) + unit);
                                }
                                else {
                                    stringBuilder.Append(StringTable.bRH());
                                }

                                stringBuilder.Append(StringTable.CDe());
                            }
                            else {
                                stringBuilder.Append(StringTable.CDF());

                                if (!NewLateBinding.LateIndexGet(item, new object[] { StringTable.BPM() }, null).Equals(StringTable.ao()))
                                {
                                    stringBuilder.AppendFormat(StringTable.bqF(), string.Format(this.amountFormat, this.ParseAmount(Conversions.ToString(NewLateBinding.LateIndexGet(item, new object[] { StringTable.BPM() }, null))) / this.scale) + unit);
                                }
                                else {
                                    stringBuilder.Append(StringTable.bRH());
                                }

                                stringBuilder.Append(StringTable.bRh());
                            }

                            // Only rows where the aky value is present and nothing was appended to
                            // unit feed the totals: flagged rows go into flaggedMainTotal, the
                            // others into mainTotal. Amounts with a unit suffix are shown but not
                            // summed.
                            if (unit.Equals(StringTable.d()) && NewLateBinding.LateIndexGet(item, new object[] { StringTable.aky() }, null) != null)
                            {
                                if (Conversions.ToBoolean(NewLateBinding.LateIndexGet(item, new object[] { StringTable.bgv() }, null)))
                                {
                                    if (!NewLateBinding.LateIndexGet(item, new object[] { StringTable.BPM() }, null).Equals(StringTable.ao())) {
                                        this.flaggedMainTotal += this.ParseAmount(Conversions.ToString(NewLateBinding.LateIndexGet(item, new object[] { StringTable.BPM() }, null)));
                                    }
                                }
                                else if (!NewLateBinding.LateIndexGet(item, new object[] { StringTable.BPM() }, null).Equals(StringTable.ao())) {
                                    this.mainTotal += this.ParseAmount(Conversions.ToString(NewLateBinding.LateIndexGet(item, new object[] { StringTable.BPM() }, null)));
                                }
                            }
                        }
                    }
                    if (cashOther.Count > 0) {
                        stringBuilder.Append(StringTable.CDf());
                        // cashOther rows are grouped first by their aky value and then by name
                        // (bHa), so several rows with the same unit and name collapse into one
                        // line carrying two sums.
                        foreach (IGrouping<object, object> currencyGroup in from el in cashOther
                                                                           group el by NewLateBinding.LateIndexGet(el, new object[] { StringTable.aky() }, null))
                        {
                            // Empty for the bIb() unit, otherwise d() followed by the unit;
                            // whether this string is empty later decides whether the sums are
                            // totalled and scaled.
                            string currencySuffix = Conversions.ToString(Interaction.IIf(object.Equals(currencyGroup.Key, StringTable.bIb()), string.Empty, StringTable.d() + Conversions.ToString(currencyGroup.Key)));
                            foreach (IGrouping<object, object> nameGroup in from el in currencyGroup
                                                                           group el by NewLateBinding.LateIndexGet(el, new object[] { StringTable.bHa() }, null))
                            {
                                stringBuilder.Append(Operators.ConcatenateObject(Operators.ConcatenateObject(StringTable.bqL(), nameGroup.Key), StringTable.BoV()));
                                // plainSum adds the BPM amounts of group rows whose bgv flag is
                                // false, and flaggedSum those whose flag is true; both are parsed
                                // with ParseAmount and are not yet scaled.
                                double plainSum = nameGroup.
        Where((object ek) =>
        {
            return Conversions.ToBoolean(Operators.NotObject(NewLateBinding.LateIndexGet(ek, new object[] { StringTable.bgv() }, null)));
        }
        ).Sum((object ek) =>
        {
            return this.ParseAmount(Conversions.ToString(NewLateBinding.LateIndexGet(ek, new object[] { StringTable.BPM() }, null)));
        }
        );
                                double flaggedSum = nameGroup.
        Where((object el) =>
        {
            return Conversions.ToBoolean(NewLateBinding.LateIndexGet(el, new object[] { StringTable.bgv() }, null));
        }
        ).Sum((object el) =>
        {
            return this.ParseAmount(Conversions.ToString(NewLateBinding.LateIndexGet(el, new object[] { StringTable.BPM() }, null)));
        }
        );
                                // Only groups in the bIb() unit are totalled and divided by scale;
                                // sums in other units print at their raw size. With scale 1000,
                                // rows of 1000 and 2000 under one name give plainSum 3000,
                                // mainTotal grows by 3000 and the line shows 3.
                                if (string.IsNullOrEmpty(currencySuffix))
                                {
                                    this.mainTotal += plainSum;
                                    this.flaggedMainTotal += flaggedSum;
                                    plainSum /= (double)this.scale;
                                    flaggedSum /= (double)this.scale;
                                }
                                // A zero sum writes CDF in place of the plain amount and CDH in
                                // place of the flagged one, so each group line gets both cells
                                // either way.
                                if (plainSum != 0.0) {
                                    stringBuilder.Append(StringTable.BPe() + string.Format(this.amountFormat, plainSum) + string.Format(StringTable.CDG(), currencySuffix));
                                }
                                else {
                                    stringBuilder.Append(StringTable.CDF());
                                }
                                if (flaggedSum != 0.0) {
                                    stringBuilder.Append(StringTable.BPe() + string.Format(this.amountFormat, flaggedSum) + string.Format(StringTable.CDg(), currencySuffix));
                                }
                                else {
                                    stringBuilder.Append(StringTable.CDH());
                                }
                            }
                        }
                    }
                }
            }

            // Shares form one section whose title is wrapped through isFinanceSource and has no
            // group heading; AppendSection writes nothing if the chosen list is empty.
            this.SplitByLink(ref sharesLinked, ref sharesUnlinked, shares);

            if (this.linkedOnly) {
                this.AppendSection(ref stringBuilder, sharesLinked, StringTable.ath(), true, false);
            }
            else {
                this.AppendSection(ref stringBuilder, sharesUnlinked, StringTable.ath(), true, false);
            }

            // Other securities are the only section that uses the alternative value keys
            // (isHeatSource true), both for the displayed values and for the totals.
            this.SplitByLink(ref otherSecuritiesLinked, ref otherSecuritiesUnlinked, otherSecurities);

            if (this.linkedOnly) {
                this.AppendSection(ref stringBuilder, otherSecuritiesLinked, StringTable.Bpw(), true, true);
            }
            else {
                this.AppendSection(ref stringBuilder, otherSecuritiesUnlinked, StringTable.Bpw(), true, true);
            }

            // Valuables follow the grouped pattern, with the CDh heading and four subtype lists.
            this.SplitByLink(ref valuable1Linked, ref valuable1Unlinked, valuable1);
            this.SplitByLink(ref valuable2Linked, ref valuable2Unlinked, valuable2);
            this.SplitByLink(ref valuable3Linked, ref valuable3Unlinked, valuable3);
            this.SplitByLink(ref valuable4Linked, ref valuable4Unlinked, valuable4);

            if (!this.linkedOnly) {
                if (valuable1Unlinked.Count > 0 || valuable2Unlinked.Count > 0 || valuable3Unlinked.Count > 0 || valuable4Unlinked.Count > 0) {
                    stringBuilder.Append(StringTable.CDh());
                    this.AppendSection(ref stringBuilder, valuable1Unlinked, StringTable.atm(), false, false);
                    this.AppendSection(ref stringBuilder, valuable2Unlinked, StringTable.atN(), false, false);
                    this.AppendSection(ref stringBuilder, valuable3Unlinked, StringTable.atn(), false, false);
                    this.AppendSection(ref stringBuilder, valuable4Unlinked, StringTable.atO(), false, false);
                }
            }

            if (this.linkedOnly) {
                if (valuable1Linked.Count > 0 || valuable2Linked.Count > 0 || valuable3Linked.Count > 0 || valuable4Linked.Count > 0) {
                    stringBuilder.Append(StringTable.CDh());
                    this.AppendSection(ref stringBuilder, valuable1Linked, StringTable.atm(), false, false);
                    this.AppendSection(ref stringBuilder, valuable2Linked, StringTable.atN(), false, false);
                    this.AppendSection(ref stringBuilder, valuable3Linked, StringTable.atn(), false, false);
                    this.AppendSection(ref stringBuilder, valuable4Linked, StringTable.atO(), false, false);
                }
            }

            // Receivables and intellectual property are single sections like shares, using the
            // default value keys.
            this.SplitByLink(ref receivablesLinked, ref receivablesUnlinked, receivables);

            if (this.linkedOnly) {
                this.AppendSection(ref stringBuilder, receivablesLinked, StringTable.atJ(), true, false);
            }
            else {
                this.AppendSection(ref stringBuilder, receivablesUnlinked, StringTable.atJ(), true, false);
            }

            this.SplitByLink(ref intellectualLinked, ref intellectualUnlinked, intellectual);

            if (this.linkedOnly) {
                this.AppendSection(ref stringBuilder, intellectualLinked, StringTable.atj(), true, false);
            }
            else {
                this.AppendSection(ref stringBuilder, intellectualUnlinked, StringTable.atj(), true, false);
            }

            // otherItems holds rows of any asset kind DistributeRows did not recognise; they are
            // listed under category headings rather than a fixed title.
            this.SplitByLink(ref otherLinked, ref otherUnlinked, otherItems);

            // Every entry is tested for each category row. The heading CDI with category.a is
            // written before the first match, so a category without matches prints nothing. An
            // entry whose BII and btF values name two different categories is printed and totalled
            // under both.
            if (!this.linkedOnly && otherUnlinked.Count > 0) {
                foreach (ItemGroup.AssetCategoryRow category in categories.A) {
                    int shown = 0;
                    // The foreach casts each entry to Dictionary<string, object>, the type
                    // JavaScriptSerializer produces for a JSON object; an entry of another type
                    // would throw InvalidCastException here.
                    foreach (Dictionary<string, object> entry in otherUnlinked) {
                        // An entry matches when the late-bound member named by Bds() reports the
                        // key BII or btF, and that key's value equals the category's A value as
                        // text, compared in binary rather than text-compare mode.
                        if ((Conversions.ToBoolean(NewLateBinding.LateGet(entry, null, StringTable.Bds(), new object[] { StringTable.BII() }, null, null, null)) && Operators.ConditionalCompareObjectEqual(NewLateBinding.LateIndexGet(entry, new object[] { StringTable.BII() }, null), category.A.ToString(), false))
                            || (Conversions.ToBoolean(NewLateBinding.LateGet(entry, null, StringTable.Bds(), new object[] { StringTable.btF() }, null, null, null)) && Operators.ConditionalCompareObjectEqual(NewLateBinding.LateIndexGet(entry, new object[] { StringTable.btF() }, null), category.A.ToString(), false)))
                        {
                            if (shown == 0)
                            {
                                stringBuilder.AppendFormat(StringTable.CDI(), category.a);
                            }
                            // Rows here use the default keys: CDi for the first value and CDJ for
                            // the second. The bgv flag selects the flagged layout in AppendRow and
                            // the flagged totals in AddToTotals.
                            this.AppendRow(ref stringBuilder, Conversions.ToString(NewLateBinding.LateIndexGet(entry, new object[] { StringTable.bHa() }, null)), Conversions.ToString(NewLateBinding.LateIndexGet(entry, new object[] { StringTable.CDi() }, null)), Conversions.ToString(NewLateBinding.LateIndexGet(entry, new object[] { StringTable.CDJ() }, null)), Conversions.ToBoolean(NewLateBinding.LateIndexGet(entry, new object[] { StringTable.bgv() }, null)));
                            this.AddToTotals(entry, false);
                            shown++;
                        }
                    }
                }
            }

            // Linked-mode twin of the loop above; it tests the keys with ContainsKey and reads the
            // dictionary directly instead of going through late binding.
            if (this.linkedOnly && otherLinked.Count > 0) {
                foreach (ItemGroup.AssetCategoryRow category in categories.A) {
                    int shown = 0;
                    foreach (Dictionary<string, object> dictionary in otherLinked) {
                        if ((dictionary.ContainsKey(StringTable.BII()) && Operators.ConditionalCompareObjectEqual(dictionary[StringTable.BII()], category.A.ToString(), false)) || (dictionary.ContainsKey(StringTable.btF()) && Operators.ConditionalCompareObjectEqual(dictionary[StringTable.btF()], category.A.ToString(), false))) {
                            if (shown == 0) {
                                stringBuilder.AppendFormat(StringTable.CDI(), category.a);
                            }
                            this.AppendRow(ref stringBuilder, Conversions.ToString(dictionary[StringTable.bHa()]), Conversions.ToString(dictionary[StringTable.CDi()]), Conversions.ToString(dictionary[StringTable.CDJ()]), Conversions.ToBoolean(dictionary[StringTable.bgv()]));
                            this.AddToTotals(dictionary, false);
                            shown++;
                        }
                    }
                }
            }

            // Closing block: if every list shown in this mode is empty, only the CDj text is
            // written; otherwise a totals line follows with four cells separated by BoV and ended
            // by bqh.
            if (!this.linkedOnly) {
                // The unlinked emptiness check includes both cash lists because cash is shown only
                // in this mode; the linked check below leaves them out.
                if (immovable1Unlinked.Count == 0 && immovable2Unlinked.Count == 0 && immovable3Unlinked.Count == 0 && immovable4Unlinked.Count == 0 && immovable5Unlinked.Count == 0 && movable1Unlinked.Count == 0 && movable2Unlinked.Count == 0 && movable3Unlinked.Count == 0 && movable4Unlinked.Count == 0 && movable5Unlinked.Count == 0 && movable6Unlinked.Count == 0 && movable7Unlinked.Count == 0 && sharesUnlinked.Count == 0 && otherSecuritiesUnlinked.Count == 0 && receivablesUnlinked.Count == 0 && intellectualUnlinked.Count == 0 && cashMain.Count == 0 && cashOther.Count == 0 && valuable1Unlinked.Count == 0 && valuable2Unlinked.Count == 0 && valuable3Unlinked.Count == 0 && valuable4Unlinked.Count == 0 && otherUnlinked.Count == 0) {
                    stringBuilder.Append(StringTable.CDj());
                }
                else {
                    stringBuilder.Append(StringTable.CDK());
                    // A total prints as BPe plus the amount divided by scale only when it is
                    // positive; a zero or negative total prints CDk instead.
                    if (this.mainTotal > 0.0) {
                        stringBuilder.Append(StringTable.BPe() + string.Format(this.amountFormat, this.mainTotal / (double)this.scale));
                    }
                    else {
                        stringBuilder.Append(StringTable.CDk());
                    }
                    stringBuilder.Append(StringTable.BoV());
                    if (this.secondTotal > 0.0) {
                        stringBuilder.Append(StringTable.BPe() + string.Format(this.amountFormat, this.secondTotal / (double)this.scale));
                    }
                    else {
                        stringBuilder.Append(StringTable.CDk());
                    }
                    stringBuilder.Append(StringTable.BoV());
                    if (this.flaggedMainTotal > 0.0) {
                        stringBuilder.Append(StringTable.BPe() + string.Format(this.amountFormat, this.flaggedMainTotal / (double)this.scale));
                    }
                    else {
                        stringBuilder.Append(StringTable.CDk());
                    }
                    stringBuilder.Append(StringTable.BoV());
                    if (this.flaggedSecondTotal > 0.0) {
                        stringBuilder.Append(StringTable.BPe() + string.Format(this.amountFormat, this.flaggedSecondTotal / (double)this.scale));
                    }
                    else {
                        stringBuilder.Append(StringTable.CDk());
                    }
                    stringBuilder.Append(StringTable.bqh());
                }
            }
            else if (immovable1Linked.Count == 0 && immovable2Linked.Count == 0 && immovable3Linked.Count == 0 && immovable4Linked.Count == 0 && immovable5Linked.Count == 0 && movable1Linked.Count == 0 && movable2Linked.Count == 0 && movable3Linked.Count == 0 && movable4Linked.Count == 0 && movable5Linked.Count == 0 && movable6Linked.Count == 0 && movable7Linked.Count == 0 && sharesLinked.Count == 0 && otherSecuritiesLinked.Count == 0 && receivablesLinked.Count == 0 && intellectualLinked.Count == 0 && valuable1Linked.Count == 0 && valuable2Linked.Count == 0 && valuable3Linked.Count == 0 && valuable4Linked.Count == 0 && otherLinked.Count == 0) {
                // Linked mode with no linked rows at all ends with the same CDj text as the empty
                // unlinked case.
                stringBuilder.Append(StringTable.CDj());
            }
            else {
                // The linked totals line differs from the unlinked one only by its CDL header. In
                // this mode the totals hold only linked rows, because only those reached
                // AddToTotals.
                stringBuilder.Append(StringTable.CDL());
                if (this.mainTotal > 0.0) {
                    stringBuilder.Append(StringTable.BPe() + string.Format(this.amountFormat, this.mainTotal / (double)this.scale));
                }
                else {
                    stringBuilder.Append(StringTable.CDk());
                }
                stringBuilder.Append(StringTable.BoV());
                if (this.secondTotal > 0.0) {
                    stringBuilder.Append(StringTable.BPe() + string.Format(this.amountFormat, this.secondTotal / (double)this.scale));
                }
                else {
                    stringBuilder.Append(StringTable.CDk());
                }
                stringBuilder.Append(StringTable.BoV());
                if (this.flaggedMainTotal > 0.0) {
                    stringBuilder.Append(StringTable.BPe() + string.Format(this.amountFormat, this.flaggedMainTotal / (double)this.scale));
                }
                else {
                    stringBuilder.Append(StringTable.CDk());
                }
                stringBuilder.Append(StringTable.BoV());
                if (this.flaggedSecondTotal > 0.0) {
                    stringBuilder.Append(StringTable.BPe() + string.Format(this.amountFormat, this.flaggedSecondTotal / (double)this.scale));
                }
                else {
                    stringBuilder.Append(StringTable.CDk());
                }
                stringBuilder.Append(StringTable.bqh());
            }
            // Every bRH marker written for a missing amount becomes a bqF cell holding zeroAmount.
            // The replacement runs over the whole buffer, so any occurrence of that text inside
            // row content is replaced as well.
            stringBuilder.Replace(StringTable.bRH(), string.Format(StringTable.bqF(), zeroAmount));
            return stringBuilder.ToString();
        }

        private double ParseAmount(string a)
        {
            double result;
            if (!a.Contains(StringTable.BJ())) {
                if (a.Contains(StringTable.Pf())) {
                    result = Conversions.ToDouble(a);
                }
                else {
                    a += StringTable.CDl();
                    result = Conversions.ToDouble(a);
                }
            }
            else {
                // Worked case: separators at positions 1 and 5 give Remove(2, 4), which drops
                // positions 2 to 5, keeping the first separator and the text after the last one.
                int first = a.IndexOf(StringTable.BJ());
                int last = a.LastIndexOf(StringTable.BJ());
                result = Conversions.ToDouble(Interaction.IIf(first == last, a.Replace(StringTable.BJ(), StringTable.Pf()), checked(a.Remove(first + 1, last - first)).Replace(StringTable.BJ(), StringTable.Pf())));
            }
            return result;
        }

        /// <summary>
        /// Copies each item of source into linked or unlinked, based on this.linkedOnly and on
        /// whether the item carries a non-empty Ks value inside its aNQ dictionary. Items in the
        /// state not selected are skipped, so the method filters rather than splits the whole list.
        /// </summary>
        private void SplitByLink(ref ArrayList linked, ref ArrayList unlinked, object source)
        {
            foreach (object item in ((IEnumerable)source))
            {
                string text = string.Empty;
                // The member named by Bds() is called late-bound with aNQ, and only a true result
                // leads to reading the nested value.
                if (Conversions.ToBoolean(NewLateBinding.LateGet(item, null, StringTable.Bds(), new object[]
                {
                    StringTable.aNQ()
                }, null, null, null)))
                {
                    // Any failure while reading the nested value, such as an aNQ value that is not
                    // a Dictionary<string, object>, is caught and cleared through ProjectData.
                    // text stays empty, so the item counts as unlinked.
                    try {
                        Dictionary<string, object> dictionary = (Dictionary<string, object>)NewLateBinding.LateIndexGet(item, new object[]
                        {
                        StringTable.aNQ()
                        }, null);
                        if (dictionary.ContainsKey(StringTable.Ks())) {
                            object obj = null;
                            // A present key with a null value also leaves text empty. Any other
                            // value becomes text through ToString, so a value whose text is empty
                            // counts as unlinked too.
                            if (dictionary.TryGetValue(StringTable.Ks(), out obj) && obj != null)
                            {
                                text = obj.ToString();
                            }
                        }
                    }
                    catch (Exception ex) {
                        ProjectData.SetProjectError(ex);
                        ProjectData.ClearProjectError();
                    }
                }
                if (!this.linkedOnly && string.IsNullOrEmpty(text)) {
                    unlinked.Add(RuntimeHelpers.GetObjectValue(item));
                }
                if (this.linkedOnly && !string.IsNullOrEmpty(text))
                {
                    linked.Add(RuntimeHelpers.GetObjectValue(item));
                }
            }
        }

        /// <summary>
        /// Writes one titled section for dataArray and feeds each row to the totals. The default
        /// value keys are CDi (first) and CDJ (second); isHeatSource switches them to CDm and CDM.
        /// An empty list writes nothing, not even the title. isFinanceSource fills two CDN slots
        /// around the title with aCO and aCo text, otherwise with empty strings.
        /// </summary>
        private void AppendSection(ref StringBuilder stringBuilder, ArrayList dataArray, string sectionTitle, bool isFinanceSource = false, bool isHeatSource = false)
        {
            string text = StringTable.CDJ();
            string v = StringTable.CDi();
            if (isHeatSource) {
                text = StringTable.CDM();
                v = StringTable.CDm();
            }

            if (dataArray.Count > 0) {
                stringBuilder.AppendFormat(StringTable.CDN(), RuntimeHelpers.GetObjectValue(Interaction.IIf(isFinanceSource, StringTable.aCO(), string.Empty)), sectionTitle, RuntimeHelpers.GetObjectValue(Interaction.IIf(isFinanceSource, StringTable.aCo(), string.Empty)));
                foreach (object item in dataArray)
                {
                    // Each row passes its name, both values and the bgv flag to AppendRow. The
                    // same row then goes to AddToTotals with the same key choice, so the displayed
                    // values and the totalled values come from the same keys.
                    object objectValue = RuntimeHelpers.GetObjectValue(RuntimeHelpers.GetObjectValue(item));
                    this.AppendRow(ref stringBuilder, Conversions.ToString(NewLateBinding.LateIndexGet(objectValue, new object[]
                    {
                        StringTable.bHa()
                    }, null)), Conversions.ToString(NewLateBinding.LateIndexGet(objectValue, new object[]
                    {
                        v
                    }, null)), Conversions.ToString(NewLateBinding.LateIndexGet(objectValue, new object[]
                    {
                        text
                    }, null)), Conversions.ToBoolean(NewLateBinding.LateIndexGet(objectValue, new object[]
                    {
                        StringTable.bgv()
                    }, null)));
                    this.AddToTotals(RuntimeHelpers.GetObjectValue(objectValue), isHeatSource);
                }
            }
        }

        /// <summary>
        /// Writes one row: the name through CDn, then two amount cells. A flagged row (isIsn) gets
        /// CDF after the name and ends with BoY; other rows end with CDH. Empty values, or values
        /// equal to CW(), become the bRH marker that Render later replaces with a formatted zero.
        /// Other values are parsed and divided by scale, so 45000 at scale 1000 is formatted as 45.
        /// </summary>
        private void AppendRow(ref StringBuilder stringBuilder, string name, string valueOne, string valueSecond, bool isIsn)
        {
            stringBuilder.AppendFormat(StringTable.CDn(), name);
            if (isIsn) {
                stringBuilder.Append(StringTable.CDF());
            }
            if (string.IsNullOrEmpty(valueOne) || valueOne.Equals(StringTable.CW())) {
                stringBuilder.Append(StringTable.bRH());
            }
            else {
                stringBuilder.AppendFormat(StringTable.bqF(), string.Format(this.amountFormat, this.ParseAmount(valueOne) / (double)this.scale));
            }
            if (string.IsNullOrEmpty(valueSecond) || valueSecond.Equals(StringTable.CW())) {
                stringBuilder.Append(StringTable.bRH());
            }
            else {
                stringBuilder.AppendFormat(StringTable.bqF(), string.Format(this.amountFormat, this.ParseAmount(valueSecond) / (double)this.scale));
            }
            if (isIsn) {
                stringBuilder.Append(StringTable.BoY());
                return;
            }
            stringBuilder.Append(StringTable.CDH());
        }

        /// <summary>
        /// Adds a row's two values to the totals: flagged rows (bgv true) go into flaggedMainTotal
        /// and flaggedSecondTotal, the others into mainTotal and secondTotal, all unscaled. Empty
        /// values, or values equal to CW(), are skipped one by one, so a row can add to one total
        /// and not the other.
        /// </summary>
        private void AddToTotals(object dataObject, bool isHeatSource = false)
        {
            string text = StringTable.CDJ();
            string text2 = StringTable.CDi();
            if (isHeatSource) {
                text = StringTable.CDM();
                text2 = StringTable.CDm();
            }

            if (Conversions.ToBoolean(NewLateBinding.LateIndexGet(dataObject, new object[]
            {
                StringTable.bgv()
            }, null))) {
                // The emptiness test runs first, so Equals is reached only for values whose text
                // is non-empty.
                if (!string.IsNullOrEmpty(Conversions.ToString(NewLateBinding.LateIndexGet(dataObject, new object[]
                {
                    text2
                }, null))) && !NewLateBinding.LateIndexGet(dataObject, new object[]
                {
                    text2
                }, null).Equals(StringTable.CW())) {
                    this.flaggedMainTotal += this.ParseAmount(Conversions.ToString(NewLateBinding.LateIndexGet(dataObject, new object[]
                    {
                        text2
                    }, null)));
                }
                if (!string.IsNullOrEmpty(Conversions.ToString(NewLateBinding.LateIndexGet(dataObject, new object[]
                {
                    text
                }, null))) && !NewLateBinding.LateIndexGet(dataObject, new object[]
                {
                    text
                }, null).Equals(StringTable.CW())) {
                    this.flaggedSecondTotal += this.ParseAmount(Conversions.ToString(NewLateBinding.LateIndexGet(dataObject, new object[]
                    {
                        text
                    }, null)));
                    return;
                }
            }
            else {
                if (!string.IsNullOrEmpty(Conversions.ToString(NewLateBinding.LateIndexGet(dataObject, new object[]
                {
                    text2
                }, null))) && !NewLateBinding.LateIndexGet(dataObject, new object[]
                {
                    text2
                }, null).Equals(StringTable.CW())) {
                    this.mainTotal += this.ParseAmount(Conversions.ToString(NewLateBinding.LateIndexGet(dataObject, new object[]
                    {
                        text2
                    }, null)));
                }
                if (!string.IsNullOrEmpty(Conversions.ToString(NewLateBinding.LateIndexGet(dataObject, new object[]
                {
                    text
                }, null))) && !NewLateBinding.LateIndexGet(dataObject, new object[]
                {
                    text
                }, null).Equals(StringTable.CW())) {
                    this.secondTotal += this.ParseAmount(Conversions.ToString(NewLateBinding.LateIndexGet(dataObject, new object[]
                    {
                        text
                    }, null)));
                }
            }
        }

        /// <summary>
        /// Produces the numbered summary: each unflagged row becomes a line numbered from 1, in a
        /// fixed category order, followed by one total line. Rows whose bgv flag is true are
        /// skipped in every section. inThousands chooses scale 1000 with the bHB format, or scale 1
        /// with BQa. No link filtering is applied.
        /// </summary>
        public string RenderSummary(bool inThousands)
        {
            // Running line number, shared by every helper call through ref so that numbering
            // continues across sections.
            int index = 1;
            List<object> immovable1 = new List<object>();
            List<object> immovable2 = new List<object>();
            List<object> immovable3 = new List<object>();
            List<object> immovable4 = new List<object>();
            List<object> immovable5 = new List<object>();
            List<object> movable1 = new List<object>();
            List<object> movable2 = new List<object>();
            List<object> movable3 = new List<object>();
            List<object> movable4 = new List<object>();
            List<object> movable5 = new List<object>();
            List<object> movable6 = new List<object>();
            List<object> movable7 = new List<object>();
            List<object> cashMain = new List<object>();
            List<object> cashOther = new List<object>();
            List<object> shares = new List<object>();
            List<object> otherSecurities = new List<object>();
            List<object> valuable1 = new List<object>();
            List<object> valuable2 = new List<object>();
            List<object> valuable3 = new List<object>();
            List<object> valuable4 = new List<object>();
            List<object> receivables = new List<object>();
            List<object> intellectual = new List<object>();
            List<object> otherItems = new List<object>();
            DebtAccount account = RecordRepository2.LoadByKind(this.RecordId);
            this.DistributeRows(ref immovable1, ref immovable2, ref immovable3, ref immovable4, ref immovable5, ref movable1, ref movable2, ref movable3, ref movable4, ref movable5, ref movable6, ref movable7, ref cashMain, ref cashOther, ref shares, ref otherSecurities, ref valuable1, ref valuable2, ref valuable3, ref valuable4, ref receivables, ref intellectual, ref otherItems, account);
            StringBuilder stringBuilder = new StringBuilder();
            // Only mainTotal is reset and only mainTotal is printed; the other total fields may
            // still hold values from an earlier Render and play no part in this output.
            this.mainTotal = 0.0;

            if (inThousands) {
                this.scale = 1000;
                this.amountFormat = StringTable.bHB();
            }
            else {
                this.scale = 1;
                this.amountFormat = StringTable.BQa();
            }

            ItemGroup categories = BalanceRepository.LoadAllRows();
            // AppendNumbered adds each unflagged row's first value straight into this.mainTotal
            // through the ref parameter.
            this.AppendNumbered(ref stringBuilder, ref index, ref this.mainTotal, immovable1, false);
            this.AppendNumbered(ref stringBuilder, ref index, ref this.mainTotal, immovable2, false);
            this.AppendNumbered(ref stringBuilder, ref index, ref this.mainTotal, immovable3, false);
            this.AppendNumbered(ref stringBuilder, ref index, ref this.mainTotal, immovable4, false);
            this.AppendNumbered(ref stringBuilder, ref index, ref this.mainTotal, immovable5, false);
            this.AppendNumbered(ref stringBuilder, ref index, ref this.mainTotal, movable1, false);
            this.AppendNumbered(ref stringBuilder, ref index, ref this.mainTotal, movable2, false);
            this.AppendNumbered(ref stringBuilder, ref index, ref this.mainTotal, movable3, false);
            this.AppendNumbered(ref stringBuilder, ref index, ref this.mainTotal, movable4, false);
            this.AppendNumbered(ref stringBuilder, ref index, ref this.mainTotal, movable5, false);
            this.AppendNumbered(ref stringBuilder, ref index, ref this.mainTotal, movable6, false);
            this.AppendNumbered(ref stringBuilder, ref index, ref this.mainTotal, movable7, false);

            // Cash is included whenever either list has rows; flagged cash rows are skipped one
            // row at a time.
            if (cashMain.Count > 0 || cashOther.Count > 0) {
                if (cashMain.Count > 0) {
                    foreach (object item in cashMain)
                    {
                        // Unflagged cashMain rows get a numbered line (CDO with index) showing the
                        // name and the amount plus unit suffix. Only rows where aky is present and
                        // no unit text was appended add to mainTotal.
                        if (!Conversions.ToBoolean(NewLateBinding.LateIndexGet(item, new object[] { StringTable.bgv() }, null))) {
                            string unit = StringTable.d();
                            if (NewLateBinding.LateIndexGet(item, new object[] { StringTable.aky() }, null) != null && !NewLateBinding.LateIndexGet(item, new object[] { StringTable.aky() }, null).Equals(StringTable.bIb())) {
                                unit = Conversions.ToString(Operators.AddObject(unit, NewLateBinding.LateIndexGet(item, new object[] { StringTable.aky() }, null)));
                            }
                            stringBuilder.AppendFormat(StringTable.CDO(), index);
                            stringBuilder.Append(RuntimeHelpers.GetObjectValue(NewLateBinding.LateIndexGet(item, new object[] { StringTable.bHa() }, null)));
                            stringBuilder.Append(StringTable.BoV());
                            if (!NewLateBinding.LateIndexGet(item, new object[] { StringTable.BPM() }, null).Equals(StringTable.ao())) {
                                stringBuilder.AppendFormat(StringTable.CDo(), string.Format(this.amountFormat, this.ParseAmount(Conversions.ToString(NewLateBinding.LateIndexGet(item, new object[] { StringTable.BPM() }, null))) / this.scale) + unit);
                            }
                            else {
                                stringBuilder.Append(StringTable.bRH());
                            }
                            if (unit.Equals(StringTable.d()) && NewLateBinding.LateIndexGet(item, new object[] { StringTable.aky() }, null) != null)
                            {
                                if (Conversions.ToBoolean(NewLateBinding.LateIndexGet(item, new object[] { StringTable.bgv() }, null)))
                                {
                                    if (!NewLateBinding.LateIndexGet(item, new object[] { StringTable.BPM() }, null).Equals(StringTable.ao()))
                                    {
                                        this.flaggedMainTotal += this.ParseAmount(Conversions.ToString(NewLateBinding.LateIndexGet(item, new object[] { StringTable.BPM() }, null)));
                                    }
                                }
                                else if (!NewLateBinding.LateIndexGet(item, new object[] { StringTable.BPM() }, null).Equals(StringTable.ao()))
                                {
                                    this.mainTotal += this.ParseAmount(Conversions.ToString(NewLateBinding.LateIndexGet(item, new object[] { StringTable.BPM() }, null)));
                                }
                            }
                            index++;
                        }
                    }
                }
                if (cashOther.Count > 0) {
                    // A single cashOther row gets its own line instead of going through the
                    // bucketing below.
                    if (cashOther.Count == 1)
                    {
                        foreach (object item2 in cashOther)
                        {
                            if (!Conversions.ToBoolean(NewLateBinding.LateIndexGet(item2, new object[] { StringTable.bgv() }, null))) {
                                string unit2 = StringTable.d();
                                if (NewLateBinding.LateIndexGet(item2, new object[] { StringTable.aky() }, null) != null && !NewLateBinding.LateIndexGet(item2, new object[] { StringTable.aky() }, null).Equals(StringTable.bIb()))
                                {
                                    unit2 = Conversions.ToString(Operators.AddObject(unit2, NewLateBinding.LateIndexGet(item2, new object[] { StringTable.aky() }, null)));
                                }
                                // When aky is present and the vw value equals ao(), the fixed
                                // label CDP stands in for the row's name; otherwise the line shows
                                // index, CDp and the name.
                                if (NewLateBinding.LateIndexGet(item2, new object[] { StringTable.aky() }, null) != null && NewLateBinding.LateIndexGet(item2, new object[] { StringTable.vw() }, null).Equals(StringTable.ao()))
                                {
                                    stringBuilder.AppendFormat(StringTable.CDO(), index);
                                    stringBuilder.Append(StringTable.CDP());
                                    stringBuilder.Append(StringTable.BoV());
                                    if (!NewLateBinding.LateIndexGet(item2, new object[] { StringTable.BPM() }, null).Equals(StringTable.ao())) {
                                        stringBuilder.AppendFormat(StringTable.CDo(), string.Format(this.amountFormat, this.ParseAmount(Conversions.ToString(NewLateBinding.LateIndexGet(item2, new object[] { StringTable.BPM() }, null))) / this.scale) + unit2);
                                    }
                                    else {
                                        stringBuilder.Append(StringTable.bRH());
                                    }
                                    stringBuilder.Append(StringTable.BoY());
                                }
                                else {
                                    stringBuilder.Append(Operators.ConcatenateObject(Operators.ConcatenateObject(StringTable.bqL() + Conversions.ToString(index) + StringTable.CDp(), NewLateBinding.LateIndexGet(item2, new object[] { StringTable.bHa() }, null)), StringTable.BoV()));
                                    if (!NewLateBinding.LateIndexGet(item2, new object[] { StringTable.BPM() }, null).Equals(StringTable.ao()))
                                    {
                                        stringBuilder.AppendFormat(StringTable.CDo(), string.Format(this.amountFormat, this.ParseAmount(Conversions.ToString(NewLateBinding.LateIndexGet(item2, new object[] { StringTable.BPM() }, null))) / this.scale) + unit2);
                                    }
                                    else {
                                        stringBuilder.Append(StringTable.bRH());
                                    }
                                    stringBuilder.Append(StringTable.BoY());
                                }
                                // Unlike cashMain, this total test checks only that no unit text
                                // was appended, not that aky is present, so a row without an aky
                                // value still adds its amount to mainTotal.
                                if (unit2.Equals(StringTable.d()))
                                {
                                    if (Conversions.ToBoolean(NewLateBinding.LateIndexGet(item2, new object[] { StringTable.bgv() }, null)))
                                    {
                                        if (!NewLateBinding.LateIndexGet(item2, new object[] { StringTable.BPM() }, null).Equals(StringTable.ao())) {
                                            this.flaggedMainTotal += this.ParseAmount(Conversions.ToString(NewLateBinding.LateIndexGet(item2, new object[] { StringTable.BPM() }, null)));
                                        }
                                    }
                                    else if (!NewLateBinding.LateIndexGet(item2, new object[] { StringTable.BPM() }, null).Equals(StringTable.ao())) {
                                        this.mainTotal += this.ParseAmount(Conversions.ToString(NewLateBinding.LateIndexGet(item2, new object[] { StringTable.BPM() }, null)));
                                    }
                                }
                                index++;
                            }
                        }
                    }
                    else
                    {
                        // With two or more cashOther rows, unflagged rows are bucketed by aky
                        // value: bIb(), CDQ() and CDq() each get a pair of lists, and any other
                        // value goes to the otherCurrency pair. Within each pair, rows whose vw
                        // value equals ao() go to the first list, while the rest print one line
                        // each.
                        ArrayList baseSummed = new ArrayList();
                        ArrayList baseItems = new ArrayList();
                        ArrayList secondSummed = new ArrayList();
                        ArrayList secondItems = new ArrayList();
                        ArrayList thirdSummed = new ArrayList();
                        ArrayList thirdItems = new ArrayList();
                        ArrayList otherCurrencyRows = new ArrayList();
                        ArrayList otherCurrencyItems = new ArrayList();
                        foreach (object item3 in cashOther)
                        {
                            if (!Conversions.ToBoolean(NewLateBinding.LateIndexGet(item3, new object[] { StringTable.bgv() }, null))) {
                                if (NewLateBinding.LateIndexGet(item3, new object[] { StringTable.aky() }, null) != null && NewLateBinding.LateIndexGet(item3, new object[] { StringTable.aky() }, null).Equals(StringTable.bIb())) {
                                    if (NewLateBinding.LateIndexGet(item3, new object[] { StringTable.vw() }, null).Equals(StringTable.ao())) {
                                        baseSummed.Add(RuntimeHelpers.GetObjectValue(item3));
                                    }
                                    else {
                                        baseItems.Add(RuntimeHelpers.GetObjectValue(item3));
                                    }
                                }
                                else if (NewLateBinding.LateIndexGet(item3, new object[] { StringTable.aky() }, null) != null && NewLateBinding.LateIndexGet(item3, new object[] { StringTable.aky() }, null).Equals(StringTable.CDQ())) {
                                    if (NewLateBinding.LateIndexGet(item3, new object[] { StringTable.vw() }, null).Equals(StringTable.ao())) {
                                        secondSummed.Add(RuntimeHelpers.GetObjectValue(item3));
                                    }
                                    else {
                                        secondItems.Add(RuntimeHelpers.GetObjectValue(item3));
                                    }
                                }
                                else if (NewLateBinding.LateIndexGet(item3, new object[] { StringTable.aky() }, null) != null && NewLateBinding.LateIndexGet(item3, new object[] { StringTable.aky() }, null).Equals(StringTable.CDq())) {
                                    if (NewLateBinding.LateIndexGet(item3, new object[] { StringTable.vw() }, null).Equals(StringTable.ao())) {
                                        thirdSummed.Add(RuntimeHelpers.GetObjectValue(item3));
                                    }
                                    else {
                                        thirdItems.Add(RuntimeHelpers.GetObjectValue(item3));
                                    }
                                }
                                else if (NewLateBinding.LateIndexGet(item3, new object[] { StringTable.vw() }, null).Equals(StringTable.ao())) {
                                    otherCurrencyRows.Add(RuntimeHelpers.GetObjectValue(item3));
                                }
                                else {
                                    otherCurrencyItems.Add(RuntimeHelpers.GetObjectValue(item3));
                                }
                            }
                        }
                        // Bucket lines print in a fixed order: bIb() unit first, then the CDQ()
                        // unit, the CDq() unit and the other units; each printed line takes the
                        // next index.
                        if (baseSummed.Count > 0 || baseItems.Count > 0 || secondSummed.Count > 0 || secondItems.Count > 0 || thirdSummed.Count > 0 || thirdItems.Count > 0 || otherCurrencyRows.Count > 0 || otherCurrencyItems.Count > 0) {
                            // The bIb() summed line adds up the BPM amounts that are not ao(),
                            // shows the sum divided by scale and adds it to mainTotal. Amounts of
                            // 1200 and 800 at scale 1000 add 2000 and are formatted as 2. A zero
                            // sum writes bRH, adds nothing and still advances the index.
                            if (baseSummed.Count > 0) {
                                double baseSum = 0.0;
                                stringBuilder.Append(StringTable.bqL() + Conversions.ToString(index) + StringTable.CDR());
                                foreach (object item4 in baseSummed)
                                {
                                    if (!NewLateBinding.LateIndexGet(item4, new object[] { StringTable.BPM() }, null).Equals(StringTable.ao())) {
                                        baseSum += this.ParseAmount(Conversions.ToString(NewLateBinding.LateIndexGet(item4, new object[] { StringTable.BPM() }, null)));
                                    }
                                }
                                if (baseSum != 0.0) {
                                    stringBuilder.Append(StringTable.Boz() + string.Format(this.amountFormat, baseSum / (double)this.scale) + StringTable.BoV());
                                    this.mainTotal += baseSum;
                                }
                                else {
                                    stringBuilder.Append(StringTable.bRH());
                                }
                                index++;
                            }
                            // Each bIb() item line shows its name and its scaled amount, or CDk
                            // for an ao() amount; its amount is added to mainTotal.
                            foreach (object item5 in baseItems)
                            {
                                stringBuilder.Append(Operators.ConcatenateObject(Operators.ConcatenateObject(StringTable.bqL() + Conversions.ToString(index) + StringTable.CDp(), NewLateBinding.LateIndexGet(item5, new object[] { StringTable.bHa() }, null)), StringTable.BoV()));
                                if (!NewLateBinding.LateIndexGet(item5, new object[] { StringTable.BPM() }, null).Equals(StringTable.ao())) {
                                    stringBuilder.Append(StringTable.Boz() + string.Format(this.amountFormat, this.ParseAmount(Conversions.ToString(NewLateBinding.LateIndexGet(item5, new object[] { StringTable.BPM() }, null))) / this.scale));
                                }
                                else {
                                    stringBuilder.Append(StringTable.CDk());
                                }
                                stringBuilder.Append(StringTable.bqh());
                                if (Conversions.ToBoolean(NewLateBinding.LateIndexGet(item5, new object[] { StringTable.bgv() }, null))) {
                                    if (!NewLateBinding.LateIndexGet(item5, new object[] { StringTable.BPM() }, null).Equals(StringTable.ao())) {
                                        this.flaggedMainTotal += this.ParseAmount(Conversions.ToString(NewLateBinding.LateIndexGet(item5, new object[] { StringTable.BPM() }, null)));
                                    }
                                }
                                else if (!NewLateBinding.LateIndexGet(item5, new object[] { StringTable.BPM() }, null).Equals(StringTable.ao())) {
                                    this.mainTotal += this.ParseAmount(Conversions.ToString(NewLateBinding.LateIndexGet(item5, new object[] { StringTable.BPM() }, null)));
                                }
                                index++;
                            }
                            // The second currency's summed line is divided by scale for display
                            // and is never added to mainTotal. With scale 1000, a sum of
                            // 5000 prints as 5.
                            if (secondSummed.Count > 0) {
                                stringBuilder.Append(StringTable.bqL() + Conversions.ToString(index) + StringTable.CDr());
                                double secondSum = 0.0;
                                foreach (object item6 in secondSummed)
                                {
                                    if (!NewLateBinding.LateIndexGet(item6, new object[] { StringTable.BPM() }, null).Equals(StringTable.ao())) {
                                        secondSum += this.ParseAmount(Conversions.ToString(NewLateBinding.LateIndexGet(item6, new object[] { StringTable.BPM() }, null)));
                                    }
                                }
                                if (secondSum != 0.0) {
                                    stringBuilder.Append(StringTable.Boz() + string.Format(this.amountFormat, secondSum / (double)this.scale) + StringTable.CDS());
                                }
                                else {
                                    stringBuilder.Append(StringTable.bRH());
                                }
                                index++;
                            }
                            // Items in the CDQ() unit are shown scaled with the CDs suffix and are
                            // not added to any total.
                            foreach (object item7 in secondItems)
                            {
                                stringBuilder.Append(Operators.ConcatenateObject(Operators.ConcatenateObject(StringTable.bqL() + Conversions.ToString(index) + StringTable.CDp(), NewLateBinding.LateIndexGet(item7, new object[] { StringTable.bHa() }, null)), StringTable.BoV()));
                                if (!NewLateBinding.LateIndexGet(item7, new object[] { StringTable.BPM() }, null).Equals(StringTable.ao())) {
                                    stringBuilder.Append(StringTable.Boz() + string.Format(this.amountFormat, this.ParseAmount(Conversions.ToString(NewLateBinding.LateIndexGet(item7, new object[] { StringTable.BPM() }, null))) / this.scale) + StringTable.CDs());
                                }
                                else {
                                    stringBuilder.Append(StringTable.CDk());
                                }
                                stringBuilder.Append(StringTable.bqh());
                                index++;
                            }
                            // Rows in the CDq() unit follow the same pattern with CDT and CDt
                            // suffixes; neither the summed line nor the items change mainTotal.
                            if (thirdSummed.Count > 0) {
                                stringBuilder.Append(StringTable.bqL() + Conversions.ToString(index) + StringTable.CDR());
                                double thirdSum = 0.0;
                                foreach (object item8 in thirdSummed)
                                {
                                    if (!NewLateBinding.LateIndexGet(item8, new object[] { StringTable.BPM() }, null).Equals(StringTable.ao())) {
                                        thirdSum += this.ParseAmount(Conversions.ToString(NewLateBinding.LateIndexGet(item8, new object[] { StringTable.BPM() }, null)));
                                    }
                                }
                                if (thirdSum != 0.0) {
                                    stringBuilder.Append(StringTable.Boz() + string.Format(this.amountFormat, thirdSum / (double)this.scale) + StringTable.CDT());
                                }
                                else {
                                    stringBuilder.Append(StringTable.bRH());
                                }
                                index++;
                            }
                            foreach (object item9 in thirdItems)
                            {
                                stringBuilder.Append(Operators.ConcatenateObject(Operators.ConcatenateObject(StringTable.bqL() + Conversions.ToString(index) + StringTable.CDp(), NewLateBinding.LateIndexGet(item9, new object[] { StringTable.bHa() }, null)), StringTable.BoV()));
                                if (!NewLateBinding.LateIndexGet(item9, new object[] { StringTable.BPM() }, null).Equals(StringTable.ao())) {
                                    stringBuilder.Append(StringTable.Boz() + string.Format(this.amountFormat, this.ParseAmount(Conversions.ToString(NewLateBinding.LateIndexGet(item9, new object[] { StringTable.BPM() }, null))) / this.scale) + StringTable.CDt());
                                }
                                else {
                                    stringBuilder.Append(StringTable.CDk());
                                }
                                stringBuilder.Append(StringTable.CDU());
                                index++;
                            }
                            // Rows in any other unit from the first list are not combined: each
                            // gets its own line labelled with its aky value, and its amount is
                            // followed by d() and the unit. An ao() amount writes bRh and skips
                            // the closing BoY.
                            if (otherCurrencyRows.Count > 0) {
                                foreach (object item10 in otherCurrencyRows)
                                {
                                    stringBuilder.Append(Operators.ConcatenateObject(Operators.ConcatenateObject(StringTable.bqL() + Conversions.ToString(index) + StringTable.CDu(), NewLateBinding.LateIndexGet(item10, new object[] { StringTable.aky() }, null)), StringTable.BoV()));
                                    if (!NewLateBinding.LateIndexGet(item10, new object[] { StringTable.BPM() }, null).Equals(StringTable.ao())) {
                                        stringBuilder.Append(Operators.ConcatenateObject(Operators.ConcatenateObject(StringTable.Boz() + string.Format(this.amountFormat, this.ParseAmount(Conversions.ToString(NewLateBinding.LateIndexGet(item10, new object[] { StringTable.BPM() }, null))) / this.scale) + StringTable.d(), NewLateBinding.LateIndexGet(item10, new object[] { StringTable.aky() }, null)), StringTable.BoV()));
                                        stringBuilder.Append(StringTable.BoY());
                                    }
                                    else {
                                        stringBuilder.Append(StringTable.bRh());
                                    }
                                    index++;
                                }
                            }
                            // Item rows in other units show their name and their amount with the
                            // unit appended, and are not totalled.
                            foreach (object item11 in otherCurrencyItems)
                            {
                                stringBuilder.Append(Operators.ConcatenateObject(Operators.ConcatenateObject(StringTable.bqL() + Conversions.ToString(index) + StringTable.CDp(), NewLateBinding.LateIndexGet(item11, new object[] { StringTable.bHa() }, null)), StringTable.BoV()));
                                if (!NewLateBinding.LateIndexGet(item11, new object[] { StringTable.BPM() }, null).Equals(StringTable.ao())) {
                                    stringBuilder.Append(Operators.ConcatenateObject(StringTable.Boz() + string.Format(this.amountFormat, this.ParseAmount(Conversions.ToString(NewLateBinding.LateIndexGet(item11, new object[] { StringTable.BPM() }, null))) / this.scale) + StringTable.d(), NewLateBinding.LateIndexGet(item11, new object[] { StringTable.aky() }, null)));
                                }
                                else {
                                    stringBuilder.Append(StringTable.CDk());
                                }
                                stringBuilder.Append(StringTable.bqh());
                                index++;
                            }
                        }
                    }
                }
            }
            // The remaining categories go through AppendNumbered; otherSecurities passes true, so
            // its first value is read from CDm instead of CDi.
            this.AppendNumbered(ref stringBuilder, ref index, ref this.mainTotal, shares, false);
            this.AppendNumbered(ref stringBuilder, ref index, ref this.mainTotal, otherSecurities, true);
            this.AppendNumbered(ref stringBuilder, ref index, ref this.mainTotal, valuable1, false);
            this.AppendNumbered(ref stringBuilder, ref index, ref this.mainTotal, valuable2, false);
            this.AppendNumbered(ref stringBuilder, ref index, ref this.mainTotal, valuable3, false);
            this.AppendNumbered(ref stringBuilder, ref index, ref this.mainTotal, valuable4, false);
            this.AppendNumbered(ref stringBuilder, ref index, ref this.mainTotal, receivables, false);
            this.AppendNumbered(ref stringBuilder, ref index, ref this.mainTotal, intellectual, false);

            // Other kinds are matched to categories only through the first key, unlike Render,
            // which also checks a second key. The row's label is read from the name key.
            foreach (ItemGroup.AssetCategoryRow category in categories.A) {
                // Each unflagged otherItems row is tested against every category row, so it is
                // printed once for each category whose A value equals its BII value.
                foreach (object item12 in otherItems) {
                    if (!Conversions.ToBoolean(NewLateBinding.LateIndexGet(item12, new object[] { StringTable.bgv() }, null))) {
                        bool matches = (Conversions.ToBoolean(NewLateBinding.LateGet(item12, null, StringTable.Bds(), new object[]
                        {
                            StringTable.BII()
                        }, null, null, null)) && Operators.ConditionalCompareObjectEqual(NewLateBinding.LateIndexGet(item12, new object[]
                        {
                            StringTable.BII()
                        }, null), category.A.ToString(), false));
                        if (matches) {
                            // The third CDV argument is the raw CDi value, neither parsed nor
                            // divided by scale as it is in AppendNumbered.
                            stringBuilder.AppendFormat(StringTable.CDV(), index, RuntimeHelpers.GetObjectValue(NewLateBinding.LateIndexGet(item12, new object[]
                            {
                                StringTable.bHa()
                            }, null)), RuntimeHelpers.GetObjectValue(NewLateBinding.LateIndexGet(item12, new object[]
                            {
                                StringTable.CDi()
                            }, null)));
                            // AddToTotals adds CDi to mainTotal, which is printed, and CDJ to
                            // secondTotal, which this method does not print.
                            this.AddToTotals(RuntimeHelpers.GetObjectValue(item12), false);
                            index++;
                        }
                    }
                }
            }

            // Footer: CDv, then the scaled mainTotal with the Boz prefix when it is positive, or
            // CDk for zero or below, ended by bqh.
            stringBuilder.Append(StringTable.CDv());
            if (this.mainTotal > 0.0) {
                stringBuilder.Append(StringTable.Boz() + string.Format(this.amountFormat, Conversions.ToDouble(this.mainTotal.ToString()) / (double)this.scale));
            }
            else {
                stringBuilder.Append(StringTable.CDk());
            }
            stringBuilder.Append(StringTable.bqh());
            return stringBuilder.ToString();
        }

        /// <summary>
        /// Writes one numbered CDV line per unflagged row with index, name and the formatted first
        /// value, and adds the unscaled value to generalSum. isHeatSource switches the value key
        /// from CDi to CDm. A row whose value text is empty still gets a numbered line with an
        /// empty amount, and index advances for every line written.
        /// </summary>
        private void AppendNumbered(ref StringBuilder stringBuilder, ref int index, ref double generalSum, object dataArray, bool isHeatSource = false)
        {
            string text = StringTable.CDi();
            if (isHeatSource) {
                text = StringTable.CDm();
            }
            foreach (object item in ((IEnumerable)dataArray))
            {
                object objectValue = RuntimeHelpers.GetObjectValue(RuntimeHelpers.GetObjectValue(item));
                if (!Conversions.ToBoolean(NewLateBinding.LateIndexGet(objectValue, new object[]
                {
                    StringTable.bgv()
                }, null))) {
                    string text2 = string.Empty;
                    // ToString is called on the looked-up value, so the key must hold a non-null
                    // value for the row to be processed.
                    if (!NewLateBinding.LateIndexGet(objectValue, new object[]
                    {
                        text
                    }, null).ToString().Equals(string.Empty))
                    {
                        text2 = string.Format(this.amountFormat, this.ParseAmount(Conversions.ToString(NewLateBinding.LateIndexGet(objectValue, new object[]
                        {
                            text
                        }, null))) / this.scale);
                        // Every call from RenderSummary passes this.mainTotal as generalSum, so
                        // the sum grows across sections. Values 1500 and 2500 at scale 1000 are
                        // formatted from 1.5 and 2.5 and add 4000.
                        generalSum += this.ParseAmount(Conversions.ToString(NewLateBinding.LateIndexGet(objectValue, new object[]
                        {
                            text
                        }, null)));
                    }

                    stringBuilder.AppendFormat(StringTable.CDV(), index, RuntimeHelpers.GetObjectValue(NewLateBinding.LateIndexGet(objectValue, new object[]
                    {
                        StringTable.bHa()
                    }, null)), text2);
                    index++;
                }
            }
        }

        /// <summary>
        /// Decodes each row of source.A from its T text and places it into one list by comparing
        /// the row's B Guid with RecordHelper.GetEnumGuid for each AssetKind. Immovable, movable
        /// and valuable rows are further sorted by their vy subtype; values outside 0–4, 0–6 and
        /// 0–3 respectively match no case and the row is dropped. Cash rows split on their BPL
        /// value, and rows of any other kind go to otherItems.
        /// </summary>
        private void DistributeRows(ref List<object> immovable1, ref List<object> immovable2, ref List<object> immovable3, ref List<object> immovable4, ref List<object> immovable5, ref List<object> movable1, ref List<object> movable2, ref List<object> movable3, ref List<object> movable4, ref List<object> movable5, ref List<object> movable6, ref List<object> movable7, ref List<object> cashMain, ref List<object> cashOther, ref List<object> shares, ref List<object> otherSecurities, ref List<object> valuable1, ref List<object> valuable2, ref List<object> valuable3, ref List<object> valuable4, ref List<object> receivables, ref List<object> intellectual, ref List<object> otherItems, DebtAccount source)
        {
            foreach (DebtAccount.ItemListRow row in source.A)
            {
                // A new JavaScriptSerializer is created for each row; DeserializeObject returns a
                // Dictionary<string, object> for a JSON object, which the report code later
                // indexes by key through late binding.
                object data = RuntimeHelpers.GetObjectValue(new JavaScriptSerializer().DeserializeObject(row.T));
                Guid kind = row.B;
                if (kind == RecordHelper.GetEnumGuid(RecordHelper.AssetKind.ImmovableProperty))
                {
                    // The vy value is converted through its text with Conversions.ToInteger; a
                    // non-numeric value throws and ends the whole render.
                    int subtype = Conversions.ToInteger(NewLateBinding.LateIndexGet(RuntimeHelpers.GetObjectValue(data), new object[]
                    {
                        StringTable.vy()
                    }, null).ToString());
                    switch (subtype)
                    {
                        case 0:
                            immovable1.Add(RuntimeHelpers.GetObjectValue(data));
                            break;
                        case 1:
                            immovable2.Add(RuntimeHelpers.GetObjectValue(data));
                            break;
                        case 2:
                            immovable3.Add(RuntimeHelpers.GetObjectValue(data));
                            break;
                        case 3:
                            immovable4.Add(RuntimeHelpers.GetObjectValue(data));
                            break;
                        case 4:
                            immovable5.Add(RuntimeHelpers.GetObjectValue(data));
                            break;
                    }
                }
                else if (kind == RecordHelper.GetEnumGuid(RecordHelper.AssetKind.MovableProperty))
                {
                    int subtype2 = Conversions.ToInteger(NewLateBinding.LateIndexGet(RuntimeHelpers.GetObjectValue(data), new object[]
                    {
                        StringTable.vy()
                    }, null).ToString());
                    switch (subtype2)
                    {
                        case 0:
                            movable1.Add(RuntimeHelpers.GetObjectValue(data));
                            break;
                        case 1:
                            movable2.Add(RuntimeHelpers.GetObjectValue(data));
                            break;
                        case 2:
                            movable3.Add(RuntimeHelpers.GetObjectValue(data));
                            break;
                        case 3:
                            movable4.Add(RuntimeHelpers.GetObjectValue(data));
                            break;
                        case 4:
                            movable5.Add(RuntimeHelpers.GetObjectValue(data));
                            break;
                        case 5:
                            movable6.Add(RuntimeHelpers.GetObjectValue(data));
                            break;
                        case 6:
                            movable7.Add(RuntimeHelpers.GetObjectValue(data));
                            break;
                    }
                }
                else if (kind == RecordHelper.GetEnumGuid(RecordHelper.AssetKind.Cash))
                {
                    // A BPL value of 0 sends the row to cashMain and any other number to
                    // cashOther, where rows are later grouped by unit.
                    if (Conversions.ToInteger(NewLateBinding.LateIndexGet(data, new object[]
                    {
                        StringTable.BPL()
                    }, null).ToString()) == 0)
                    {
                        cashMain.Add(RuntimeHelpers.GetObjectValue(data));
                    }
                    else
                    {
                        cashOther.Add(RuntimeHelpers.GetObjectValue(data));
                    }
                }
                else if (kind == RecordHelper.GetEnumGuid(RecordHelper.AssetKind.Shares))
                {
                    shares.Add(RuntimeHelpers.GetObjectValue(data));
                }
                else if (kind == RecordHelper.GetEnumGuid(RecordHelper.AssetKind.OtherSecurities))
                {
                    otherSecurities.Add(RuntimeHelpers.GetObjectValue(data));
                }
                else if (kind == RecordHelper.GetEnumGuid(RecordHelper.AssetKind.ValuableProperty))
                {
                    // Valuable rows use the same vy subtype key, with four handled values.
                    switch (Conversions.ToInteger(NewLateBinding.LateIndexGet(RuntimeHelpers.GetObjectValue(data), new object[]
                    {
                        StringTable.vy()
                    }, null).ToString()))
                    {
                        case 0:
                            valuable1.Add(RuntimeHelpers.GetObjectValue(data));
                            break;
                        case 1:
                            valuable2.Add(RuntimeHelpers.GetObjectValue(data));
                            break;
                        case 2:
                            valuable3.Add(RuntimeHelpers.GetObjectValue(data));
                            break;
                        case 3:
                            valuable4.Add(RuntimeHelpers.GetObjectValue(data));
                            break;
                    }
                }
                else if (kind == RecordHelper.GetEnumGuid(RecordHelper.AssetKind.Receivables))
                {
                    receivables.Add(RuntimeHelpers.GetObjectValue(data));
                }
                else if (kind == RecordHelper.GetEnumGuid(RecordHelper.AssetKind.IntellectualProperty))
                {
                    intellectual.Add(RuntimeHelpers.GetObjectValue(data));
                }
                else
                {
                    // Anything not matched above is kept in otherItems for the category-based
                    // listing.
                    otherItems.Add(RuntimeHelpers.GetObjectValue(data));
                }
            }
        }
    }
}
