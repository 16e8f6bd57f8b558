namespace GARTARO.ServerLicense.Requests
{
    /// <summary>
    /// Действия
    /// </summary>
    internal static class Actions
    {
        /// <summary>
        /// Поиск контрактов по данным рабочего места
        /// </summary>
        public static string FindContractByMachineInfo 
        { 
            // These strings are the server's action names. Each must stay identical to the key
            // used in ActionCodes, or logging falls back to Unknown.
            get 
            { 
                return "findContractByMachineInfo"; 
            } 
        }

        /// <summary>
        /// Запрос лицензии
        /// </summary>
        public static string GetLicense
        {
            get
            {
                return "getLicense";
            }
        }

        /// <summary>
        /// Отправка кода подтверждения
        /// </summary>
        public static string SendConfirmCode
        {
            get
            {
                return "sendConfirmCode";
            }
        }

        /// <summary>
        /// Отправка кода подтверждения в СМС
        /// </summary>
        public static string SendConfirmCodeSms
        {
            get
            {
                return "sendConfirmCodeSms";
            }
        }

        /// <summary>
        /// Отправка кода подтверждения в СМС для пробной версии
        /// </summary>
        public static string SendConfirmCodeSmsTrial
        {
            get
            {
                return "sendConfirmCodeSmsTrial";
            }
        }

        /// <summary>
        /// Проверка кода подтверждения в СМС для пробной версии
        /// </summary>
        public static string VerifyConfirmCodeSmsTrial
        {
            get
            {
                return "verifyConfirmCodeSmsTrial";
            }
        }

        /// <summary>
        /// Проверить в СТП информаци об абоненте для пробной версии
        /// </summary>
        public static string CheckWorkplaceTrial
        {
            get
            {
                return "checkWorkplaceTrial";
            }
        }
       
        /// <summary>
        /// Checks the confirmation code.
        /// </summary>
        public static string VerifyConfirmCode
        {
            get
            {
                return "verifyConfirmCode";
            }
        }

        /// <summary>
        /// Проверка кода подтверждения в СМС
        /// </summary>

        public static string VerifyConfirmCodeSms
        {
            get
            {
                return "verifyConfirmCodeSms";
            }
        }

        /// <summary>
        /// Получение информации пробной лицензии в ООФ
        /// </summary>
        public static string GetDataOfTrialManager
        {
            get
            {
                return "getDataOfTrialManager";
            }
        }

        /// <summary>
        /// Получение информации о лицензии в ООФ
        /// </summary>
        public static string GetLicenseManager
        {
            get
            {
                return "getLicenseManager";
            }
        }

        /// <summary>
        /// Сохранить идентификатор БД
        /// </summary>
        public static string SaveDatabaseId
        {
            get
            {
                return "saveDatabaseId";
            }
        }

        /// <summary>
        /// Получить список БД для указанного номера лицензии(для ПК АИС ЕРИП)
        /// </summary>
        public static string GetDatabase
        {
            get
            {
                return "getDatabase";
            }
        }

        /// <summary>
        /// Получить список доступных версий АМА
        /// </summary>
        public static string GetAmaVersions
        {
            get
            {
                return "getAmaVersions";
            }
        }

        /// <summary>
        /// Получить список доступных версий АМА ПГ
        /// </summary>
        public static string GetAmaPGVersions
        {
            get
            {
                return "getAmaPGVersions";
            }
        }

        /// <summary>
        /// Сохранить выбранную процедуру
        /// </summary>
        public static string SaveProcedure
        {
            get
            {
                return "saveProcedure";
            }
        }

        /// <summary>
        /// Отправка кода блокирования
        /// </summary>
        public static string SendBlockingCode
        {
            // Each new action needs an entry both here and in ActionCodes for its failures to log
            // a specific code.
            get
            { return "sendBlockingCode"; }
        }

        /// <summary>
        /// Проверка кода блокировки
        /// </summary>
        public static string VerifyBlockingCode
        {
            get
            { return "verifyBlockingCode"; }
        }

        /// <summary>
        /// Перенос серийника на другую  машину
        /// </summary>
        public static string TransferWorkplace
        {
            get
            { return "transferWorkplace"; }
        }

        /// <summary>
        /// Получить текущую дату на сервере
        /// </summary>
        public static string GetCurrentDate
        {
            get
            {
                return "getCurrentDate";
            }
        }

        /// <summary>
        /// Отправка диагностической информации на сервер
        /// </summary>
        public static string SaveDiagnosticInfo
        {
            get { return "saveDiagnosticInfo"; }
        }

        /// <summary>
        /// Получить основные параметры по номеру лицензии
        /// </summary>
        public static string GetLicenseParams
        {
            // Returns the main parameters for a license number.
            get { return "getLicenseParams"; } 
        }

        /// <summary>
        /// Отправка информации о краткосрочной литцензии для Книги трудовых
        /// </summary>
        public static string SaveShortlivedLicenseInfo
        {
            // The value is passed to the server as is, so its spelling and case must not change.
            get { return "saveShortlivedLicenseInfo"; }
        }
    }
}
