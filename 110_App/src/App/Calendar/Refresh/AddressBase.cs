/*
 * Holds an address as four part fields (postcode, region, city, street) and two composite fields
 * that show the whole address. ApplyValue first lets the base class apply report defaults to the
 * fields. Nodes then reads the four parts, joins them into one line, renames the element after
 * that line and loads the line into FullAddress; the new-format composite is built by a separate
 * joining routine. Elements links each composite to the owners of the four parts as an array, and
 * an array owner makes ApplyReferenceDefaults skip that field.
 */
using System.Data;
using System.Xml.Linq;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;
using System.Windows.Forms;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace App.Calendar.Refresh
{
    [ClassInterface(ClassInterfaceType.AutoDispatch), ComVisible(true)]
    public abstract class AddressBase : Addresses.BaseForm
    {
        [App.Appointments.Element("Индекс", "________")]
        [Documents.Caption("Индекс")]
        protected App.Adapters.XmlFieldElement PostcodeField;

        [App.Appointments.Element("Регион", "________")]
        [Documents.Caption("Регион")]
        protected App.Adapters.XmlFieldElement RegionField;

        [App.Appointments.Element("Город", "г. ______")]
        [Documents.Caption("Город")]
        protected App.Adapters.XmlFieldElement CityField;

        [App.Appointments.Element("Улица", "________________________")]
        [Documents.Caption("Улица")]
        protected App.Adapters.XmlFieldElement StreetField;

        /// <summary>
        /// Has id 0 and, once Elements has run, an array owner, so its text comes only from Nodes
        /// and never from a flag row.
        /// </summary>
        [App.Reporting2.FormField(0L, "Полный", "________________________")]
        [Documents.Caption("", true)]
        protected App.Adapters.XmlFieldElement FullAddress;

        [App.Reporting2.FormField(0L, "Полный_новый", "________________________")]
        [Documents.Caption("Полный (новый формат)")]
        protected App.Adapters.XmlFieldElement FullNewFormatAddress;

        public AddressBase(string name, App.Appointments.ToggleState state, string title)
            : base(name, state, title)
        {
        }

        /// <summary>
        /// Both composites get owner arrays in postcode, region, city, street order. A separate
        /// array is built for each, so they share no array instance.
        /// </summary>
        protected void Elements()
        {
            this.FullAddress.SetOwner(new object[]
            {
                this.PostcodeField.GetOwner(),
                this.RegionField.GetOwner(),
                this.CityField.GetOwner(),
                this.StreetField.GetOwner()
            });
            this.FullNewFormatAddress.SetOwner(new object[]
            {
                this.PostcodeField.GetOwner(),
                this.RegionField.GetOwner(),
                this.CityField.GetOwner(),
                this.StreetField.GetOwner()
            });
        }

        protected void Nodes()
        {
            // Each part is converted with Conversions.ToString before it is joined in Compact
            // mode. The result becomes both the element's name and the FullAddress text.
            string text = AmaCore.TextUtils.JoinParts(Conversions.ToString(this.PostcodeField.GetData()),
                                Conversions.ToString(this.RegionField.GetData()),
                                Conversions.ToString(this.CityField.GetData()),
                                Conversions.ToString(this.StreetField.GetData()),
                                AmaCore.TextUtils.JoinMode.Compact);

            this.SetName(text);
            this.FullAddress.Load(text);
            // The new format passes string.Empty in the slot between postcode and region and true
            // as its last argument. Its text can therefore differ from the Compact line above.
            this.FullNewFormatAddress.Load(AmaCore.TextUtils.JoinAddressParts(
                Conversions.ToString(this.PostcodeField.GetData()),
                string.Empty,
                Conversions.ToString(this.RegionField.GetData()),
                Conversions.ToString(this.CityField.GetData()),
                Conversions.ToString(this.StreetField.GetData()),
                true));
        }

        /// <summary>
        /// The base step runs first so that report defaults are already loaded into the part fields
        /// when Nodes reads them to build the combined address.
        /// </summary>
        protected override void ApplyValue(object value)
        {
            base.ApplyValue(RuntimeHelpers.GetObjectValue(value));
            this.Nodes();
        }
    }
}
