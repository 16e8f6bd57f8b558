/*
 * Contract for calls into the host software. It lists and pages procedures, edits administrator,
 * debtor and procedure records by id, attaches document copies and returns their paths, writes
 * files to storage, and sends the application and statistics marks. It extends IDisposable, so
 * whoever creates an implementation is responsible for disposing it. Procedure-level methods take
 * manprocId, while administrator and debtor methods take managerId or debtorId.
 */
using qualavik.obledor.seed;
using System;

namespace valvinia.mod.obledor.bind_gartaro
{
    public interface IМетоды : IDisposable
    {
        #region  Заявка
        РеквизитыПроцедуры[] Получить_список_процедур();
        /// <summary>
        /// Paged variant of the full list: query narrows the results, and pageIndex with pageSize
        /// choose which page is returned.
        /// </summary>
        РеквизитыПроцедуры[] Поиск_процедур(string query, int pageIndex, int pageSize);
        /// <summary>
        /// Nullable return, so null stands for no owner handle being available.
        /// </summary>
        IntPtr? GetMainOwner();
        DateTime GetNow();
        string Записать_ПДН_в_СКБ_в_ФХ(string managerId, string filePath);
        string Записать_заявку_в_СКБ_в_ФХ(string filePath);
        #endregion

        // Манагер
        #region  Добавление
        /// <summary>
        /// Добавляет Копию Паспорта АУ
        /// </summary>
        /// <returns>Путь к Копии Паспорта АУ</returns>
        string Добавить_Копию_Паспорта_АУ(string managerId);
        УчетныеДанныеЕЛК Редактировать_данные_ЕЛК(string managerId);
        #endregion

        #region  Редактирование
        РеквизитыАУ Редактировать_Реквизиты_АУ(string managerId);
        #endregion

        #region  Добавление
        /// <summary>
        /// Добавляет Копию Паспорта Должника
        /// </summary>
        /// <returns>Путь к Копии Паспорта Должника</returns>
        string Добавить_Копию_Паспорта_Должника(string manprocId);
        #endregion

        #region  Редактирование
        РеквизитыДолжника Редактировать_Реквизиты_Должника(string debtorId);
        #endregion

        #region  Редактирование
        РеквизитыПроцедуры Редактировать_Реквизиты_Процедуры(string manprocId);
        #endregion

        #region  Получить
        РеквизитыПроцедуры Получить_актуальные_данные_процедуры(string manprocId);
        #endregion

        #region  Дополнить
        /// <summary>
        /// Returns a procedure rather than void, so callers should use the returned object instead
        /// of relying on the argument being changed in place.
        /// </summary>
        РеквизитыПроцедуры Дополнить_процедуру(РеквизитыПроцедуры model);
        РеквизитыАУ Получить_актуальные_данные_АУ(string managerId);
        #endregion

        #region  Добавление
        /// <summary>
        /// Добавляет Копию Судебного Акта
        /// </summary>
        /// <returns>Путь к Копии Судебного Акта</returns>
        string Добавить_Копию_Суд_Акта(string manprocId);
        #endregion

        // Старт
        #region  Отправка заявки
        void Открыть_счета_должника(string manprocId);
        /// <summary>
        /// Accepts one of the МеткиСтатистики values declared at the end of this file.
        /// </summary>
        void Отправить_метку_статистики(МеткиСтатистики mark);
        void Открыть_инструкцию();
        #endregion

        // Ящик
        #region  Задать
        void Отправить_заявку(string path, string[] managersLastName);
        #endregion
    }
}

namespace qualavik.obledor.seed
{
    /// <summary>
    /// Values are numbered from zero in declaration order, so inserting or reordering members
    /// changes the number that any stored or sent mark carries.
    /// </summary>
    [Serializable]
    public enum МеткиСтатистики
    {
        Добавили_должника_в_заявку,
        Сформировали_заявку,
        Отправить_в_банк,
        СчетСогласован,
        СчетПополнен,
        СчетОткрыт
    }
}
