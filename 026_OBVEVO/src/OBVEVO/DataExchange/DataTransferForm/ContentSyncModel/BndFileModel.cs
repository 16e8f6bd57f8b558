/*
 * Mutable data holder that groups a procedure id, a procedure type and a linked file size with
 * references to Должник, АУ, Объект_конкурсной_массы and Подготовлено_оператором objects. Every
 * property reads and writes its own private field with no checks, so nested references stay null
 * and numbers stay 0 until they are set. The fields are hidden from the debugger, so each value
 * appears once, under its property name.
 */
namespace OBVEVO.DataExchange.DataTransferForm.ContentSyncModel
{
    using System.Diagnostics;

    public class BndFileModel
    {
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private int procedureId;

        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private string procedureType;

        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private long linkedFileSize;

        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private Должник debtor;

        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private АУ manager;

        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private Объект_конкурсной_массы estateObject;

        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private Подготовлено_оператором operatorData;

        public int id_MProcedure
        {
            get => this.procedureId;
            set => this.procedureId = value;
        }

        public string Тип_процедуры
        {
            get => this.procedureType;
            set => this.procedureType = value;
        }

        public long Размер_связанного_файла
        {
            get => this.linkedFileSize;
            set => this.linkedFileSize = value;
        }

        public Должник Должник
        {
            get => this.debtor;
            set => this.debtor = value;
        }

        /// <summary>
        /// The type is written with its full namespace and resolves to the АУ class of this same
        /// namespace.
        /// </summary>
        public OBVEVO.DataExchange.DataTransferForm.ContentSyncModel.АУ АУ
        {
            get => this.manager;
            set => this.manager = value;
        }

        public Объект_конкурсной_массы Объект_конкурсной_массы
        {
            get => this.estateObject;
            set => this.estateObject = value;
        }

        public Подготовлено_оператором Подготовлено_оператором
        {
            get => this.operatorData;
            set => this.operatorData = value;
        }
    }
}
