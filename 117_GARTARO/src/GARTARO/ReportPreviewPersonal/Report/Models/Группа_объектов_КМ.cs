/*
 * Forms the middle level of an asset tree: Активы holds a list of these groups. Each group holds a
 * list of Категория_объектов_КМ, its own СведенияОСтоимости total and a position number.
 */
using System.Collections.Generic;

namespace GARTARO.ReportPreviewPersonal.Report.Models
{
    public class Группа_объектов_КМ
    {

        private string наименованиеField;

        /// <summary>
        /// Null until assigned rather than empty, so callers iterating the categories need a null
        /// check.
        /// </summary>
        private System.Collections.Generic.List<Категория_объектов_КМ> категории_объектовField;

        private СведенияОСтоимости стоимость_в_группе_КМField;

        /// <summary>
        /// An int, so a group whose number is never set reads as 0 rather than as missing.
        /// </summary>
        private int номер_в_отчетеField;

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

        public System.Collections.Generic.List<Категория_объектов_КМ> Категории_объектов
        {
            get
            {
                return this.категории_объектовField;
            }
            set
            {
                this.категории_объектовField = value;
            }
        }

        public СведенияОСтоимости Стоимость_в_группе_КМ
        {
            get
            {
                return this.стоимость_в_группе_КМField;
            }
            set
            {
                this.стоимость_в_группе_КМField = value;
            }
        }

        public int Номер_в_отчете
        {
            get
            {
                return this.номер_в_отчетеField;
            }
            set
            {
                this.номер_в_отчетеField = value;
            }
        }
    }
}
