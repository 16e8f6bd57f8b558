namespace GALRIRIX.KmImport
{
    /// <summary>
    /// Объекты классификации (мы их так называем)
    /// </summary>
    public enum typeKM
    {

        /// <summary>
        /// Default value; no item class returns it.
        /// </summary>
        None = 0,
        /// <summary>
        /// Основное средство
        /// </summary>
        OS = 1,
        /// <summary>
        /// Материал
        /// </summary>
        Material = 2,
        /// <summary>
        /// Денежное средство
        /// </summary>
        Money = 3,
        /// <summary>
        /// Дебиторская задолженность
        /// </summary>
        DebtorDepts = 4,
        /// <summary>
        /// Объект незавершенного строительства
        /// </summary>
        WorkInProcess = 5,
        /// <summary>
        /// НДС
        /// </summary>
        NDS = 6
    }

}
