/*
 * Fills two property-list fields from a SubscriptionReport by running two exporters on its
 * ProcedureId and storing their results, with null results replaced by empty strings. Any other
 * value passes straight to BaseForm.
 */
using Addresses;
using App.Adapters;
using App.Appointments;
using App.Reporting2;
using App.Resources;
using Documents;
using System.Runtime.InteropServices;

namespace App.Calendar.Refresh
{

    /// <summary>
    /// Имущество
    /// </summary>
    [DataSign("Имущество", "Имущество")]
    [ComVisible(true)]
    public class PropertyDocument : BaseForm
    {
        [FormField(875L, "Список_имущества_КМ", ""), DataSign("Список имущества КМ")]
        protected XmlFieldElement KmPropertyList;

        [FormField(876L, "Список_имущества_ИГ", ""), DataSign("Список имущества ИГ")]
        protected XmlFieldElement IgPropertyList;
        protected internal static long[] FieldIds = new[]
        {
        875L,
        876L
    };

        protected override void ApplyValue(object aa)
        {
            // Any value that is not a SubscriptionReport, including null, skips the exports but
            // still reaches base.ApplyValue.
            if (aa is SubscriptionReport ab)
            {
                global::Reporting2.FileExporter ac = new global::Reporting2.FileExporter();
                KmPropertyList.SetData(ac.ExportDocument(ab.ProcedureId));
                // The null check reads back what SetData stored, so a null export leaves the field
                // holding an empty string instead of null.
                if (KmPropertyList.GetData() == null)
                {
                    KmPropertyList.SetData(string.Empty);
                }

                global::Reporting2.PersonalPropertyExporter ad = new global::Reporting2.PersonalPropertyExporter();
                // The second export runs even when the first returned null.
                this.IgPropertyList.SetData(ad.ExportToFile(ab.ProcedureId));
                if (this.IgPropertyList.GetData() == null)
                {
                    this.IgPropertyList.SetData(string.Empty);
                }
            }

            base.ApplyValue(aa);
        }

        public PropertyDocument() : base(StringTable.PropertyTitle(), ToggleState.Off, StringTable.PropertyTitle())
        {
        }
    }
}
