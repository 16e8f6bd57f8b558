namespace App.Procedures
{
    /// <summary>
    /// Класс, используемый для хранения имени должника и типа его процедуры
    /// </summary>
    internal class DebtorProcedureItem
    {
        //--------------------------------------------------------------------------------------------

        /// <summary>
        /// Имя должника
        /// </summary>
        public string DebtorName { get; set; }

        /// <summary>
        /// Тип АУ/ФУ.
        /// </summary>
        public string ProcedureTypeName { get; set; }

        public override string ToString()
        {
            return (DebtorName + ", " + ProcedureTypeName).Trim(',', ' ');
        }

    }
}
