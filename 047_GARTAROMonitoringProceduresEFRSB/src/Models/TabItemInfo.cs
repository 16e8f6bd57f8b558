using GARTARO.MonitoringProcedures.Seed;

namespace GARTARO.MonitoringProcedures.EFRSB.IntroductionOfTheProcedure.Models
{
    /// <summary>
    /// Модель вкладки Публикации
    /// </summary>
    public class TabItemInfo
    {
        /// <summary>
        /// Информация о процедуре
        /// </summary>
        public ManagerProcedureInfo ManagerProcedure { get; set; } = new ManagerProcedureInfo();
        
        /// <summary>
        /// Информация об управляющем
        /// </summary>
        public Fio Manager { get; set; } = new Fio();

        /// <summary>
        /// Сообщение ЕФРСБ о введении процедуры
        /// </summary>
        public EfrsbDemandInfo PublicationDemand { get; set; } = new EfrsbDemandInfo();
    }
}
