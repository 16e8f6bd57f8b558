using Newtonsoft.Json;

namespace OBVEVO.Domain.PacketRequest {
	/// <summary>
	/// Параметры шапки запроса
	/// </summary>
    public class PreambleParams{

        /// <summary>
        /// Информация о должнике
        /// </summary>
        [JsonProperty("debtor")]
        public DebtorInfo Debtor {
            get { return debtor; }
            set { debtor = value; }
        }


        /// <summary>
        /// Информация об арбитражном управляющем
        /// </summary>
        [JsonProperty("manager")]
        public ManagerInfo Manager {
            get { return manager; }
            set { manager = value; }
        }


        /// <summary>
        /// Информация о процедуре банкротства и другей данных
        /// </summary>
        [JsonProperty("managerProcedure")]
        public ManagerProcedureInfo ManagerProcedure {
            get { return managerProcedure; }
            set { managerProcedure = value; }
        }


        /// <summary>
        /// Дата генерации запроса- если пусто - генерим на сервере текущую дату на операционном сервере
        /// </summary>
        [JsonProperty("nowDate")]
        public string NowDate {
            get { return nowDate; }
            set { nowDate = value; }
        }

		
		/// <summary>
		/// Не печатать шапку (печатать чистый блок)
		/// </summary>
        [JsonProperty("isEmptyHeader")]
        public bool IsEmptyHeader {
            get { return isEmptyHeader; }
            set { isEmptyHeader = value; }
        }
		
		/// <summary>
		/// Исходящий номер
		/// </summary>
		[JsonProperty("mailOutNumber")]
		public string MailOutNumber {
			get { return mailOutNumber; }
			set { mailOutNumber = value; }
		}
        
        /// <summary>
        /// None of these is initialized, so an instance built in code has null Debtor, Manager and
        /// ManagerProcedure until the caller assigns them.
        /// </summary>
        DebtorInfo debtor;
        ManagerInfo manager;
        ManagerProcedureInfo managerProcedure;
        string nowDate;
        bool isEmptyHeader=false;
		string mailOutNumber;
    }
}
