/*
 * A manager form that groups personal, contact and SRO fields and attaches six child forms in its
 * constructor. ApplyValue fills ManagerTable from an InsuranceDetailReport. It then sets
 * SignatureImage to either a scaled copy of the stored signature image or an empty string, and
 * finally defers to BaseForm.ApplyValue. GetFieldIds joins this class's FieldIds with those of
 * five of the child forms into one long array.
 */
#pragma warning disable
namespace App.Rendering
{
    [global::Documents.Caption("Управляющий", "Управляющий")]
    [System.Runtime.InteropServices.ComVisible(true)]
    public class Manager2 : global::Addresses.BaseForm
    {
        
        /// <summary>
        /// Unlike the account sheets, the fields here carry their numbers in the attribute, so the
        /// constructor assigns none.
        /// </summary>
        [global::App.Reporting2.FormFieldAttribute(401, "Фамилия", "________"), global::Documents.Caption("Фамилия")]
        protected global::App.Adapters.XmlFieldElement LastName;
        
        [global::App.Reporting2.FormFieldAttribute(402, "Имя", "________"), global::Documents.Caption("Имя")]
        protected global::App.Adapters.XmlFieldElement FirstName;
        
        [global::App.Reporting2.FormFieldAttribute(403, "Отчество", "________"), global::Documents.Caption("Отчество")]
        protected global::App.Adapters.XmlFieldElement MiddleName;
        
        /// <summary>
        /// FullName, InitialsLastName and LastNameInitials are separate fields, each with its own
        /// number; none of them is derived from another in this class.
        /// </summary>
        [global::App.Reporting2.FormFieldAttribute(45, "ФИО", "________________________"), global::Documents.Caption("ФИО")]
        protected global::App.Adapters.XmlFieldElement FullName;
        
        [global::App.Reporting2.FormFieldAttribute(39, "ИО_Фамилия", "____________"), global::Documents.Caption("И.О. Фамилия")]
        protected global::App.Adapters.XmlFieldElement InitialsLastName;
        
        [global::App.Reporting2.FormFieldAttribute(783, "Фамилия_ИО", "____________"), global::Documents.Caption("Фамилия И.О.")]
        protected global::App.Adapters.XmlFieldElement LastNameInitials;
        
        /// <summary>
        /// Going by the captions, these are three case forms of the full name (genitive, dative and
        /// instrumental), each in its own field.
        /// </summary>
        [global::App.Reporting2.FormFieldAttribute(497, "ФИО.Род", "____________"), global::Documents.Caption("ФИО (род. пад.)")]
        protected global::App.Adapters.XmlFieldElement GenitiveName;
        
        [global::App.Reporting2.FormFieldAttribute(577, "ФИО.Дат", "____________"), global::Documents.Caption("ФИО (дат. пад.)")]
        protected global::App.Adapters.XmlFieldElement DativeName;
        
        [global::App.Reporting2.FormFieldAttribute(578, "ФИО.Твор", "____________"), global::Documents.Caption("ФИО (твор. пад.)")]
        protected global::App.Adapters.XmlFieldElement InstrumentalName;
        
        /// <summary>
        /// Has an empty caption with true as the second argument, as Fax below does.
        /// </summary>
        [global::App.Reporting2.FormFieldAttribute(404, "ИНН", "________________"), global::Documents.Caption("", true)]
        protected global::App.Adapters.XmlFieldElement Inn;
        
        [global::App.Reporting2.FormFieldAttribute(516, "СНИЛС", "________________"), global::Documents.Caption("СНИЛС")]
        protected global::App.Adapters.XmlFieldElement Snils;
        
        [global::App.Reporting2.FormFieldAttribute(880, "Регистрационный_номер_Росреестр", "______"), global::Documents.Caption("Регистрационный номер в Росреестре")]
        protected global::App.Adapters.XmlFieldElement RegistrationNumber;
        
        /// <summary>
        /// The child form fields start as null; the constructor passes new instances to A instead
        /// of assigning these fields directly.
        /// </summary>
        protected global::App.Rendering.PassportDataForm passportData = null;
        
        protected global::App.Rendering.BankDetails bankDetails = null;
        
        /// <summary>
        /// A separator-style entry whose caption takes a third argument; the field itself holds no
        /// value.
        /// </summary>
        [global::Documents.Caption("Sep1", "Sep1", global::Documents.d.A)]
        private object separator1 = null;
        
        protected global::App.Items.LegalAddress legalAddress = null;
        
        protected global::App.Items.HomeAddress homeAddress = null;
        
        [global::App.Reporting2.FormFieldAttribute(4, "Раб_Адрес", "________________"), global::Documents.Caption("Рабочий адрес")]
        protected global::App.Adapters.XmlFieldElement WorkAddress;
        
        [global::App.Reporting2.FormFieldAttribute(78, "Почт_Адрес", "________________"), global::Documents.Caption("Почтовый адрес")]
        protected global::App.Adapters.XmlFieldElement PostalAddress;
        
        [global::App.Reporting2.FormFieldAttribute(32, "Факс", "________"), global::Documents.Caption("", true)]
        protected global::App.Adapters.XmlFieldElement Fax;
        
        [global::App.Reporting2.FormFieldAttribute(44, "Телефон", "______"), global::Documents.Caption("Телефон")]
        protected global::App.Adapters.XmlFieldElement Phone;
        
        [global::App.Reporting2.FormFieldAttribute(229, "Сотовый", "____________"), global::Documents.Caption("Сотовый телефон")]
        protected global::App.Adapters.XmlFieldElement Mobile;
        
        [global::App.Reporting2.FormFieldAttribute(537, "Эл_почта", "________"), global::Documents.Caption("Электронная почта")]
        protected global::App.Adapters.XmlFieldElement Email;
        
        /// <summary>
        /// The contact number and contact details fields take an empty placeholder, unlike the
        /// underscore placeholders elsewhere.
        /// </summary>
        [global::App.Reporting2.FormFieldAttribute(773, "Контактный_номер", ""), global::Documents.Caption("Контактный номер")]
        protected global::App.Adapters.XmlFieldElement ContactNumber;
        
        [global::App.Reporting2.FormFieldAttribute(621, "Контактные_данные", ""), global::Documents.Caption("Контактные данные")]
        protected global::App.Adapters.XmlFieldElement ContactDetails;
        
        [global::Documents.Caption("Sep2", "Sep2", global::Documents.d.A)]
        private object separator2 = null;
        
        protected global::App.Rendering.SroMembership sroMembership = null;
        
        protected global::App.Items.InsuranceContract insuranceContract = null;
        
        [global::App.Reporting2.FormFieldAttribute(75, "Подготовка", "____________"), global::Documents.Caption("Свидетельство о подготовке")]
        protected global::App.Adapters.XmlFieldElement TrainingCertificate;
        
        [global::App.Reporting2.FormFieldAttribute(746, "Таблица_сведения_об_управляющем", "________________________"), global::Documents.Caption("Таблица сведения об арбитражном управляющем")]
        protected global::App.Adapters.XmlFieldElement ManagerTable;
        
        /// <summary>
        /// ApplyValue sets this to either a Bitmap or an empty string.
        /// </summary>
        [global::App.Reporting2.FormFieldAttribute(760, "Факсимиле_подписи_АУ", ""), global::Documents.Caption("Факсимиле подписи АУ")]
        protected global::App.Adapters.XmlFieldElement SignatureImage;
        
        /// <summary>
        /// Holds 22 numbers; GetFieldIds puts them first, ahead of the child forms' lists.
        /// </summary>
        protected static long[] FieldIds = new long[] {
                45,
                39,
                401,
                402,
                403,
                404,
                516,
                4,
                78,
                32,
                44,
                229,
                75,
                537,
                621,
                497,
                577,
                578,
                746,
                773,
                783,
                880};
        
        protected override void ApplyValue(object value)
        {
            // The cast throws InvalidCastException for any other type of value.
            global::App.Reporting2.SubscriptionReport report = ((global::App.Reporting2.SubscriptionReport)(value));
            global::Reporting2.InsuranceDetailReport insuranceReport = new global::Reporting2.InsuranceDetailReport(report.abjx);
            // ManagerTable is filled before the flag test, so it is set whatever the flags hold.
            this.ManagerTable.A(insuranceReport.BuildReport());
            global::CreditorRegistry.InternalDataSet.FlagTable flags = report.abjs;
            // CompareString with textCompare false is an ordinal, case-sensitive comparison, so
            // flag.B must equal eas() exactly.
            System.Func<global::CreditorRegistry.InternalDataSet.FlagRow2, bool> predicate = (flag) => (Microsoft.VisualBasic.CompilerServices.Operators.CompareString(flag.B, global::App.Resources.StringTable.eas(), false) == 0);
            global::CreditorRegistry.ManagerDataSet.ManagerRow managerRow;
            System.Drawing.Bitmap signature;
            // Starts at zero and is passed by ref to GetScaledSize; whatever it holds after that
            // call becomes the ScaleTransform factor.
            double scale = default;
            // SignatureImage becomes an empty string when no flag matches, and also when the first
            // manager row is missing or has no image bytes.
            if ((System.Linq.Enumerable.FirstOrDefault<global::CreditorRegistry.InternalDataSet.FlagRow2>(flags, predicate) != null))
            {
                // Only the first manager row is read, which is the same row that PassportDataForm
                // uses.
                managerRow = System.Linq.Enumerable.FirstOrDefault<global::CreditorRegistry.ManagerDataSet.ManagerRow>(global::DataAccess.DebtorRepository2.B(report.abjy).Managers);
                if (((managerRow != null) 
                            && !managerRow.IsColumn61Null()))
                {
                    // Column61 is decoded as image bytes; Image.FromStream throws
                    // ArgumentException if they are not a valid image.
                    signature = ((System.Drawing.Bitmap)(System.Drawing.Image.FromStream(new System.IO.MemoryStream(managerRow.Column61))));
                    System.Drawing.Size size = global::Reports.DocumentExporter.GetScaledSize(signature, 210, 210, ref scale);
                    // A new 32-bit ARGB canvas of the returned size keeps an alpha channel, so
                    // after the transparent clear below, any area left unpainted stays
                    // see-through.
                    System.Drawing.Bitmap scaled = new System.Drawing.Bitmap(size.Width, size.Height, System.Drawing.Imaging.PixelFormat.Format32bppArgb);
                    // Copying the source resolution matters because DrawImage(image, x, y) draws
                    // at the image's physical size; with equal DPI, one source pixel maps to one
                    // canvas pixel before scaling.
                    scaled.SetResolution(signature.HorizontalResolution, signature.VerticalResolution);
                    using (System.Drawing.Graphics graphics = System.Drawing.Graphics.FromImage(scaled))
                    {
                        graphics.Clear(System.Drawing.Color.Transparent);
                        // For example, a 420 by 300 image with a scale of 0.5 is drawn over 210 by
                        // 150 pixels, starting at the origin.
                        graphics.ScaleTransform(((System.Single)(scale)), ((System.Single)(scale)));
                        graphics.DrawImage(signature, 0, 0);
                        // The using block disposes only the Graphics; the scaled bitmap handed to
                        // SignatureImage stays alive.
                        this.SignatureImage.A(scaled);
                    }
                }
                else
                {
                    this.SignatureImage.A(string.Empty);
                }
            }
            else
            {
                this.SignatureImage.A(string.Empty);
            }
            // The base call comes last, after ManagerTable and SignatureImage have been set.
            base.ApplyValue(System.Runtime.CompilerServices.RuntimeHelpers.GetObjectValue(value));
        }
        
        [System.Runtime.CompilerServices.SpecialName]
        public override long[] GetFieldIds()
        {
            // An ArrayList collects boxed longs from each array; ToArray(typeof(long)) works
            // because every element is a long.
            System.Collections.ArrayList ids = new System.Collections.ArrayList();
            ids.AddRange(FieldIds);
            // The result keeps this order: the form's own 22 numbers, then passport 5, SRO 6,
            // insurance 2, legal address 3 and home address 4, for 42 entries in all.
            ids.AddRange(global::App.Rendering.PassportDataForm.FieldIds);
            ids.AddRange(global::App.Rendering.SroMembership.FieldIds);
            ids.AddRange(global::App.Items.InsuranceContract.FieldIds);
            ids.AddRange(global::App.Items.LegalAddress.FieldIds);
            ids.AddRange(global::App.Items.HomeAddress.FieldIds);
            return ((long[])(ids.ToArray(typeof(long))));
        }
        
        public Manager2() : 
                base(global::App.Resources.StringTable.Bht(), global::App.Appointments.ToggleState.Off, global::App.Resources.StringTable.dEA())
        {
            // Six child forms are passed to A in this order: passport, bank details, SRO,
            // insurance, legal address, home address.
            this.A(new global::App.Rendering.PassportDataForm());
            this.A(new global::App.Rendering.BankDetails());
            this.A(new global::App.Rendering.SroMembership());
            this.A(new global::App.Items.InsuranceContract());
            this.A(new global::App.Items.LegalAddress());
            this.A(new global::App.Items.HomeAddress());
        }
    }
}
