/*
 * Abstract base for the report subforms below. ApplyValue passes the incoming value to
 * FormatFields, which acts only when the value is a ReportBase; in that case it runs
 * ReferenceFormatter.ApplyReferenceDefaults on each child field. Subclass overrides call this
 * ApplyValue either before or after their own steps. Subclasses may also override GetFieldIds to
 * publish their field owner numbers.
 */
using System;
using System.Collections;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;
using System.Windows.Forms;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace Addresses
{
    [ClassInterface(ClassInterfaceType.AutoDispatch), ComVisible(true)]
    public abstract class BaseForm : App.Elements.ContainerElement
    {
        internal ArrayList SearchTexts;

        /// <summary>
        /// The default returns null, meaning no numbers; forms that report owner numbers override
        /// it.
        /// </summary>
        [SpecialName]
        public virtual long[] GetFieldIds()
        {
            return null;
        }

        public BaseForm(string name, App.Appointments.ToggleState state, string title)
            : base(name, state, title)
        {
        }

        /// <summary>
        /// Each child is cast to XmlFieldElement, so a child of any other kind throws
        /// InvalidCastException here. A value that is not a ReportBase leaves every field as it
        /// was.
        /// </summary>
        internal static void FormatFields(Addresses.BaseForm form, object value)
        {
            bool flag = value is global::Reports.ReportBase;
            if (flag)
            {
                global::Reports.ReportBase report = (global::Reports.ReportBase)value;
                foreach (object obj in form.GetChildren())
                {
                    App.Adapters.XmlFieldElement field = (App.Adapters.XmlFieldElement)obj;
                    global::Reporting2.ReferenceFormatter.ApplyReferenceDefaults(field, report);
                }
            }
        }

        /// <summary>
        /// Case-insensitive substring test: both strings are upper-cased with the current culture,
        /// and the first hit returns true. An empty text matches at index 0, so it returns true for
        /// any non-empty SearchTexts. The text argument must not be null.
        /// </summary>
        protected bool ContainsText(string text)
        {
            bool flag = this.SearchTexts == null;
            bool result;
            if (flag)
            {
                result = false;
            }
            else
            {
                foreach (object obj in this.SearchTexts)
                {
                    bool flag2 = Conversions.ToString(obj).ToUpper().IndexOf(text.ToUpper()) >= 0;
                    if (flag2)
                    {
                        return true;
                    }
                }
                result = false;
            }
            return result;
        }

        protected override void ApplyValue(object value)
        {
            BaseForm.FormatFields(this, RuntimeHelpers.GetObjectValue(value));
        }
    }
}
