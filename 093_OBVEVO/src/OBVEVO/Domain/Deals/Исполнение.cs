/*
 * Records one operation: date, sum, type, a direction flag, purpose, number, received and
 * transferred values, and a nested Дополнительные_поля object, all settable with no checks.
 */
namespace OBVEVO.Domain.Deals
{
    public class Исполнение
    {
        private string Дата_операции;
        private string Сумма_операции;
        private string Тип_операции;
        /// <summary>
        /// This is a bool, so it defaults to false and cannot express an unknown direction, unlike
        /// the string fields, which start as null.
        /// </summary>
        private bool Приходящие_операции;
        private string Назначение_операции;
        private string Номер_операции;
        /// <summary>
        /// Held by reference and null until assigned, so reading its members through
        /// Дополнительные_поля on a fresh object throws NullReferenceException. Two operations
        /// given the same instance share its values.
        /// </summary>
        private Дополнительные_поля Дополнительные_поля_операции;
        /// <summary>
        /// Получено and Передано are text, not amounts, so they are not summed or checked against
        /// Сумма.
        /// </summary>
        private string Получено_операции;
        private string Передано_операции;

        public string Дата
        {
            get { return this.Дата_операции; }
            set { this.Дата_операции = value; }
        }

        public string Сумма
        {
            get { return this.Сумма_операции; }
            set { this.Сумма_операции = value; }
        }

        public string Тип
        {
            get { return this.Тип_операции; }
            set { this.Тип_операции = value; }
        }

        public bool Приходящие
        {
            get { return this.Приходящие_операции; }
            set { this.Приходящие_операции = value; }
        }

        public string Назначение
        {
            get { return this.Назначение_операции; }
            set { this.Назначение_операции = value; }
        }

        public string Номер
        {
            get { return this.Номер_операции; }
            set { this.Номер_операции = value; }
        }

        public Дополнительные_поля Дополнительные_поля
        {
            get { return this.Дополнительные_поля_операции; }
            set { this.Дополнительные_поля_операции = value; }
        }

        public string Получено
        {
            get { return this.Получено_операции; }
            set { this.Получено_операции = value; }
        }

        public string Передано
        {
            get { return this.Передано_операции; }
            set { this.Передано_операции = value; }
        }
    }
}
