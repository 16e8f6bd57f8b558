/*
 * Code/description pair for pledge security.
 */
using GARTARO.AutomationEFRSB.Models.MessageData.CodeDescriptions;
using System.Xml.Serialization;

namespace GARTARO.AutomationEFRSB.Models.MessageData.Demands
{
    public class CreditorsDemandRegistered_PledgeSecurity : CodeDescription
    {
        #region свойства

        /// <summary>
        /// Возвращает значение кода для справочника залогового обеспечения.
        /// </summary>
        [XmlIgnore]
        public CreditorsDemandRegistered_PledgeSecurities CodeValue
        {
            get
            {
                return GetCodeValue<CreditorsDemandRegistered_PledgeSecurities>();
            }
        }

        #endregion свойства
    }
}
