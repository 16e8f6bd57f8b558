/*
 * Carries the dates of a court case as strings, so no format is enforced and comparing or sorting
 * them needs parsing elsewhere. Each backing field pairs with exactly one property. The extension
 * history is an array of Продление that sits beside the single Продлена_до value.
 */
namespace GARTARO.ReportPreviewPersonal.Report.Models
{
    public class ДатыСудебногоДела
    {

        private string принятоЗаявлениеField;

        private string введенаПроцедураField;

        private string резолютивнаяЧастьField;

        /// <summary>
        /// Separate from Резолютивная_часть: the two values are stored independently and nothing
        /// here keeps them in step.
        /// </summary>
        private string резолютивнаяЧастьАУField;

        private string назначенАУField;

        private string конецField;

        /// <summary>
        /// Holds one string only; nothing here derives it from the entries of
        /// История_продлений_процедуры, so the two can disagree.
        /// </summary>
        private string продленаДоField;

        /// <summary>
        /// Null when never set, which differs from an empty array; code listing extensions has to
        /// handle both.
        /// </summary>
        private Продление[] историяПродленийПроцедурыField;

        public string Принято_заявление
        {
            get
            {
                return this.принятоЗаявлениеField;
            }
            set
            {
                this.принятоЗаявлениеField = value;
            }
        }

        public string Введена_процедура
        {
            get
            {
                return this.введенаПроцедураField;
            }
            set
            {
                this.введенаПроцедураField = value;
            }
        }

        public string Резолютивная_часть
        {
            get
            {
                return this.резолютивнаяЧастьField;
            }
            set
            {
                this.резолютивнаяЧастьField = value;
            }
        }

        public string Резолютивная_часть_ау
        {
            get
            {
                return this.резолютивнаяЧастьАУField;
            }
            set
            {
                this.резолютивнаяЧастьАУField = value;
            }
        }

        public string Назначен_АУ
        {
            get
            {
                return this.назначенАУField;
            }
            set
            {
                this.назначенАУField = value;
            }
        }

        /// <summary>
        /// Конец and Продлена_до are separate values; nothing here chooses between them.
        /// </summary>
        public string Конец
        {
            get
            {
                return this.конецField;
            }
            set
            {
                this.конецField = value;
            }
        }

        public string Продлена_до
        {
            get
            {
                return this.продленаДоField;
            }
            set
            {
                this.продленаДоField = value;
            }
        }

        public Продление[] История_продлений_процедуры
        {
            get
            {
                return this.историяПродленийПроцедурыField;
            }
            set
            {
                this.историяПродленийПроцедурыField = value;
            }
        }
    }
}
