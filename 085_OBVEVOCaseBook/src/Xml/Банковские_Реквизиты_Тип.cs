/*
 * XML-serialization shapes for bank details: an account number plus a nested bank with name,
 * correspondent account and BIC. The ShouldSerializeX methods follow the XmlSerializer convention,
 * so a null or empty value omits its element instead of writing it empty.
 */
using System.Xml.Serialization;

namespace OBVEVO.CaseBook.Xml
{    
    public class Банковские_Реквизиты_Тип
    {
        [XmlElement]
        public Банк Банк { get; set; }
        [XmlElement("Номер_счёта")]
        public string AccountNumber { get; set; }
        public bool ShouldSerializeAccountNumber() { return !string.IsNullOrEmpty(AccountNumber); }
    }

    public class Банк
    {
        [XmlElement]
        public string Наименование { get; set; }
        [XmlElement("Кор.счёт")]
        public string KorAccountNumber { get; set; }
        [XmlElement("БИК")]
        public string Bik { get; set; }
        public bool ShouldSerializeBik() { return !string.IsNullOrEmpty(Bik); }
        public bool ShouldSerializeKorAccountNumber() { return !string.IsNullOrEmpty(KorAccountNumber); }
    }
}
