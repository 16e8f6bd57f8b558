using System;
using System.Collections.Generic;

namespace GARTARO.MailMark.Interface
{
    /// <summary>
    /// Data operations for marks keyed by TId and for their links to mail records.
    /// </summary>
    public interface IMailMarkDAO<TModel, TId>
        where TModel : class, new()
        where TId : struct
    {
        /// <summary>
        /// Получить все элементы таблицы.
        /// </summary>
        /// <param name="onlyNamed">Возврящать только элементы с названием</param>
        /// <returns>Коллекцию элементов</returns>
        IEnumerable<TModel> GetAll(bool onlyNamed = true);
        TModel GetById(TId id);
        void AddMarkToMails(IEnumerable<Guid> mailIds, TId markId);
        void ClearMarks(IEnumerable<Guid> mailIds);
        void UpdateMarks(IEnumerable<TModel> marks);
        /// <summary>
        /// Clears the mark from every mail carrying any of these ids.
        /// </summary>
        void RemoveMailLinks(IEnumerable<TId> markIds);
    }
}
