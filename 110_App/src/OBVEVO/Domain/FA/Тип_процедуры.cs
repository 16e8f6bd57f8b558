namespace OBVEVO.Domain.FA
{
    /// <summary>
    /// The implicit values run from Неопределено 0 to ВУ 5. Н is 1 while ProcedureType gives
    /// Наблюдение 5, so a value cannot be cast between the two enums.
    /// </summary>
    public enum Тип_процедуры
    {        
        Неопределено,

        /// <summary>
        /// Наблюдение
        /// </summary>
        Н,

        /// <summary>
        /// Конкурсное производство
        /// </summary>
        КП,

        /// <summary>
        /// Реструктуризация долгов                        
        /// </summary>
        РД,

        /// <summary>
        /// Реализация имущества        
        /// </summary>
        РИ,

        /// <summary>
        /// Внешнее управление
        /// </summary>
        ВУ
    }

}
