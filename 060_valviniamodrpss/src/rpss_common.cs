/*
 * Defines serializable data types for the IRpssClient calls: a request built from На_отправку with
 * nested letter, sender and recipient parts, replies with ok and message fields, and enums for
 * letter type and dispatch status.
 */
using System;
using System.Collections.Generic;

namespace valvinia.mod.rpss {

    /// <summary>
    /// Passed as a separate argument to three of the four IRpssClient calls rather than inside the
    /// request objects.
    /// </summary>
    [Serializable]
    public class Данные_авторизации {
        public string id;
        public string токен;
    }

    [Serializable]
    public class ApiResponse<T> {
        public int code;
        public T data;
        public Error error;
    }

    [Serializable]
    public class Error {
        public string type;
        public string description;
    }

    [Serializable] public class На_заказ {
        /// <summary>
        /// An int here, while the IRpssClient methods take the same id as a string, so it must be
        /// converted, for example 42 becomes "42".
        /// </summary>
        public int id_Letter_Message;
        public bool ok;
        public string message;
    }

    [Serializable]
    public class Об_отправке {
        public string шпи;
        public Статус_отправки статус;
        public bool ok;
        public string message;
        public string дата_передачи_на_почту;
        public Уведомления_о_вручении уведомления_о_вручении;
    }

    [Serializable]
    public class Код_доступа_письма {
        public string код_доступа;
        public bool ok;
        public string message;
    }

    [Serializable]
    public class Уведомления_о_вручении {
        /// <summary>
        /// Each form of the notice is raw bytes, and the XML notice and its signature are separate
        /// arrays.
        /// </summary>
        public byte[] уведомление_в_pdf;
        public byte[] уведомление_в_xml;
        public byte[] подпись_уведомления_в_xml;
    }

    [Serializable]
    public class На_отправку {
        public Данные_письма data;
        /// <summary>
        /// attachment and signed_attachment are separate Файл_вложение objects, each with its own
        /// filename and content bytes.
        /// </summary>
        public Файл_вложение attachment;
        public Файл_вложение signed_attachment;
    }

    [Serializable]
    public class Файл_вложение {
        public string filename;
        public byte[] content;
    }

    [Serializable]
    public class Данные_письма {
        public Реквизиты_письма письмо;
        public Отправитель отправитель;
        public Получатель получатель;
    }

    [Serializable]
    public class Реквизиты_письма {
        public string наименование_письма;
        public int код_разряда = 0; // "0 - без разряда",
        public string тип_отправления = "REGISTERED"; // "REGISTERED - простое»,",
        public string дата_отправки;
        public long код_отметок = 1024; // по умолчанию для простого: "1024 - отсутствует необходимость",
        /// <summary>
        /// Тип_письма starts at 1, so a new Реквизиты_письма holds the unnamed value 0 until
        /// тип_письма is set.
        /// </summary>
        public Тип_письма тип_письма;
        public string рег_номер_исходящего;
    }

    public enum Тип_письма {
        регистратор_ценных_бумаг = 1,
        администрация = 2,
        депозитарий = 3,
        ЦККИ = 4,
        БКИ = 5,
        УВМ = 6,
        ломбард = 7,
        Служба_занятости = 8,
        АО_НСИС = 9,
        Росгвардия = 10,
        БТИ = 11,
        Роспатент = 12,
        Росавиация = 13,
        ГИБДД = 14,
        ГИМС = 15,
        Гостехнадзор = 16,
        ЗАГС = 17,
        ФНС = 18,
        СФР = 19,
        Росимущество = 20,
        Росреестр = 21,
        ССП = 22,
        должник = 23,
        работодатель = 24,
        ЕГРН = 25,
        Коммерсантъ = 26,
    }

    [Serializable]
    public class Отправитель {
        public string имя;
        public string фамилия;
        public string отчество;
        public string инн;
        public string адрес;
    }

    [Serializable]
    public class Получатель {
        public bool физ_лицо;
        public int код_страны = 643;

        // для физ лиц
        public string имя;
        public string фамилия;
        public string отчество;
        public string снилс;
        public string адрес;

        // для юрлиц
        public string наименование;
        public string инн;
        public string кпп;
        public string огрн;
    }

    [Serializable]
    public class Закрывающие_документы {
        public bool ok;
        public string message;
        /// <summary>
        /// Keys are full DateTime values, so two archives with the same date but different times
        /// are separate entries, while an identical key cannot appear twice.
        /// </summary>
        public System.Collections.Generic.IDictionary<DateTime, byte[]> zip_архивы;
    }

    /// <summary>
    /// Values are explicit, so the two groups can be read as numbers from 0 to 16 with no gaps.
    /// </summary>
    public enum Статус_отправки {
        неизвестный = 0,
        в_ожидании_отправки = 1, // PENDING,
        передано_в_ИС_ЭПС = 2, // TRANSFERED,
        ошибка_при_отправке = 3, // ERROR_SENDING,
        принято_в_обработку = 4, // ACCEPTED,
        в_обработке = 5, // PROCESSING,
        доставлено_электронно = 6, // DELIVERED,
        направлено_на_печать = 7, // PRINTED,
        ошибка_при_обработке = 8, // ERROR_PROCESSING
        // Postal segment codes read by the module's client (p, d, e, a, ip, od, dp, f, u)
        не_определен = неизвестный,
        /// <summary>
        /// Numbering resumes at 9 so the second group never collides with codes 0 to 8.
        /// </summary>
        подготовлено_к_передаче_по_pvb = 9,
        доставлено_на_сервер_сегмента = 10,
        доставлено_в_зону_ответственности_сегмента = 11,
        принято_к_доставке_почтальоном = 12,
        передано_почтовому_отделению_для_вручения = 13,
        вернулось_от_почт_отделения_не_доставлено = 14,
        ожидает_выдачи_длительное_хранение = 15,
        возвращаемое_письмо = 16,
    }
}
