/*
 * Code/description pair for the demand's queue.
 */
using GARTARO.AutomationEFRSB.Models.MessageData.CodeDescriptions;
using System.Xml.Serialization;

namespace GARTARO.AutomationEFRSB.Models.MessageData.Demands
{
    public class CreditorsDemandRegistered_Queue : CodeDescription
    {
        #region свойства

        /// <summary>
        /// Возвращает значение кода для справочника очередности.
        /// </summary>
        [XmlIgnore]
        public CreditorsDemandRegistered_Queues CodeValue
        {
            get
            {
                return GetCodeValue<CreditorsDemandRegistered_Queues>();
            }
        }

        #endregion свойства
    }
}
