using System;

namespace OBVEVO.Domain.Procedures
{
    /// <summary>
    /// Информация о требованиях о привлечении к субсидиарной ответственности
    /// </summary>
    public class SubsidiaryInfo
    {
        /// <summary>
        /// Номер по порядку
        /// </summary>
        /// <value>The Номер.</value>
        public int Номер { get; set; }

        /// <summary>
        /// Привлеченное лицо
        /// </summary>
        public string ПривлечённыеЛица { get; set; }

        /// <summary>
        /// Дата требования о привлечении к субсидиарной ответственности
        /// </summary>
        public DateTime? ДатаТребований { get; set; }

        /// <summary>
        /// Сумма требований в рублях.
        /// </summary>
        /// <value>The сумма требований. Measure in RUBs.</value>
        public decimal? СуммаТребований { get; set; }

        /// <summary>
        /// Результат рассмотрения заявления о привлечении к ответственности
        /// </summary>
        public string Результат { get; set; }

        /// <summary>
        /// Указывает характер зависимости сведений о требовании о привлечении к ответственности в случае если их 2 и более
        /// </summary>
        public Boolean НесколькоПривлекаемыхЛиц { get; set; }
    }
}
