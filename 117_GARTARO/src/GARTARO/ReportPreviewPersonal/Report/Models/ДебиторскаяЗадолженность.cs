/*
 * Describes one receivable, keeping the debtor name, amount, share and recovered sum as text, so
 * nothing here parses them or checks totals. Court-session and claim details live in nested
 * Заседание_суда and Претензия objects that stay null until set.
 */
namespace GARTARO.ReportPreviewPersonal.Report.Models
{
    public class ДебиторскаяЗадолженность
    {

        private string дебиторField;

        private string суммаField;

        private string доляВОбщейЗадолженностиField;

        private string суммаОтВзысканияField;

        private string примечаниеField;

        /// <summary>
        /// Backs the ИНН property; the field name differs from the property name, so searching by
        /// the property name will not find it.
        /// </summary>
        private string иНННоField;

        private Заседание_суда заседаниеСудаField;

        private Претензия претензияField;
        
        public string Дебитор
        {
            get
            {
                return this.дебиторField;
            }
            set
            {
                this.дебиторField = value;
            }
        }

        public string Сумма
        {
            get
            {
                return this.суммаField;
            }
            set
            {
                this.суммаField = value;
            }
        }

        /// <summary>
        /// Stored as text like the amount; nothing here computes it from Сумма, so it can disagree
        /// with the stored amount.
        /// </summary>
        public string Доля_в_общей_задолженности
        {
            get
            {
                return this.доляВОбщейЗадолженностиField;
            }
            set
            {
                this.доляВОбщейЗадолженностиField = value;
            }
        }

        public string Сумма_от_взыскания
        {
            get
            {
                return this.суммаОтВзысканияField;
            }
            set
            {
                this.суммаОтВзысканияField = value;
            }
        }

        public string Примечание
        {
            get
            {
                return this.примечаниеField;
            }
            set
            {
                this.примечаниеField = value;
            }
        }

        public string ИНН
        {
            get
            {
                return this.иНННоField;
            }
            set
            {
                this.иНННоField = value;
            }
        }

        /// <summary>
        /// The property shares its type's name, which C# allows; inside this class the name
        /// resolves to the type or to the property depending on context.
        /// </summary>
        public Заседание_суда Заседание_суда
        {
            get
            {
                return this.заседаниеСудаField;
            }
            set
            {
                this.заседаниеСудаField = value;
            }
        }

        public Претензия Претензия
        {
            get
            {
                return this.претензияField;
            }
            set
            {
                this.претензияField = value;
            }
        }
    }
}
