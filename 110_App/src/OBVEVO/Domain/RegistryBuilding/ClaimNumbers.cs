namespace OBVEVO.Domain.RegistryBuilding {

    /// <summary>
    /// Структура, описывающая данные о требовании
    /// </summary>
    public class ClaimNumbers {

        /// <summary>
        /// Номер требования
        /// </summary>
        public long Number { get; set; }

        /// <summary>
        /// Номер строки в реестре
        /// </summary>
        public long NumberLine { get; set; }
    }
}
