namespace Dialogs
{
    using System.Runtime.Serialization;

    /// <summary>
    /// Получатель письма.
    /// </summary>
    [DataContract]
    public class DebtorRecord
    {
        /// <summary>
        /// Идентификатор получателя писем.
        /// </summary>
        private int id;

        /// <summary>
        /// Уникальный идентификатор получателя писем в СДПУ.
        /// </summary>
        private System.Guid debtorId;

        /// <summary>
        /// Идентификатор владельца записи.
        /// </summary>
        private System.Guid ownerId;

        /// <summary>
        /// Тип получателя (Должник, Конкурсный управляющий, Внешний управляющий, Организация-работодатель, Орган по контролю за проведением процедуры).
        /// </summary>
        private string type;

        /// <summary>
        /// Полное наименование получателя писем в СДПУ.
        /// </summary>
        private string title;

        /// <summary>
        /// Полный почтовый адрес получателя писем.
        /// </summary>
        private string address;

        /// <summary>
        /// Количество отправок.
        /// </summary>
        private int sendCount;

        /// <summary>
        /// UID пользователя, проводившего добавление карточки должника.
        /// </summary>
        private string uid;

        /// <summary>
        /// Флаг наличия прав у текущего пользователя на отправку писем должнику в СДПУ с МЭДО.
        /// </summary>
        private bool sendAllowed;

        /// <summary>
        /// ИНН должника.
        /// </summary>
        private string inn;

        /// <summary>
        /// Получить идентификатор получателя писем.
        /// </summary>
        /// <returns>Идентификатор получателя писем.</returns>
        public int GetId()
        {
            return this.id;
        }

        /// <summary>
        /// Задать идентификатор получателя писем.
        /// </summary>
        /// <param name="value">Идентификатор получателя писем.</param>
        public void SetId(int value)
        {
            this.id = value;
        }

        /// <summary>
        /// Получить или задать уникальный идентификатор получателя писем в СДПУ.
        /// </summary>
        [DataMember(Name = "debtor_id")]
        public System.Guid DebtorId
        {
            get
            {
                return this.debtorId;
            }

            set
            {
                this.debtorId = value;
            }
        }

        /// <summary>
        /// Получить идентификатор владельца записи.
        /// </summary>
        /// <returns>Идентификатор владельца записи.</returns>
        public System.Guid GetOwnerId()
        {
            return this.ownerId;
        }

        /// <summary>
        /// Задать идентификатор владельца записи.
        /// </summary>
        /// <param name="value">Идентификатор владельца записи.</param>
        public void SetOwnerId(System.Guid value)
        {
            this.ownerId = value;
        }

        /// <summary>
        /// Получить или задать тип получателя (Должник, Конкурсный управляющий, Внешний управляющий,
        /// Организация-работодатель, Орган по контролю за проведением процедуры).
        /// </summary>
        [DataMember(Name = "type")]
        public string Type
        {
            get
            {
                return this.type;
            }

            set
            {
                this.type = value;
            }
        }

        /// <summary>
        /// Получить или задать полное наименование получателя писем в СДПУ.
        /// </summary>
        [DataMember(Name = "title")]
        public string Title
        {
            get
            {
                return this.title;
            }

            set
            {
                this.title = value;
            }
        }

        /// <summary>
        /// Получить или задать полный почтовый адрес получателя писем.
        /// </summary>
        [DataMember(Name = "address")]
        public string Address
        {
            get
            {
                return this.address;
            }

            set
            {
                this.address = value;
            }
        }

        /// <summary>
        /// Получить количество отправок.
        /// </summary>
        /// <returns>Количество отправок.</returns>
        public int GetSendCount()
        {
            return this.sendCount;
        }

        /// <summary>
        /// Задать количество отправок.
        /// </summary>
        /// <param name="value">Количество отправок.</param>
        public void SetSendCount(int value)
        {
            this.sendCount = value;
        }

        /// <summary>
        /// Получить или задать UID пользователя, проводившего добавление карточки должника.
        /// </summary>
        [DataMember(Name = "uid")]
        public string Uid
        {
            get
            {
                return this.uid;
            }

            set
            {
                this.uid = value;
            }
        }

        /// <summary>
        /// Получить или задать флаг наличия прав у текущего пользователя на отправку писем должнику в СДПУ с МЭДО.
        /// </summary>
        [DataMember(Name = "sendAllowed")]
        public bool SendAllowed
        {
            get
            {
                return this.sendAllowed;
            }

            set
            {
                this.sendAllowed = value;
            }
        }

        /// <summary>
        /// Получить или задать ИНН должника.
        /// </summary>
        [DataMember(Name = "inn")]
        public string Inn
        {
            get
            {
                return this.inn;
            }

            set
            {
                this.inn = value;
            }
        }
    }
}
