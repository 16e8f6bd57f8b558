/*
 * Translates module mark types into DocumentCode values and publishes them. The constructor fills
 * a fixed map of six mark types, and Mark sends the matching code through the IMessageSender with
 * a null payload.
 */
using System.Collections.Generic;
using valvinia.mod.welrinix.bind_ama;
using App.Calendar2;

namespace Efrsb.Messages
{
    /// <summary>
    /// Публикатор функциональных действий модуля в АМА.
    /// </summary>
    public class FunctionMarker : IFunctionMarker
    {
        /// <summary>
        /// Публикатор событий.
        /// </summary>
        private IMessageSender Публикатор;

        /// <summary>
        /// Built once in the constructor and never changed afterwards; keys are unique, so each
        /// mark type publishes at most one code.
        /// </summary>
        private Dictionary<valvinia.mod.welrinix.bind_ama.MarkType, DocumentCode> messageCodes;

        /// <summary>
        /// Конструктор.
        /// </summary>
        /// <param name="публикатор">Публикатор событий.</param>
        public FunctionMarker(IMessageSender публикатор)
        {
            this.Публикатор = публикатор;
            messageCodes = new Dictionary<valvinia.mod.welrinix.bind_ama.MarkType, DocumentCode>
            {
                {valvinia.mod.welrinix.bind_ama.MarkType.ВходящийДокументСоздан, DocumentCode.IncomingDocumentCreated},
                {valvinia.mod.welrinix.bind_ama.MarkType.ВходящийЗемельныйУчастокСоздан, DocumentCode.IncomingLandPlotCreated},
                {valvinia.mod.welrinix.bind_ama.MarkType.ВходящиеПаспортныеДанныеСоздан, DocumentCode.IncomingPassportDataCreated},
                {valvinia.mod.welrinix.bind_ama.MarkType.ВходящееФизЛицоСоздано, DocumentCode.IncomingPersonCreated},
                {valvinia.mod.welrinix.bind_ama.MarkType.ИсходящийДокументСоздан, DocumentCode.OutgoingDocumentCreated},
                {valvinia.mod.welrinix.bind_ama.MarkType.ИсходящееФизЛицоСоздано, DocumentCode.OutgoingPersonCreated},
            };
        }

        public void Mark(valvinia.mod.welrinix.bind_ama.MarkType markType)
        {
            // Mark types absent from the map are ignored silently, so a new MarkType sends nothing
            // until an entry is added here.
            if (messageCodes.TryGetValue(markType, out var msgType))
            {
                Публикатор.SendMessage(msgType, null);
            }
        }
    }
}
