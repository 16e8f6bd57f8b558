/*
 * Builds the displayed value for named statistic rows of a report page. WriteStatistic upper-cases
 * each row's key and sorts it into one of three groups by comparing it with keys from StringTable:
 * two keys go to Sku, four to RenderLegend and twenty-one to RenderStatisticValue. A value from
 * any group is written as a new row into the flag table, and keys in no group are passed unchanged
 * to the base class. RenderStatisticValue reads figures for four fields from Category() and
 * appends them either directly or as one of two texts, chosen by a threshold in AppendLimitLabel,
 * AppendSignLabel or an inline test.
 */
using App.Resources;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;
using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
using System.Text;
namespace Addresses
{
    [ComVisible(true)]
    public class StatisticsPageRenderer : App.Reporting2.ReportControl
    {
        /// <summary>
        /// The base receives ComponentGuid02 first and then RegistryID, KeyID, ServiceID,
        /// InstanceID, MethodID, so InstanceID and ServiceID are in the opposite order from this
        /// constructor's parameters.
        /// </summary>
        public StatisticsPageRenderer(Guid RegistryID, Guid KeyID, Guid InstanceID, Guid ServiceID, Guid MethodID) : base(AmaCore.AppConfig.ComponentGuid02, RegistryID, KeyID, ServiceID, InstanceID, MethodID)
        {
            
        }

        /// <summary>
        /// Overrides the base row writer: bc supplies the key and the row fields, and ba and bb are
        /// passed on either to the base call or to AddRow.
        /// </summary>
        protected override void WriteStatistic(Guid ba, global::CreditorRegistry.InternalDataSet.FlagTable bb, global::CreditorRegistry.StatisticDataSet.StatisticRow bc)
        {
            // Stays true when one of the three groups below claims the key; only the final else
            // clears it.
            bool flag = true;
            // CompareString with false as its last argument compares binary, so a StringTable key
            // matches only when it equals this upper-cased text character for character.
            string expression = bc.Key.ToUpper();
            // Replaced by the rendered text in the handled branches, and that text can itself be
            // empty when RenderStatisticValue finds no items.
            string str2 = string.Empty;
            if (Operators.CompareString(expression, StringTable.InheritedKey01(), false) == 0
                || Operators.CompareString(expression, StringTable.InheritedKey02(), false) == 0)
            {
                // Sku and RenderLegend receive the upper-cased key, not the original bc.Key.
                str2 = base.Sku(expression);
            }
            else if (Operators.CompareString(expression, StringTable.LegendKey01(), false) == 0
                || Operators.CompareString(expression, StringTable.LegendKey02(), false) == 0
                || Operators.CompareString(expression, StringTable.LegendKey03(), false) == 0
                || Operators.CompareString(expression, StringTable.LegendKey04(), false) == 0)
            {
                str2 = RenderLegend(expression);
            }
            else if (Operators.CompareString(expression, StringTable.StatisticKey01(), false) == 0
                || Operators.CompareString(expression, StringTable.StatisticKey02(), false) == 0
                || Operators.CompareString(expression, StringTable.StatisticKey03(), false) == 0
                || Operators.CompareString(expression, StringTable.StatisticKey04(), false) == 0
                || Operators.CompareString(expression, StringTable.StatisticKey05(), false) == 0
                || Operators.CompareString(expression, StringTable.StatisticKey06(), false) == 0
                || Operators.CompareString(expression, StringTable.StatisticKey07(), false) == 0
                || Operators.CompareString(expression, StringTable.StatisticKey08(), false) == 0
                || Operators.CompareString(expression, StringTable.StatisticKey09(), false) == 0
                || Operators.CompareString(expression, StringTable.StatisticKey10(), false) == 0
                || Operators.CompareString(expression, StringTable.StatisticKey11(), false) == 0
                || Operators.CompareString(expression, StringTable.StatisticKey12(), false) == 0
                || Operators.CompareString(expression, StringTable.StatisticKey13(), false) == 0
                || Operators.CompareString(expression, StringTable.StatisticKey14(), false) == 0
                || Operators.CompareString(expression, StringTable.StatisticKey15(), false) == 0
                || Operators.CompareString(expression, StringTable.StatisticKey16(), false) == 0
                || Operators.CompareString(expression, StringTable.StatisticKey17(), false) == 0
                || Operators.CompareString(expression, StringTable.StatisticKey18(), false) == 0
                || Operators.CompareString(expression, StringTable.StatisticKey19(), false) == 0
                || Operators.CompareString(expression, StringTable.StatisticKey20(), false) == 0
                || Operators.CompareString(expression, StringTable.StatisticKey21(), false) == 0)
            {
                // Each of the twenty-one keys listed here has its own branch in
                // RenderStatisticValue.
                str2 = this.RenderStatisticValue(expression);
            }
            else
            {
                flag = false;
            }
            if (!flag)
            {
                // Keys that no group claims are left entirely to the base implementation, so no
                // row is added here for them.
                base.WriteStatistic(ba, bb, bc);
            }
            else
            {
                // The row keeps the original casing of bc.Key and copies caption, description,
                // sort order and format from bc. Only the value comes from str2, and the eighth
                // argument is always true on this path.
                bb.AddRow(ba, bc.SectionId, bc.Key, bc.Caption, bc.Description, str2, bc.SortOrder, true, bc.Format);
            }
        }

        /// <summary>
        /// Appends LimitReachedText when Category().Percent for field bb is at least 100.0, else
        /// LimitNotReachedText. For example, 99.9 gives the second text and exactly 100.0 gives the
        /// first.
        /// </summary>
        private void AppendLimitLabel(StringBuilder ba, string bb)
        {
            // IIf evaluates both StringTable calls before it chooses, and its object result goes
            // through GetObjectValue into Append(object), which writes the value's ToString text.
            ba.Append(RuntimeHelpers.GetObjectValue(Interaction.IIf((this.Category().Percent(bb) >= 100.0), StringTable.LimitReachedText(), StringTable.LimitNotReachedText())));
        }

        /// <summary>
        /// Follows the same pattern as AppendLimitLabel but tests Category().Balance against zero,
        /// so a balance of 0.0 yields NonNegativeText and -0.01 yields NegativeText.
        /// </summary>
        internal void AppendSignLabel(StringBuilder ba, string bb)
        {
            ba.Append(RuntimeHelpers.GetObjectValue(Interaction.IIf((this.Category().Balance(bb) >= 0.0), StringTable.NonNegativeText(), StringTable.NegativeText())));
        }

        /// <summary>
        /// Maps one upper-cased statistic key to text for one of four fields, and returns an empty
        /// string for any key when Category().Count() is not positive.
        /// </summary>
        private string RenderStatisticValue(string ba)
        {
            StringBuilder bb = new StringBuilder();
            // Nothing is appended unless the category holds at least one item; otherwise the
            // builder is returned empty.
            if (this.Category().Count() > 0)
            {
                string expression = ba;
                if (Operators.CompareString(expression, StringTable.StatisticKey01(), false) == 0)
                {
                    bb.Append(this.Category().Caption(StringTable.FieldName01()));
                }
                else if (Operators.CompareString(expression, StringTable.StatisticKey02(), false) == 0)
                {
                    bb.Append(this.Category().Total(StringTable.FieldName01()));
                }
                else if (Operators.CompareString(expression, StringTable.StatisticKey03(), false) == 0)
                {
                    bb.Append(this.Category().Share(StringTable.FieldName01()));
                }
                else if (Operators.CompareString(expression, StringTable.StatisticKey06(), false) == 0)
                {
                    // Scales Share by 100 and rounds to two decimals, so a share of 0.123456
                    // becomes 12.3456 and then 12.35. Append(double) formats with the current
                    // culture, so the decimal separator follows that culture.
                    bb.Append(System.Math.Round((double)(100.0 * this.Category().Share(StringTable.FieldName01())), 2));
                }
                else if (Operators.CompareString(expression, StringTable.StatisticKey04(), false) == 0)
                {
                    this.AppendLimitLabel(bb, StringTable.FieldName01());
                }
                else if (Operators.CompareString(expression, StringTable.StatisticKey05(), false) == 0)
                {
                    bb.Append(this.Category().Percent(StringTable.FieldName01()));
                }
                else if (Operators.CompareString(expression, StringTable.StatisticKey07(), false) == 0)
                {
                    bb.Append(this.Category().Total(StringTable.FieldName02()));
                }
                else if (Operators.CompareString(expression, StringTable.StatisticKey08(), false) == 0)
                {
                    bb.Append(this.Category().Share(StringTable.FieldName02()));
                }
                else if (Operators.CompareString(expression, StringTable.StatisticKey10(), false) == 0)
                {
                    this.AppendLimitLabel(bb, StringTable.FieldName02());
                }
                else if (Operators.CompareString(expression, StringTable.StatisticKey11(), false) == 0)
                {
                    bb.Append(this.Category().Percent(StringTable.FieldName02()));
                }
                else if (Operators.CompareString(expression, StringTable.StatisticKey09(), false) == 0)
                {
                    // Unlike AppendLimitLabel, this choice tests Share against 1.0 rather than
                    // Percent against 100.0.
                    bb.Append(RuntimeHelpers.GetObjectValue(Interaction.IIf((this.Category().Share(StringTable.FieldName02()) >= 1.0), StringTable.FieldName02ReachedText(), StringTable.FieldName02NotReachedText())));
                }
                else if (Operators.CompareString(expression, StringTable.StatisticKey12(), false) == 0)
                {
                    bb.Append(this.Category().Total(StringTable.FieldName03()));
                }
                else if (Operators.CompareString(expression, StringTable.StatisticKey13(), false) == 0)
                {
                    bb.Append(this.Category().Share(StringTable.FieldName03()));
                }
                else if (Operators.CompareString(expression, StringTable.StatisticKey14(), false) == 0)
                {
                    this.AppendLimitLabel(bb, StringTable.FieldName03());
                }
                else if (Operators.CompareString(expression, StringTable.StatisticKey15(), false) == 0)
                {
                    bb.Append(this.Category().Percent(StringTable.FieldName03()));
                }
                else if (Operators.CompareString(expression, StringTable.StatisticKey16(), false) == 0)
                {
                    // Uses the same Share test as the FieldName02 branch, with the third field's
                    // pair of texts.
                    bb.Append(RuntimeHelpers.GetObjectValue(Interaction.IIf((this.Category().Share(StringTable.FieldName03()) >= 1.0), StringTable.FieldName03ReachedText(), StringTable.FieldName03NotReachedText())));
                }
                else if (Operators.CompareString(expression, StringTable.StatisticKey17(), false) == 0)
                {
                    bb.Append(this.Category().Total(StringTable.FieldName04()));
                }
                else if (Operators.CompareString(expression, StringTable.StatisticKey19(), false) == 0)
                {
                    bb.Append(this.Category().Share(StringTable.FieldName04()));
                }
                else if (Operators.CompareString(expression, StringTable.StatisticKey18(), false) == 0)
                {
                    // FieldName04 is the only field routed through AppendSignLabel.
                    this.AppendSignLabel(bb, StringTable.FieldName04());
                }
                else if (Operators.CompareString(expression, StringTable.StatisticKey20(), false) == 0)
                {
                    this.AppendLimitLabel(bb, StringTable.FieldName04());
                }
                else if (Operators.CompareString(expression, StringTable.StatisticKey21(), false) == 0)
                {
                    bb.Append(this.Category().Percent(StringTable.FieldName04()));
                }
                else
                {
                    // Reached only for a key outside the twenty-one above; the key itself is
                    // written, followed by UnknownKeySuffix.
                    bb.Append(ba + StringTable.UnknownKeySuffix());
                }
            }
            return bb.ToString();

        }
    }
}
