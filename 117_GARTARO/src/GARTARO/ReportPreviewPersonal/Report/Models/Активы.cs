/*
 * Collects the objects of an asset section as a list of Группа_объектов_КМ, each holding its own
 * categories and value. A single СведенияОСтоимости in Стоимость_активов covers the whole section.
 */
using System.Collections.Generic;

namespace GARTARO.ReportPreviewPersonal.Report.Models
{
    public class Активы
    {
        private string наименованиеField;

        /// <summary>
        /// Starts as null, not an empty list, so code iterating the groups has to handle null.
        /// </summary>
        private System.Collections.Generic.List<Группа_объектов_КМ> группы_объектовField;

        private СведенияОСтоимости стоимость_активовField;


        public string Наименование
        {
            get
            {
                return this.наименованиеField;
            }
            set
            {
                this.наименованиеField = value;
            }
        }

        public System.Collections.Generic.List<Группа_объектов_КМ> Группы_объектов
        {
            get
            {
                return this.группы_объектовField;
            }
            set
            {
                this.группы_объектовField = value;
            }
        }

        public СведенияОСтоимости Стоимость_активов
        {
            get
            {
                return this.стоимость_активовField;
            }
            set
            {
                this.стоимость_активовField = value;
            }
        }
    }
}
