/*
 * Mutable data holder for one Объект_конкурсной_массы, holding two Guid identifiers plus a number
 * and a name as strings. The properties read and write private fields directly, and the fields are
 * hidden from the debugger.
 */
namespace OBVEVO.DataExchange.DataTransferForm.ContentSyncModel
{
    using System;
    using System.Diagnostics;

    public class Объект_конкурсной_массы
    {
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private Guid objectId;

        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private Guid debtId;

        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private string number;

        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private string name;

        public Guid ID_Объекта
        {
            get => this.objectId;
            set => this.objectId = value;
        }

        public Guid Идентификатор_Задолженности
        {
            get => this.debtId;
            set => this.debtId = value;
        }

        /// <summary>
        /// Kept as a string, so a number such as "01" keeps its leading zero.
        /// </summary>
        public string Номер
        {
            get => this.number;
            set => this.number = value;
        }

        public string Наименование
        {
            get => this.name;
            set => this.name = value;
        }
    }
}
