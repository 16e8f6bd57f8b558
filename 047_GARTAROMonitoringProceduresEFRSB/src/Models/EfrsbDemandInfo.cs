using OBVEVO.Domain.Converters.JsonConverters;
using Newtonsoft.Json;
using System;

namespace GARTARO.MonitoringProcedures.EFRSB.IntroductionOfTheProcedure.Models
{
    /// <summary>
    /// Модель описывает запрос на публикацию ЕФРСБ
    /// </summary>
    public class EfrsbDemandInfo
    {
        /// <summary>
        /// Идентификатор модели
        /// </summary>
        public Guid Id { get; set; }
        
        /// <summary>
        /// Номер сообщения, присвоенный ЕФРСБ
        /// </summary>
        public string MessageNumber { get; set; }
        
        /// <summary>
        /// Дата публикации сообщения в ЕФРСБ
        /// </summary>
        [JsonConverter(typeof(DateConverter))]
        public DateTime? MessageDate { get; set; }
        
        /// <summary>
        /// Уникальный идентификатор сообщения ЕФРСБ
        /// </summary>
        public Guid? MessageGuidText { get; set; }
    }
}
