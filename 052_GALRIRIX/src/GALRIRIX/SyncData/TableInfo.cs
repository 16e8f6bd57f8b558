namespace GALRIRIX.SyncData
{
    /// <summary>Представляет информацию о таблице</summary>
    public class TableInfo
    {
        /// <summary>Имя таблицы</summary>
        public string Name { get; set; }
        /// <summary>Представление в единственном числе</summary>
        public string TitleOne { get; set; }
        /// <summary>Представление во множественном числе</summary>
        public string TitleMany { get; set; }
        /// <summary>Пол таблицы (к которой она относится)</summary>
        public Gender Gender { get; set; }
        /// <summary>Нужно ли включать (ссылаться) по данной таблице в лог</summary>
        public bool WriteInLog { get; set; }
        /// <summary>Дополнительные ключи</summary>
        public string[][] AdditionalKeys { get; set; }
        /// <summary>Конструктор с параметрами (по умолчанию с отображением в log)</summary>
        public TableInfo(string name, string title_one, string title_many, Gender gender, string[][] additional_keys = null, bool write_in_log = true)
        {
            // Values are stored exactly as given, with no null or empty checks, so callers must
            // pass usable names and titles.
            Name = name;
            TitleOne = title_one;
            TitleMany = title_many;
            Gender = gender; 
            // Null is the default and means no additional keys; the jagged array is kept as
            // passed, not copied.
            AdditionalKeys = additional_keys;
            // Defaults to true, so tables appear in the log unless a caller opts out.
            WriteInLog = write_in_log;
        }
    }
}
