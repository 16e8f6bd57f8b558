/*
 * A passport-data form that fills its fields from a debtor row. ApplyValue casts the value to
 * SubscriptionReport and looks up the debtor. It copies the series, number, birth place and birth
 * date when present. It then builds the issuer text step by step, adding the issue date and the
 * division code unless two resource-string patterns already match that text.
 */
#pragma warning disable
namespace App.Rendering
{
    [global::Documents.Caption("Паспортные данные", "Паспорт")]
    [System.Runtime.InteropServices.ComVisible(true)]
    public class IdentityDocument : global::Addresses.BaseForm
    {
        
        [global::App.Reporting2.FormFieldAttribute(0, "Серия", "____"), global::Documents.Caption("Серия")]
        protected global::App.Adapters.XmlFieldElement Series;
        
        [global::App.Reporting2.FormFieldAttribute(0, "Номер", "________"), global::Documents.Caption("Номер")]
        protected global::App.Adapters.XmlFieldElement Number;
        
        [global::App.Reporting2.FormFieldAttribute(0, "Выдан", "________________"), global::Documents.Caption("Выдан")]
        protected global::App.Adapters.XmlFieldElement IssuedBy;
        
        [global::App.Reporting2.FormFieldAttribute(0, "Место_рождения", "________________"), global::Documents.Caption("Место рождения")]
        protected global::App.Adapters.XmlFieldElement BirthPlace;
        
        [global::App.Reporting2.FormFieldAttribute(0, "Дата_рождения", "________________"), global::Documents.Caption("Дата рождения")]
        protected global::App.Adapters.XmlFieldElement BirthDate;
        
        /// <summary>
        /// Empty, and every attribute number on this form is 0, unlike PassportDataForm, whose
        /// attributes carry numbers.
        /// </summary>
        protected internal static long[] FieldIds = new long[0];
        
        protected override void ApplyValue(object value)
        {
            // The cast throws InvalidCastException for any other type of value.
            global::App.Reporting2.SubscriptionReport report = ((global::App.Reporting2.SubscriptionReport)(value));
            global::DataSync.DebtorTable.DebtorRow debtor = report.aK().A.A(report.abks);
            // Each optional part is used only when its paired check returns false and its text is
            // not null, empty or whitespace.
            bool hasIssuer = ((debtor.bp() == false) 
                        && !string.IsNullOrWhiteSpace(debtor.aB));
            // Stays MinValue when parsing fails, but hasIssueDate is then false, so this value is
            // never appended.
            System.DateTime issueDate = System.DateTime.MinValue;
            bool hasIssueDate = ((debtor.bn() == false) 
                        && System.DateTime.TryParse(Microsoft.VisualBasic.CompilerServices.Conversions.ToString(debtor.aA), out issueDate));
            bool hasDivisionCode = ((debtor.bo() == false) 
                        && !string.IsNullOrWhiteSpace(debtor.aa));
            if (((debtor.bl() == false) 
                        && !string.IsNullOrWhiteSpace(debtor.Z)))
            {
                this.Series.A(debtor.Z);
            }
            if (((debtor.bm() == false) 
                        && !string.IsNullOrWhiteSpace(debtor.z)))
            {
                this.Number.A(debtor.z);
            }
            // Both patterns are rebuilt from resource strings on every call.
            System.Text.RegularExpressions.Regex datePattern = new System.Text.RegularExpressions.Regex(global::App.Resources.StringTable.EZI());
            System.Text.RegularExpressions.Regex codePattern = new System.Text.RegularExpressions.Regex(global::App.Resources.StringTable.EZi());
            if (hasIssuer)
            {
                this.IssuedBy.A(debtor.aB);
            }
            // The test runs on the issuer text as it stands after the step above; if no issuer was
            // copied, it works on whatever IssuedBy already held.
            if ((datePattern.IsMatch(Microsoft.VisualBasic.CompilerServices.Conversions.ToString(this.IssuedBy.a())) == false))
            {
                if (hasIssueDate)
                {
                    // Reached only when datePattern failed on the current text and a date parsed.
                    // The date goes between two resource strings after the trimmed text, and
                    // ToShortDateString follows the current culture.
                    this.IssuedBy.A(string.Concat(this.IssuedBy.a().ToString().Trim(), global::App.Resources.StringTable.d(), issueDate.ToShortDateString(), global::App.Resources.StringTable.Ti()));
                }
            }
            // This check runs after the date step, so it sees any date that was just appended.
            if ((codePattern.IsMatch(Microsoft.VisualBasic.CompilerServices.Conversions.ToString(this.IssuedBy.a())) == false))
            {
                if (hasDivisionCode)
                {
                    // The text can match datePattern because of the date step above; when it does,
                    // Pf() is added before the division code.
                    if ((datePattern.IsMatch(Microsoft.VisualBasic.CompilerServices.Conversions.ToString(this.IssuedBy.a())) == true))
                    {
                        // field and current both refer to the same IssuedBy element; AddObject
                        // joins its current value with Pf() using Visual Basic's late-bound +
                        // rules.
                        global::App.Adapters.XmlFieldElement field = this.IssuedBy;
                        global::App.Adapters.XmlFieldElement current = field;
                        field.A(Microsoft.VisualBasic.CompilerServices.Operators.AddObject(current.a(), global::App.Resources.StringTable.Pf()));
                    }
                    // Trims again and appends EZJ() and the division code, so when this branch
                    // runs the code is the last part of the issuer text.
                    this.IssuedBy.A(string.Concat(this.IssuedBy.a().ToString().Trim(), global::App.Resources.StringTable.EZJ(), debtor.aa));
                }
            }
            if (((debtor.br() == false) 
                        && !string.IsNullOrWhiteSpace(debtor.aC)))
            {
                this.BirthPlace.A(debtor.aC);
            }
            if (((debtor.bq() == false) 
                        && !string.IsNullOrWhiteSpace(Microsoft.VisualBasic.CompilerServices.Conversions.ToString(debtor.ab))))
            {
                // The blank test runs on the date's string form, and ToShortDateString then
                // formats the date for output.
                this.BirthDate.A(debtor.ab.ToShortDateString());
            }
        }
        
        public IdentityDocument() : 
                base(global::App.Resources.StringTable.BCW(), global::App.Appointments.ToggleState.Off, global::App.Resources.StringTable.EZj())
        {
        }
    }
}
