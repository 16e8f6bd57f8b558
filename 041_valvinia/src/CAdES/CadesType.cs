namespace CAdES
{
    /// <summary>
    /// Тип CAdES подписи
    /// </summary>
    public enum CadesType
    {
        /// <summary>
        /// CAdES-BES (Base Electronic Signature)
        /// </summary>
        CadesBes = 0,

        /// <summary>
        /// CAdES-T (Time-stamped)
        /// </summary>
        CadesT = 1,

        /// <summary>
        /// CAdES-XLT1 (Extended Long Term)
        /// </summary>
        CadesXlt1 = 2
    }
}
