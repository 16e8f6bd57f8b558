/*
 * Holds one outgoing mail item for the Russian Post registry. Each property simply reads and
 * writes its private field with no checks, and RussianPostExcelGeneration.FillData turns one
 * instance into one sheet row.
 */
namespace GARTARO.Data.CS.Documents.RussianPostExcel
{
    public class RussianPostMailInfo
    {
        /// <summary>
        /// Written unchanged into the ADDRESSLINE column.
        /// </summary>
        private string _RecepientAddress;
        /// <summary>
        /// Адрес получателя
        /// </summary>
        public string RecepientAddress
        {
            get { return _RecepientAddress; }
            set { _RecepientAddress = value; }
        }
        private string _Recepient;
        /// <summary>
        /// Получатель отправления
        /// </summary>
        public string Recepient
        {
            get { return _Recepient; }
            set { _Recepient = value; }
        }
        /// <summary>
        /// Formatted with two to four decimals, so 0.125 becomes "0.125" and 2 becomes "2.00".
        /// </summary>
        private decimal _Weight;
        /// <summary>
        /// Вес отправления
        /// </summary>
        public decimal Weight
        {
            get { return _Weight; }
            set { _Weight = value; }
        }
        /// <summary>
        /// Uses the same formatting as Weight, in the VALUE column.
        /// </summary>
        private decimal _DeclaredAmount;
        /// <summary>
        /// Объявленная ценность
        /// </summary>
        public decimal DeclaredAmount
        {
            get { return _DeclaredAmount; }
            set { _DeclaredAmount = value; }
        }
        private string _Comment;
        /// <summary>
        /// Комментарий
        /// </summary>
        public string Comment
        {
            get { return _Comment; }
            set { _Comment = value; }
        }
        /// <summary>
        /// Written as the enum's integer value in MAILTYPE.
        /// </summary>
        private RussianPostMailTypes _MailType;
        /// <summary>
        /// Тип отправления
        /// </summary>
        public RussianPostMailTypes MailType
        {
            get { return _MailType; }
            set { _MailType = value; }
        }
        /// <summary>
        /// False by default, which leaves MAILCATEGORY empty; true writes "0".
        /// </summary>
        private bool _IsSimpleCategory = false;

        
        /// <summary>
        /// Признак простого ПО
        /// </summary>
        public bool IsSimpleCategory
        {
            get { return _IsSimpleCategory; }
            set { _IsSimpleCategory = value; }
        }
        /// <summary>
        /// Stored as a string and copied as is into INDEXFROM.
        /// </summary>
        private string _ShippingPointIndex;
        /// <summary>
        /// Почтовый индекс отделения РПО, из которого идет отправка
        /// </summary>
        public string ShippingPointIndex
        {
            get { return _ShippingPointIndex; }
            set { _ShippingPointIndex = value; }
        }
        private string _EnvelopeType;
        /// <summary>
        /// Тип конверта
        /// </summary>
        public string EnvelopeType
        {
            get { return _EnvelopeType; }
            set { _EnvelopeType = value; }
        }
        /// <summary>
        /// The exporter accepts only WithoutNotice and the four notice kinds; any other value stops
        /// generation.
        /// </summary>
        private RussianPostNotificationTypes _NotificationType;
        /// <summary>
        /// Способ доставки уведомления
        /// </summary>
        public RussianPostNotificationTypes NotificationType
        {
            get { return _NotificationType; }
            set { _NotificationType = value; }
        }
        /// <summary>
        /// Must be Stamp, Franking, OnlinePaymentMark or Cashless, otherwise the exporter throws.
        /// </summary>
        private RussianPostPaymentMethods _PaymentMethod;
        /// <summary>
        /// Способ оплаты отправления
        /// </summary>
        public RussianPostPaymentMethods PaymentMethod
        {
            get { return _PaymentMethod; }
            set { _PaymentMethod = value; }
        }
        /// <summary>
        /// True writes "1" into NORETURN; false leaves the cell empty.
        /// </summary>
        private bool _IsNoReturn;
        /// <summary>
        /// Признак «Не возвращать» 
        /// </summary>
        public bool IsNoReturn
        {
            get { return _IsNoReturn; }
            set { _IsNoReturn = value; }
        }
    }
}
