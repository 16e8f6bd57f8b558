using valvinia.db;
using valvinia.mod.welrinix.bind_ama;
using App.Calendar2;

namespace Efrsb.Messages
{
    /// <summary>
    /// Модуль для процедур на стороне АМА.
    /// </summary>
    public class ReskModule : valvinia.mod.welrinix.Module
    {
        /// <summary>
        /// Конструктор.
        /// </summary>
        /// <param name="tag">Метка модуля.</param>
        /// <param name="публикатор">Публикатор, которому отправляются события модуля.</param>
        public ReskModule(string tag, IMessageSender публикатор)
            : base(tag,
                   new DocumentGenerator(),
                   new AddressProvider(),
                   new FunctionMarker(публикатор))
        {
        }
    }
}
