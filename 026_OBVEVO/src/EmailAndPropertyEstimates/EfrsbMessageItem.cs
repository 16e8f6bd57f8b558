using System;
using GARTARO.Domain;
using Interop.Elrolor.Model;

namespace EmailAndPropertyEstimates
{
    /// <summary>
    /// Pairs an EFRSB event description with the matching message details; both start as empty
    /// objects, never null.
    /// </summary>
    class EfrsbExchange
    {
        /// <summary>
        /// Сведения о событии ЕФРСБ
        /// </summary>
        public MeetingEstimates.DemandInfo EfrsbDemand { get; set; } = new MeetingEstimates.DemandInfo();
        /// <summary>
        /// Сведения о сообщении Ёфир
        /// </summary>
        public EfrsbMessage ElrolorMessages { get; set; } = new EfrsbMessage();
    }

    public class EfrsbMessage
    {
        /// <summary>
        /// Raw type name as received; GetMessageType parses it without regard to case.
        /// </summary>
        public string MessageTypeString { get; set; }

        /// <summary>
        /// Тип сообщения, к которому относится сообщение
        /// </summary>
        public MessageType GetMessageType
        {
            get
            {
                MessageType type;
                // A null, empty or unknown string fails to parse rather than throwing.
                if (Enum.TryParse(MessageTypeString, true, out type))
                    return type;
                // -1 is the marker for an unrecognised type, so callers must compare against it
                // instead of assuming a defined enum member.
                return (MessageType)(-1);
            }
        }
        /// <summary>
        /// Тип судебного акта в деле о банкротстве
        /// </summary>
        public ArbitralDecreeType EfrsbArbitralDecreeType { get; set; }
        /// <summary>
        /// Номер объявления (зарегистрированного в ЕФРСБ)
        /// </summary>
        public string EfrsbMessageNumber { get; set; }
        /// <summary>
        /// Дата объявления
        /// </summary>
        public DateTime? EfrsbMessageDate { get; set; }
        /// <summary>
        /// Внутреннй идентификатор ПО Ёфир
        /// </summary>
        public Guid? EfrsbMessageGuid { get; set; }
    }

}

namespace MeetingEstimates
{
    /// <summary>
    /// Describes one EFRSB event with its deadline; Id and ManagerProcedureId default to Guid.Empty
    /// until they are set.
    /// </summary>
    class DemandInfo
    {
        /// <summary>
        /// Идентификатор элемента
        /// </summary>
        public Guid Id { get; set; }
        /// <summary>
        /// Идентификатор ЭПДП
        /// </summary>
        public Guid ManagerProcedureId { get; set; }
        /// <summary>
        /// Идентификатор объявления
        /// </summary>
        public Guid? ItemId { get; set; }
        /// <summary>
        /// Тип сообщения ЕФРСБ
        /// </summary>
        public MessageType MessageType { get; set; }
        /// <summary>
        /// Дата наступления события
        /// </summary>
        public DateTime DateNeedOccurrence { get; set; }
        /// <summary>
        /// Срок окончания события
        /// </summary>
        public DateTime DateEstimated { get; set; }
    }
}
