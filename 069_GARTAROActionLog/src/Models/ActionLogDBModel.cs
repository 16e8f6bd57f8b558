using System;

namespace GARTARO.ActionLog.Models
{
    /// <summary>
    /// Модель журнала действий
    /// </summary>
    public class ActionLogDBModel
    {
        /// <summary>
        /// Идентификатор записи в журнале
        /// </summary>
        public Guid LogId { get; set; }

        /// <summary>
        /// Дата редактирования
        /// </summary>
        public DateTime ChangeDate { get; set; }

        /// <summary>
        /// Событие
        /// </summary>
        public string ActionEvent { get; set; }

        /// <summary>
        /// Автор
        /// </summary>
        public Guid AuthorId { get; set; }

        /// <summary>
        /// Id мануфактуры
        /// </summary>
        public Guid ManProcId { get; set; }

        /// <summary>
        /// Описание
        /// </summary>
        public string Description { get; set; }

        /// <summary>
        /// Имя раздела
        /// </summary>
        public string SectionName { get; set; }

        /// <summary>
        /// Id записи
        /// </summary>
        public Guid RecordId { get; set; }

        /// <summary>
        /// Имя таблицы
        /// </summary>
        public string TableName { get; set; }

        /// <summary>
        /// Путь к файлу который хотим поместить в журнал (сохранить гугл докс/гугл диск и т.п).
        /// Например, мы удаляем балл документ присутствия, полное имя которого
        /// ../SharedFolder/Test2.docx. При удалении такого файла нам необходимо записать его в журнал действий 
        /// чтобы можно было восстановить удаленную запись и потерянный файл.
        /// </summary>
        public string FilePath { get; set; }
    }
}
