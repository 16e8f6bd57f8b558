namespace GALRIRIX.Economic.Import {
    using System;
    using System.Windows.Forms;
    using System.Collections;
    using GALRIRIX.Merger;
    
    
    /// <summary>
    /// Parses the text of a source cell into an economic item
    /// </summary>
    public interface ICellParser {
        
        /// <summary>
        /// Имя поля EconomicItem для парсинга. Имя выводится пользователю для выбора подходящей ячейки. 
        /// Умолчательное имя внутреннее, если присваивается Name="", то умолчательоне имя оставляется.
        /// Для внутренних нужд.
        /// </summary>
        string Name {
            // Returns the name offered to the user when picking the source cell for this parser,
            // or the internal default name if none was set.
            get;
            // Per the contract above, assigning an empty string must leave the internal default
            // name in place rather than clear it.
            set;
        }
        
        /// <summary>
        /// Implement it, returning English, lowercase word, indicating the type of object.
        /// Example: "contragent", "company".
        /// </summary>
        string Type {
            // Must be a lowercase English word naming the object kind, such as "contragent" or
            // "company". This is a string tag, unlike IEconomicItem.Type, which is a System.Type.
            get;
        }
        
        /// <summary>
        /// Должна быть уникальной для класса, реализующего интерфейс
        /// </summary>
        char Id {
            // Must be unique among the classes implementing ICellParser. Two parser classes
            // returning the same char cannot be told apart by Id.
            get;
        }

        /// <summary>
        /// Разбор текста ячейки в импортируемый объект
        /// </summary>
        void ParseToItem(string txt, IEconomicItem em);
    }
    
    
    /// <summary>
    /// Implements method for checking IEconomicItem for compatibility with the database
    /// </summary>
    public interface IChecker {
        
        /// <summary>
        /// Method for checking IEconomicItem for compatibility with the database
        /// </summary>
        /// <param name="em">item to check</param>
        /// <param name="warnings">list of warnings. Checker can add warnings to existing list</param>
        void Check(IEconomicItem em, ref ArrayList warnings);
    }

    /// <summary>
    /// Класс, представляющий пользовательский конфигурируемый атрибут объекта EconomicItem вида:
    /// имя1:значение1
    /// </summary>
    public interface ICustomField {
        /// <summary>
        /// Name of this field
        /// </summary>
        string Name {get;set;}
        /// <summary>
        /// Value of this field
        /// </summary>
        string Value {get;set;}
    }

    /// <summary>
    /// Объекты, поддерживающие интерфейс могут содержать коллекции CustomField (IList)
    /// </summary>
    public interface ICustomFields {
        /// <summary>
        /// Коллекция ICustomField.
        /// </summary>
        IList CustomFields {get;}
    }

    /// <summary>
    /// Объекты поддерживающие интерфейс могут получать ссылки на ICustomField
    /// </summary>
    public interface ICustomFieldsManipulation {
        /// <summary>
        /// Добавляет новый ICustomField к em, устанавливая свойство value равным value, именем - name
        /// </summary>
        ICustomField AddCustomField(IEconomicItem em, string name, string value);
    }

    /// <summary>
    /// Импортируемый объект
    /// </summary>
    public interface IEconomicItem {
        /// <summary>
        /// Фактический тип объекта
        /// </summary>
        Type Type {
            // Returns the runtime System.Type of the item, not a text tag like ICellParser.Type.
            get;
        }
    }

    /// <summary>
    /// Реализуя данный интерфейс объект может получать информацию о своей группе
    /// </summary>
    public interface IGroupName {
        /// <summary>
        /// Возвращает название Группы
        /// </summary>
        string GroupName {get;set;}
    }

    /// <summary>
    /// Объекты поддерживающие интерфейс предоставляют информацию, необходимую
    /// для работы импортера
    /// </summary>
    public interface IHomeBase: OBVEVO.Common.CS.BLL.IHome, ICustomFields, ICustomFieldsManipulation {
        
        /// <summary>
        /// Коллекция всех существующих EconomicItem
        /// </summary>
        IList EconomicItems {get;}

        /// <summary>
        /// Коллекция всех уже добавленных объектов текущей сессии, не считая слитых
        /// </summary>
        IList AddedItems {get;}

        /// <summary>
        /// Вернет возможную конфликтующую EconomicItem или null, если конфликтов не выявлено
        /// </summary>
        IEconomicItem FindDuplicate(IEconomicItem em);

        /// <summary>
        /// Вызывается перед вставкой нового объекта для возможности, внесения объектом новой строчки
        /// предпоказа
        /// </summary>
        void PreviewRow(PreviewRowBase row);

        /// <summary>
        /// При возникновении конфликта импортер вызывает данный метод, чтобы узнать,
        /// какие поля объекта item могут быть изменены или дополнены
        /// </summary>
        void ChangeFields(IEconomicItem item);
    }

    /// <summary>
    /// Объекты, поддерживающие интерфейс предоставляеют необходимые установки для работы с мастером импорта
    /// </summary>
    public interface IImportSettings {

        /// <summary>
        /// Путь к каталогу с последними настройками импорта
        /// </summary>
        string PathToDirectoryWithRecentSettings {get;set;}

        /// <summary>
        /// Home класс с необходимыми настройке для импортера
        /// </summary>
        IHomeBase Home {get;set;}

        /// <summary>
        /// StandardChecker or your variant
        /// </summary>
        IChecker Checker {get;set;}

        /// <summary>
        /// Окошко в котором выбираются виды реквизитов, необходимых для заполнения.
        /// </summary>
        ISelectPanelItem SelectPanelItem {get; set;}

        /// <summary>
        /// Название мастера
        /// </summary>
        string TitleWizard {get;set;}

        /// <summary>
        /// Путь к импортируемому файлу
        /// </summary>
        string SourceFile {get;set;}
        
        /// <summary>
        /// Будет ли отоброжаться кнопка справки
        /// </summary>   
        bool IsButtonHelpVisible {get;set;}

        /// <summary>
        /// Текст для ссылки открывающей справку
        /// </summary>
        string TextLinkHelp { get; set; }

        /// <summary>
        /// Местонахождение chm файла справки и номер страницы
        /// Например: "C:/Help/shortHelp.chm::/Import/renamingСolumns.htm"
        /// </summary>
        string CmdLinkHelp { get; set; }

        /// <summary>
        /// Текст для кнопки открывющей справку
        /// </summary>
        string CmdButtonHelp { get; set; }

        /// <summary>
        /// Определяет, показывать ли предупреждение 
        /// для обновления данных в компаниях.
        /// </summary>
        bool NotShowOptUpdateContragents { get; set; }

        /// <summary>
        /// Определяет, будет ли показываться мерджер
        /// после разрешения конфликтов или только оповещение.
        /// </summary>
        bool ShowMerger { get; set; }
    }

    /// <summary>
    /// Объекты поддерживающие интерфейс могут выполнять метод ResolveMerge
    /// </summary>
    public interface IImporterResolve {
        
        /// <summary>
        /// Home класс с необходимыми настройке для импортера
        /// </summary>
        IHomeBase Home {get;set;}
        
        /// <summary>
        /// Used for registering resolved conflicts.
        /// </summary>
        void SafeRegisterConflict(DuplicatedEconomicItemException de);
        
        /// <summary>
        /// Used for MergedDuplicatedEconomicItem saving. In case of a merge exception during saving MergedDuplicatedEconomicItem, the initiator of the exception will be removed, and the destination will be updated through merging.
        /// </summary>
        void SafeUpdateMergeBasedOnNewConflict(OBVEVO.Common.CS.BLL.ITransaction t, DuplicatedEconomicItemException de, IResolver resolver);
    }

    /// <summary>
    /// Reflects that item is noteable
    /// </summary>
    public interface INoteable {
        
        /// <summary>
        /// Note property
        /// </summary>
        string Note {get;set;}
    }

    /// <summary>
    /// Объекты поддержива0ющие данный интерфейс могут выполнять метод ResolveMerge
    /// необходим для слияния двух EconomicItem являющихся дубликатами
    /// </summary>
    public interface IResolver {
        
        /// <summary>
        /// <p>Allows you to merge raw item with its duplicate. 
        /// Removes the duplicate from database, 
        /// and changes the raw item so that it no longer duplicates, but it means "old" item
        /// </p>
        /// </summary>
        /// <param name="old">старый экземпляр, необходимо пытаться влить в него данные</param>
        /// <param name="merged">обновляемый вариант экземпляра, может содержать пустые реквизиты, которые пытаемся заполнить</param>
        /// <returns>результат слияния</returns>
        IEconomicItem ResolveMerge(OBVEVO.Common.CS.BLL.ITransaction t, IEconomicItem old, IEconomicItem merged);
    }
    
    /// <summary>
    /// Объекты поддерживающие интерфейс могут предоставить необходимые панельки для выбора видов реквизитов.
    /// </summary>
    public interface ISelectPanelItem {
        
        /// <summary>
        /// Список предлагаемых панелей
        /// </summary>
        PanelItem[] Panels {get;}

        /// <summary>
        /// Вызывает форму для выбора панели. Возвращает null, если пользователь отменил действие.
        /// </summary>
        PanelItem SelectPanel(Type type);
    }

    /// <summary>
    /// Standard interface for all sources consumed by wizard-type import 
    /// </summary>
    public interface ISource {

        /// <summary>
        /// Returns a sequence of the column names.
        /// </summary>
        /// <returns>IEnumerble interface</returns>
        IEnumerable GetColumnNames();

        /// <summary>
        /// Returns a row list from the current position (begin by default )
        /// </summary>
        /// <returns>IEnumerable interface to ISourceRow list</returns>
        IEnumerable GetRows();

        /// <summary>
        /// Returns a row list from the specified position
        /// </summary>
        /// <returns>IEnumerable interface to ISourceRow list</returns>
        IEnumerable GetExactRows(int FromRow);

        /// <summary>
        /// Returns the source name 
        /// </summary>
        /// <returns></returns>
        string GetSourceName();

        /// <summary>
        /// Using to get the number of records in source.
        /// </summary>
        int Count {get;}

        /// <summary>
        /// Word forms of the column title
        /// </summary>
        OBVEVO.Common.CS.WordEnding ColumnTitle {get;}

        /// <summary>
        /// Возвращает строку, содержащую время импорта в примечание 
        /// </summary>
        /// <param name="time"> время начала импорта </param>
        /// <param name="settings"> параметры импорта </param>
        /// <param name="irow"> позиция текущей импортируемой строки </param>
        /// <returns> строка </returns>
        string PrepareImportNote(DateTime time, SettingsBase settings, int irow);
    }

    /// <summary>
    /// Объекты поддерживающие данный интерфейс могут предоставлять источники данных для пакетных импортов
    /// </summary>
    public interface ISourceBatch: IDisposable {
        
        /// <summary>
        /// Возвращает коллекцию типа IEnumerable, которая содержит имена доступных источников
        /// должны возвращаться данные типа System.String
        /// </summary>
        IEnumerable GetSourceNames();

        /// <summary>
        /// Возвращает источник данных по порядковому номеру его имени в списке
        /// </summary>
        ISource GetSource(int i);

        /// <summary>
        /// Заголовок списка источников
        /// </summary>
        string SourceTitle {get;}

        /// <summary>
        /// Будет ли отображаться выбор первой строки
        /// </summary>
        bool WantChooseFirstLine {get;}

        /// <summary>
        /// Необходимо реализовать метод, который определиет какие столбцы данных будут автоматически видны пользователю 
        /// </summary>
        void PrepareColumnParsersByDefault(ISource s, SettingsBase settings);
    }

    /// <summary>
    /// Объекты поддерживающие данный интерфейс могут выдавать строки
    /// </summary>
    public interface ISourceRow {
        
        /// <summary>
        /// Возвращает поле строки.
        /// </summary>
        /// <param name="icolumn">порядковый номер в строке</param>
        string GetColumnValue(int icolumn);
    }

    /// <summary>
    /// Реализуя данный интерфейс, класс передает данные о том, что парсинг начат.
    /// Данная информация позволит контекстно обрабатывать контролы верхнего класса.
    /// </summary>
    public interface IStepAssembly {
        
        /// <summary>
        /// Парсинг начат.
        /// </summary>
        bool ParsingStarted {get;set;}
        
        /// <summary>
        /// Импортные установки
        /// </summary>
        IImportSettings ImportSettings {get;set;}
        
        /// <summary>
        /// Преобразователь конфликтов
        /// </summary>
        IResolver ConflictResolver {get;set;}
        
        /// <summary>
        /// Хоум
        /// </summary>
        IHomeBase Home {get;}
        
        /// <summary>
        /// Показать ждуна в главном классе
        /// </summary>
        void ShowWaiter();
        
        /// <summary>
        /// Спрятать ждуна в главном классе
        /// </summary>
        void HideWaiter();
        
        /// <summary>
        /// Переход на следующий шаг
        /// </summary>
        void ClickNextStep();
        
        /// <summary>
        /// Переименование кнопки "далее"
        /// </summary>
        void SetNextButtonText();
        
        /// <summary>
        /// Получение следующего шага
        /// </summary>
        StepAssemblyBase.Step Next_ForChoosedSourceBatch();
    }
    
    /// <summary>
    /// Список возможных стандартных источников для импортирования их файла.
    /// </summary>
    public enum SourceType {
        /// <summary>
        /// Numbering starts at 1, so default(SourceType), which is 0, matches no named member and
        /// can mark an unset value.
        /// </summary>
        CSV = 1,
        XML = 2,
        XLS = 3,
        r1C77 = 4,
        r1С80 = 5,
        r1C81 = 6,
        /// <summary>
        /// Values are given explicitly, so members can be reordered or inserted without shifting
        /// the numbers already in use.
        /// </summary>
        OpenOfficeScv = 7,
        Other = 8,
        /// <summary>
        /// Added after Other with the next free number, so Other keeps the value 8.
        /// </summary>
        CSV_AO = 9
    }
}
