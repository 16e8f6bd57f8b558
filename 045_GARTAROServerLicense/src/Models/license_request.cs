using System.Runtime.Serialization;
using System.Runtime.Serialization.Json;
using Newtonsoft.Json;
using log4net;
using OBVEVO.Common;
using System.Collections.Generic;
using GARTARO.ServerLicense.Ralt;
using static log4net.Appender.RollingFileAppender;
using System.Management;

namespace GARTARO.ServerLicense.Models
{
    /// <summary>
    /// DTO запроса на контингент при регистрации/снятии регистрации лицензии на сервере.
    /// </summary>
    [DataContract]
    public class license_request
    {
        /// <summary>
        /// Request data sent when a licence on the server is registered or deregistered. Only
        /// [DataMember] members are written.
        /// </summary>
        public void BlockObfuscator() { }

        /// <summary>
        /// Gets or sets contract num
        /// </summary>
        [DataMember]
        public string contract_number { get; set; } // номер договора

        /// <summary>
        /// Gets or sets name of pc
        /// </summary>
        [DataMember]
        public string pcname { get; set; } // Имя компьютера

        /// <summary>
        /// Gets or sets mac address of pc
        /// </summary>
        [DataMember]
        public string mac_adress { get; set; } // Мак-адрес компьютера

        /// <summary>
        /// Gets or sets all mac addresses of pc
        /// </summary>
        [DataMember]
        public string all_mac_addreses { get; set; }

        /// <summary>
        /// Gets or sets processor id of pc
        /// </summary>
        [DataMember]
        public string processor_id { get; set; }

        /// <summary>
        /// Gets or sets machine info
        /// </summary>
        [DataMember]
        public string machine_info { get; set; }//всё остальное
        
        /// <summary>
        /// Gets or sets ama version
        /// </summary>
        [DataMember]
        public string ama_version { get; set; } // Версия АМА

        /// <summary>
        /// Gets or sets ama edition
        /// </summary>
        [DataMember]
        public string ama_edition { get; set; } // Редакция АМА

        /// <summary>
        /// Gets or sets managers
        /// </summary>
        [DataMember]
        public List<managers> procedures { get; set; }

        /// <summary>
        /// Gets or sets email
        /// </summary>
        [DataMember]
        public string email { get; set; }

        /// <summary>
        /// Gets or sets phone
        /// </summary>
        [DataMember]
        public string phone { get; set; }

        /// <summary>
        /// Gets or sets code
        /// </summary>
        [DataMember]
        public string code { get; set; }

        /// <summary>
        /// Gets or sets current state
        /// </summary>
        [DataMember]
        public string current_state_register { get; set; }

        /// <summary>
        /// Gets or sets sender
        /// </summary>
        [DataMember]
        public string sender { get; set; }

        /// <summary>
        /// Gets or sets diagnostic info
        /// </summary>
        [DataMember]
        public string diagnostic_info { get; set; }

        /// <summary>
        /// Gets or sets unique drive id
        /// </summary>
        [DataMember]
        public string unique_drive_id { get; set; }

        /// <summary>
        /// Gets or sets database id
        /// </summary>
        [DataMember]
        public string database_id { get; set; }

        /// <summary>
        /// Gets or sets is used postgres
        /// </summary>
        [DataMember]
        public bool isPostgres { get; set; }
    }
}
