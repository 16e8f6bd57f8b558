using valvinia.mod.welrinix.bind_ama;
using AmaCore;

namespace Efrsb.Messages
{
    /// <summary>
    /// Провайдер адресов из процедуры.
    /// </summary>
    public class AddressProvider : IAddressProvider
    {
        /// <summary>
        /// Собрать адрес из его частей.
        /// </summary>
        /// <param name="НаселенныйПункт">Населенный пункт.</param>
        /// <param name="Улица">Улица.</param>
        /// <param name="Дом">Номер дома.</param>
        /// <param name="Квартира">Квартира.</param>
        /// <returns>Собранный адрес.</returns>
        public string BuildAddress(string НаселенныйПункт, string Улица, string Дом, string Квартира)
        {
            // Parts are joined in a fixed order from settlement down to flat; how empty parts are
            // skipped or separated is decided by the standard join mode.
            return TextUtils.JoinParts(НаселенныйПункт, Улица, Дом, Квартира, TextUtils.JoinMode.Standard);
        }
    }
}
