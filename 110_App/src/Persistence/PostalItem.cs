/*
 * Holds the fields of one postal item for export. ExcelReportExporter.FillTable turns each
 * instance into one worksheet row.
 */
using App.Data5;

namespace Persistence
{
    public class PostalItem
    {
        /// <summary>
        /// Фамилия, имя, отчество/наименование
        /// </summary>
        public string Recipient { get { return recipient; } set { recipient = value; } }
        private string recipient;

        public string Address { get { return address; } set { address = value; } }
        private string address;

        /// <summary>
        /// Масса
        /// </summary>
        public decimal Mass { get { return mass; } set { mass = value; } }
        private decimal mass;

        /// <summary>
        /// Exported alongside Mass with the same StringTable.Czi() format in the invariant culture.
        /// </summary>
        public decimal Value { get { return itemValue; } set { itemValue = value; } }
        private decimal itemValue;

        public string IndexFrom { get { return indexFrom; } set { indexFrom = value; } }
        private string indexFrom;

        /// <summary>
        /// Тип почтового отправления
        /// </summary>
        public Row2 MailType { get { return mailType; } set { mailType = value; } }
        /// <summary>
        /// Exported as its numeric value, not its name.
        /// </summary>
        private Row2 mailType;

        /// <summary>
        /// Exported as a fixed StringTable text when true and StringTable.ao() when false.
        /// </summary>
        public bool IsRegistered { get { return isRegistered; } set { isRegistered = value; } }
        private bool isRegistered;

        public string EnvelopeType { get { return envelopeType; } set { envelopeType = value; } }
        private string envelopeType;

        public string NotificationText { get { return notificationText; } set { notificationText = value; } }
        private string notificationText;

        /// <summary>
        /// Exported through GetPaymentMethodText. A value outside its five cases makes the export
        /// throw.
        /// </summary>
        public ExcelStatus MailCategory { get { return mailCategory; } set { mailCategory = value; } }
        private ExcelStatus mailCategory;

        /// <summary>
        /// Exported through GetCategoryText, which maps four values and throws for any other.
        /// </summary>
        public Column2 NotificationType { get { return notificationType; } set { notificationType = value; } }
        private Column2 notificationType;

        /// <summary>
        /// Exported as StringTable.aGo() when true and StringTable.ao() otherwise.
        /// </summary>
        public bool NoReturn { get { return noReturn; } set { noReturn = value; } }
        private bool noReturn;
    }
}
