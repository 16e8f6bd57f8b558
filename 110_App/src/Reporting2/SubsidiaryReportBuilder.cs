/*
 * Produces an HTML table of claims for one procedure by appending StringTable markup pieces to a
 * StringBuilder. Rows come from two sources: entries deserialized from the first ManagerProcedure
 * row's SubsidiaryInfoJson, sorted by date and then by the persons field, and the linked members
 * from FamilyRepository. Both sources share one running row number. Each row's scaled, rounded
 * amount adds to a total shown in a closing row, and when both sources are empty a single no-data
 * row replaces the rows and the total.
 */
using App.Exposure;
using App.Resources;
using Microsoft.VisualBasic;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
using System.Text;
using System.Web.Script.Serialization;
namespace Reporting2
{
    [ComVisible(true)]
    public class SubsidiaryReportBuilder
    {
        private Guid procedureId;
        private readonly int divisor;
        private readonly string amountFormat;
        private readonly int decimals;

        private Guid ProcedureId()
        {
            return procedureId;
        }

        private void ProcedureId(Guid value)
        {
            procedureId = value;
        }

        /// <summary>
        /// The config flag picks the amount scale: when set, amounts are divided by 1000, shown in
        /// the thousands format and rounded to three decimals; otherwise the divisor is 1, with the
        /// plain format and two decimals.
        /// </summary>
        public SubsidiaryReportBuilder(Guid aa)
        {
            this.ProcedureId(aa);
            divisor = 1000;
            amountFormat = StringTable.ThousandsAmountFormat();
            decimals = 3;
            if (!global::AmaCore.AppConfig.Current().UseAntialiasing)
            {
                divisor = 1;
                amountFormat = StringTable.AmountFormat();
                decimals = 2;
            }
        }

        public string BuildHtml()
        {
            StringBuilder aa = new StringBuilder();
            aa.Append(StringTable.TableStart());
            aa.Append(StringTable.SubsidiaryHeader1());
            aa.Append(StringTable.SubsidiaryHeader2());
            aa.Append(StringTable.SubsidiaryHeader3());
            aa.Append(StringTable.SubsidiaryHeader4());
            // The amount header gets the thousands unit suffix only when the same flag is set,
            // keeping the header in step with the divisor.
            aa.AppendFormat(StringTable.SubsidiaryAmountHeaderFormat(), RuntimeHelpers.GetObjectValue(Interaction.IIf(global::AmaCore.AppConfig.Current().UseAntialiasing, StringTable.ThousandsUnitSuffix(), string.Empty)));
            aa.Append(StringTable.SubsidiaryHeaderEnd());
            aa.Append(StringTable.RowEnd());
            global::CreditorRegistry.ManagerProcedureDataSet ab = global::DataSync.ProcedureService.LoadByIdentifier(ProcedureId());
            // The null-conditional cannot fire on a freshly constructed repository, so ac is null
            // only if GetLinkedMembers returns null.
            var ac = new global::DataAccess2.FamilyRepository(global::App.Data4.DbConnectionManager.Connection, ProcedureId())?.GetLinkedMembers();
            // Both sources empty yields the no-data row and no total row.
            if ((ac == null || !ac.Any()) && ab.ManagerProcedure.Count == 0)
            {
                this.AppendEmptyRow(ref aa);
            }
            else
            {
                int ad = 1;
                decimal ae = 0m;
                if (ab.ManagerProcedure.Count > 0)
                {
                    // Only the first ManagerProcedure row's JSON is read.
                    var af = new JavaScriptSerializer().Deserialize<List<OBVEVO.Domain.Procedures.SubsidiaryInfo>>(ab.ManagerProcedure[0].SubsidiaryInfoJson);
                    if (af == null || af.Count == 0)
                    {
                        // A null or empty JSON list gives a no-data row only when there are no
                        // linked members, and the total row still follows with the empty amount
                        // cell.
                        if (ac == null || !ac.Any())
                        {
                            this.AppendEmptyRow(ref aa);
                        }
                    }
                    else
                    {
                        // Sorts by claim date and then by the persons text; a null date compares
                        // lower than any value, so undated entries come first.
                        foreach (var ah in af.OrderBy(ai => ai.ДатаТребований).ThenBy(ai => ai.ПривлечённыеЛица).ToList())
                        {
                            this.AppendSubsidiaryRow(ref aa, ref ae, ah, ad);
                            ad = (ad + 1);
                        }
                    }
                }

                // Member rows continue the numbering: two JSON entries and three members give
                // numbers 1, 2, then 3, 4, 5.
                if (ac != null && ac.Any())
                {
                    foreach (var aj in ac)
                    {
                        this.AppendOrderRow(ref aa, ref ae, aj, ad);
                        ad = (ad + 1);
                    }
                }

                aa.Append(StringTable.RowStart());
                aa.Append(StringTable.EmptyCell());
                aa.Append(StringTable.TotalLabelCell());
                aa.Append(StringTable.EmptyCell());
                // A total of zero or less prints the empty amount cell instead of a number.
                if (decimal.Compare(ae, 0m) > 0)
                {
                    aa.AppendFormat(StringTable.AmountCellFormat(), string.Format(amountFormat, ae));
                }
                else
                {
                    aa.Append(StringTable.EmptyAmountCell());
                }

                aa.Append(StringTable.EmptyCell());
                aa.Append(StringTable.RowEnd());
            }

            aa.Append(StringTable.TableEnd());
            return aa.ToString();
        }

        private void AppendEmptyRow(ref StringBuilder aa)
        {
            aa.Append(StringTable.RowStart());
            aa.Append(StringTable.EmptyCell());
            aa.Append(StringTable.NoDataCell());
            aa.Append(StringTable.EmptyCell());
            aa.Append(StringTable.EmptyCell());
            aa.Append(StringTable.EmptyCell());
            aa.Append(StringTable.RowEnd());
        }

        private void AppendOrderRow(ref StringBuilder aa, ref decimal ab, OrderBook ac, int ad)
        {
            aa.Append(StringTable.RowStart());
            aa.AppendFormat(StringTable.CenteredCellFormat(), ad);
            // Joins the member's claim ids with the StringTable separator and escapes the result
            // before it enters the markup.
            string ae = string.Join(StringTable.LocalText487(), ac.ClaimIds());
            aa.AppendFormat(StringTable.TextCellFormat(), global::Reports.XmlHelper.EscapeText(ae));
            if (ac.StartDate().HasValue)
            {
                aa.AppendFormat(StringTable.CenteredCellFormat(), ac.StartDate().Value.ToShortDateString());
            }
            else
            {
                aa.Append(StringTable.EmptyDateCell());
            }

            if (ac.Amount().HasValue)
            {
                // The cell formats the divided amount, while the total adds it rounded to the
                // decimals setting with Math.Round's default round-half-to-even. For example,
                // 1234567.89 with divisor 1000 and 3 decimals adds 1234.568.
                aa.AppendFormat(StringTable.AmountCellFormat(), string.Format(amountFormat, decimal.Divide(ac.Amount().Value, divisor)));
                ab = decimal.Add(ab, Math.Round(decimal.Divide(ac.Amount().Value, divisor), decimals));
            }
            else
            {
                aa.Append(StringTable.EmptyAmountCell());
            }

            // A null or empty note gives an empty cell.
            if (!string.IsNullOrEmpty(ac.Note()))
            {
                aa.AppendFormat(StringTable.TextCellFormat(), global::Reports.XmlHelper.EscapeText(ac.Note()));
            }
            else
            {
                aa.Append(StringTable.EmptyCell());
            }

            aa.Append(StringTable.RowEnd());
        }

        private void AppendSubsidiaryRow(ref StringBuilder aa, ref decimal ab, OBVEVO.Domain.Procedures.SubsidiaryInfo ac, int ad)
        {
            aa.Append(StringTable.RowStart());
            aa.AppendFormat(StringTable.CenteredCellFormat(), ad);
            aa.AppendFormat(StringTable.TextCellFormat(), global::Reports.XmlHelper.EscapeText(ac.ПривлечённыеЛица));
            if (ac.ДатаТребований.HasValue)
            {
                aa.AppendFormat(StringTable.CenteredCellFormat(), ac.ДатаТребований.Value.ToShortDateString());
            }
            else
            {
                aa.Append(StringTable.EmptyDateCell());
            }

            // Same scaling and rounding as AppendOrderRow, so both row kinds add comparable values
            // to the total.
            if (ac.СуммаТребований.HasValue)
            {
                aa.AppendFormat(StringTable.AmountCellFormat(), string.Format(amountFormat, decimal.Divide(ac.СуммаТребований.Value, divisor)));
                ab = decimal.Add(ab, Math.Round(decimal.Divide(ac.СуммаТребований.Value, divisor), decimals));
            }
            else
            {
                aa.Append(StringTable.EmptyAmountCell());
            }

            aa.AppendFormat(StringTable.TextCellFormat(), global::Reports.XmlHelper.EscapeText(ac.Результат));
            aa.Append(StringTable.RowEnd());
        }
    }
}
