using System;

namespace OBVEVO.Domain.Efrsb
{
    /// <summary>
    /// Сведения о собрании кредиторов
    /// </summary>
    public class MeetingInfo
    {
        /// <summary>
        /// Место проведения собрания (место нахождения)
        /// </summary>
        private string _meetingSite;
        /// <summary>
        /// Backing field for MeetingDate. The property adds no logic, so a meeting whose date was
        /// never set reads as DateTime.MinValue.
        /// </summary>
        private DateTime _meetingDateTime;

        /// <summary>
        /// Является ли собрание заочным
        /// </summary>
        public bool IsAbsentForm { get; set; }

        /// <summary>
        /// Место проведения собрания
        /// </summary>
        public string MeetingSite 
        { 
            get => _meetingSite; 
            set => _meetingSite = value; 
        }

        /// <summary>
        /// Дата проведения собрания
        /// </summary>
        public DateTime MeetingDate 
        { 
            get => _meetingDateTime; 
            set => _meetingDateTime = value; 
        }

        /// <summary>
        /// Номер сообщения ЕФРСБ
        /// </summary>
        public string MessageNumber { get; set; }

        /// <summary>
        /// Cсылки на веб-интерфейсы государственных информационных системах в сети «Интернет»
        /// </summary>
        public string EfrsbUrl { get; set; }

        public MeetingType Type { get; set; }
        /// <summary>
        /// This is when the register message was published. It is kept apart from MeetingDate,
        /// which is when the meeting itself takes place.
        /// </summary>
        public DateTime EfrsbPublishDate { get; set; }
    }
}
