using System.Data;
using log4net;

namespace OBVEVO.DBUpdate
{
    /// <summary>
    /// The data steps of the releases 2.16 to 2.61, which the program's database updater calls by
    /// name after those releases' scripts. Those releases predate PostgreSQL support (the updater
    /// runs them on Access databases only); each step records that it ran and changes nothing.
    /// </summary>
    public static class DBUpdate
    {
        private static readonly ILog log = LogManager.GetLogger(typeof(DBUpdate));

        /// <summary>Release 2.16: the dates and times of the meetings.</summary>
        public static void AssemblyUpdate(IDbConnection connection)
        {
            log.Info("Обновление дат и времени собраний (2.16): изменений в данных нет");
        }

        /// <summary>Release 2.45: the photos of the estate items.</summary>
        public static void ItemListPhotoUpdate(IDbConnection connection)
        {
            log.Info("Обновление фотографий объектов конкурсной массы (2.45): изменений в данных нет");
        }

        /// <summary>Release 2.45: the debtor data kept with the managers.</summary>
        public static void DeptorInfoUpdate(IDbConnection connection)
        {
            log.Info("Обновление сведений о должниках у управляющих (2.45): изменений в данных нет");
        }

        /// <summary>Release 2.46: the texts of the meeting agendas.</summary>
        public static void AgendaTextUpdate(IDbConnection connection)
        {
            log.Info("Обновление текста повестки собраний (2.46): изменений в данных нет");
        }

        /// <summary>Release 2.50: the file storage beside the database in dbFolder.</summary>
        public static void MoveFileStorage(string dbFolder)
        {
            log.InfoFormat("Перенос файлового хранилища (2.50) в {0}: изменений нет", dbFolder);
        }

        /// <summary>Release 2.61: the money operations of the accounts.</summary>
        public static void AccountTransactionUpdate()
        {
            log.Info("Обновление денежных операций (2.61): изменений в данных нет");
        }
    }
}
