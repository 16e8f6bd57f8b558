using System.Runtime.Serialization;

namespace GARTARO.License.GARTAROModels
{
    [DataContract]
    class license_unpacked
    {
        /// <summary>
        /// Выпуск
        /// </summary>
        [DataMember]
        public string edition { get; set; }

        /// <summary>
        /// Версия
        /// </summary>
        [DataMember]
        public string version { get; set; }

        /// <summary>
        /// E-mail клиента
        /// </summary>
        [DataMember]
        public string email { get; set; }

        /// <summary>
        /// Телефон клиента
        /// </summary>
        [DataMember]
        public string phone { get; set; }

        /// <summary>
        /// Мак адрес станции
        /// </summary>
        [DataMember]
        public string mac { get; set; }

        /// <summary>
        /// Имя станции
        /// </summary>
        [DataMember]
        public string pcname { get; set; }

        /// <summary>
        /// Количество рабочих мест
        /// </summary>
        [DataMember]
        public int work_place_count { get; set; }                
        
        /// <summary>
        /// Максимальное количество пользователей
        /// </summary>
        [DataMember]
        public int manager_count { get; set; }

        /// <summary>
        /// Максимальное число должников
        /// </summary>
        [DataMember]
        public int debtors_count { get; set; }        

        /// <summary>
        /// Флаг, определяющйи блокирована лицензия или нет
        /// </summary>
        [DataMember]
        public string blocked { get; set; }

        /// <summary>
        /// Окончание оказания тех поддержки в клубной карте
        /// </summary>
        [DataMember]
        public string tech_support { get; set; }

        /// <summary>
        /// Дата начала тестового периода Enterprise
        /// </summary>
        [DataMember]
        public string trial_date_start { get; set; }

        /// <summary>
        /// Кол-во одновременноактивных пользователей в Enterprise
        /// </summary>
        [DataMember]
        public int active_manager_count { get; set; }

        /// <summary>
        /// Идентификатор процессора
        /// </summary>
        [DataMember]
        public string processor_id { get; set; }

        /// <summary>
        /// Доступное кол-во терминалов
        /// </summary>
        [DataMember]
        public int terminal_count { get; set; }

        [DataMember]
        public string unique_drive_id { get; set; }

        [DataMember]
        public bool use_unique_drive_id { get; set; }

        [DataMember]
        public bool trial_manager { get; set; }

        /// <summary>
        /// Номер лицензии
        /// </summary>
        [DataMember]
        public string license_id { get; set; }

        /// <summary>
        /// Дата окончания действия Mimelio 
        /// </summary>
        [DataMember]
        public string mimelio_date_end { get; set; }

        /// <summary>
        /// Дата окончания действия GARTARO 
        /// </summary>
        [DataMember]
        public string subscription_date_end { get; set; }
    }
}
