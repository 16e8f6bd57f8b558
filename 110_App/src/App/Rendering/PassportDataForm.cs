/*
 * A passport-data form whose ApplyValue copies up to five fields from the first manager row found
 * through the report, skipping any null column. Its attribute numbers 63, 64, 65, 878 and 879 are
 * the five listed in FieldIds, and Manager2 includes them in its own list.
 */
#pragma warning disable
namespace App.Rendering
{
    [global::Documents.Caption("Паспортные данные", "Паспорт")]
    [System.Runtime.InteropServices.ComVisible(true)]
    public class PassportDataForm : global::Addresses.BaseForm
    {
        
        [global::App.Reporting2.FormFieldAttribute(63, "Серия", "____"), global::Documents.Caption("Серия паспорта")]
        protected global::App.Adapters.XmlFieldElement Series;
        
        [global::App.Reporting2.FormFieldAttribute(64, "Номер", "________"), global::Documents.Caption("Номер паспорта")]
        protected global::App.Adapters.XmlFieldElement Number;
        
        [global::App.Reporting2.FormFieldAttribute(65, "Выдан", "________________"), global::Documents.Caption("Орган выдачи паспорта")]
        protected global::App.Adapters.XmlFieldElement IssuedBy;
        
        [global::App.Reporting2.FormFieldAttribute(878, "Код_подразделения", "______"), global::Documents.Caption("Код подразделения")]
        protected global::App.Adapters.XmlFieldElement DivisionCode;
        
        [global::App.Reporting2.FormFieldAttribute(879, "Дата_выдачи", "__.__.____ г."), global::Documents.Caption("Дата выдачи")]
        protected global::App.Adapters.XmlFieldElement IssueDate;
        
        protected internal static long[] FieldIds = new long[] {
                63,
                64,
                65,
                878,
                879};
        
        protected override void ApplyValue(object value)
        {
            // The value must be a SubscriptionReport. Only the first manager row is used, and when
            // there is no row the method sets nothing.
            global::CreditorRegistry.ManagerDataSet.ManagerRow row = System.Linq.Enumerable.FirstOrDefault<global::CreditorRegistry.ManagerDataSet.ManagerRow>(global::DataAccess.DebtorRepository2.B(((global::App.Reporting2.SubscriptionReport)(value)).abjy).Managers);
            if ((row != null))
            {
                // Each column is copied only when it is not null, so a null column leaves its
                // field untouched.
                if (!row.IsColumn13Null())
                {
                    this.Series.A(row.Column13);
                }
                if (!row.IsColumn14Null())
                {
                    this.Number.A(row.Column14);
                }
                if (!row.IsColumn15Null())
                {
                    this.IssuedBy.A(row.Column15);
                }
                // DivisionCode and IssueDate get their own fields here, whereas IdentityDocument
                // appends them to the issuer text.
                if (!row.IsColumn64Null())
                {
                    this.DivisionCode.A(row.Column64);
                }
                if (!row.IsColumn63Null())
                {
                    // Column63 holds a date, which is formatted with the current culture's short
                    // date pattern.
                    this.IssueDate.A(row.Column63.ToShortDateString());
                }
            }
        }
        
        /// <summary>
        /// Uses the same BCW() name and the same caption attribute as IdentityDocument, but a
        /// different second resource string.
        /// </summary>
        public PassportDataForm() : 
                base(global::App.Resources.StringTable.BCW(), global::App.Appointments.ToggleState.Off, global::App.Resources.StringTable.EZf())
        {
        }
    }
}
