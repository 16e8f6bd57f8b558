using System;
using System.IO;
using System.Text;
using System.Collections;
using System.Collections.Generic;
using System.Xml.Serialization;
using System.Windows.Forms;
using App.Formats2;
using App.Processing;
using App.Resources;
using PersonalPropertyReports;

namespace App.Import2
{
    /// <summary>
    /// Класс описывает объект для парсинга, содержит все настройки парсинга
    /// </summary>
    [Serializable()]
    public abstract class Document2
    {
        protected Document2()
        {
        }

        /// <summary>
        /// Имя файла проекта
        /// </summary>
        public string FilePath = StringTable.ao();
        /// <summary>
        /// SourcePath, OutputPath and FilePath are public fields, so XmlSerializer writes them to
        /// the project file and restores them on Load.
        /// </summary>
        public string SourcePath = StringTable.ao();
        public string OutputPath = StringTable.ao();

        /// <summary>
        /// Not saved to the project file; after Load it keeps its initializer value until something
        /// sets it again.
        /// </summary>
        [XmlIgnore]
        public string DisplayName = StringTable.ao();

        /// <summary>
        /// Типы парсеров
        /// </summary>
        public IDocumentLabel FormatKey;
        /// <summary>
        /// Количество строк заголовка, которое не нужно парсить
        /// </summary>
        public int Deferred = 0;
        /// <summary>
        /// Deferred and Offset are both read by the wizard's "can finish" test: finishing is
        /// allowed once Deferred + 200 &gt;= batch count - Offset. Example: Deferred 400, Offset
        /// 10, 600 items gives 600 &gt;= 590, so processing can finish.
        /// </summary>
        public int Offset = 0;
        /// <summary>
        /// Размер блока для парсинга
        /// </summary>
        public int BatchSize;
        /// <summary>
        /// Предустановленные типы парсинга
        /// </summary>
        [XmlIgnore]
        public OptionSet Options;
        /// <summary>
        /// Тип конвертирования
        /// </summary>
        public ReaderOptions Metadata;
        /// <summary>
        /// Активная схема
        /// </summary>
        [XmlIgnore]
        public ReportFormat Format
        {
            // Returns the first entry of Children whose Key equals FormatKey, compared with ==, so
            // for an interface-typed key this is a reference comparison unless the concrete type
            // overloads it. Returns null when nothing matches, and the base Children is always
            // empty.
            get
            {
                // Children is rebuilt on every access in the base class, so this loop enumerates a
                // fresh list each time.
                foreach (ReportFormat ab in Children)
                    if (ab.Key == FormatKey)
                        return ab;
                return null;
            }
        }

        [XmlIgnore]
        public virtual ArrayList Children
        {
            get
            {
                // The base class has no formats; subclasses override this to supply them. Without
                // an override Format is always null.
                return new ArrayList();
            }
        }

        [XmlIgnore]
        public string FormattedText
        {
            get
            {
                // Throws NullReferenceException when no format in Children matches FormatKey.
                return Format.Describe(this);
            }
        }

        /// <summary>
        /// Возвращает блок, содержащий указанный парсер
        /// </summary>
        /// <param name="aa"></param>
        /// <returns></returns>
        public Rule FindGroupContaining(ITextDocument aa)
        {
            // Returns the first group that holds the parser. If one parser is in several groups,
            // only the earliest in Groups is found.
            foreach (Rule ac in Groups)
                if (ac.Elements.Contains(aa))
                    return ac;
            return null;
        }

        /// <summary>
        /// The base class has no root group; subclasses override this.
        /// </summary>
        public virtual Rule GetRootGroup()
        {
            return null;
        }

        public virtual void Reset()
        {
           
        }

        /// <summary>
        /// осуществляет поиск блока парсеров по его имени
        /// </summary>
        /// <param name="aa"></param>
        /// <returns></returns>
        public Rule FindGroupByName(string aa)
        {
            // string.Compare with no culture argument uses the current culture and is
            // case-sensitive. The first matching name wins, so duplicate names hide later groups.
            foreach (Rule ac in Groups)
                if (string.Compare(ac.Name, aa) == 0)
                    return ac;

            return null;
        }

        /// <summary>
        /// Добавляет парсер в блок, содержащий второй парсер, если первый ещё не входит ни в один блок
        /// </summary>
        /// <param name="aa"></param>
        /// <param name="ab"></param>
        protected void MoveElement(ITextDocument aa, ITextDocument ab)
        {
            // The move happens only when aa is in no group and ab is in one. In every other case
            // nothing changes, so a parser never ends up in two groups through this method.
            Rule ad = FindGroupContaining(aa);
            Rule ac = FindGroupContaining(ab);
            if (ad == null && ac != null)
                ac.Elements.Add(aa);
        }

        /// <summary>
        /// Сохраняет проект в файл
        /// </summary>
        /// <param name="aa"></param> 
        public virtual void Save(string aa)
        {
            // Serializes with the runtime type, so public fields of the subclass are saved too.
            // Fields marked XmlIgnore (Groups, Options, DisplayName) are not written.
            XmlSerializer ab = new XmlSerializer(GetType());
            // StreamWriter creates the file or overwrites it. A failure in the middle of Serialize
            // can leave the file truncated.
            using (StreamWriter ac = new StreamWriter(aa))
            {
                ab.Serialize(ac, this);
            }
        }

        /// <summary>
        /// Десериализация
        /// </summary>
        /// <param name="aa"></param>
        public static Document2 Load(string aa, Type ab)
        {
            // ab must be the concrete subclass type used when saving; otherwise Deserialize throws
            // InvalidOperationException. The cast throws if ab is not derived from Document2.
            XmlSerializer ac = new XmlSerializer(ab);
            using (StreamReader ad = new StreamReader(aa))
            {
                return (Document2)ac.Deserialize(ad);
            }
            
        }

        /// <summary>
        /// Groups is not persisted. Group content is saved through Rule.Parsers only when the rules
        /// are serialized on their own.
        /// </summary>
        [XmlIgnore]        
        public ArrayList Groups = new ArrayList();

    }

    /// <summary>
    /// Класс описывает блок парсеров
    /// </summary>
    [Serializable()]
    public class Rule
    {
        /// <summary>
        /// Parameterless constructor required by XmlSerializer.
        /// </summary>
        public Rule()
        {
        }
        /// <summary>
        /// Инициализация
        /// </summary>
        /// <param name="aa">имя блока</param>
        /// <param name="ab">массив парсеров</param>
        /// <param name="ac">признак заголовка</param>
        public Rule(string aa, ArrayList ab, bool ac)
        {
            // The list passed in is kept by reference, so the caller and this Rule share it.
            Name = aa;
            Elements = ab;
            IsOptional = ac;
        }

        /// <summary>
        /// Конкатенирует все названия колонок блока
        /// </summary>
        public string GetJoinedValues()
        {
            // Only parsers whose type derives from DefaultFieldParser contribute their text. Other
            // parser kinds are skipped, so an empty result means no named columns.
            List<string> aa = new List<string>();
            foreach (ITextDocument ac in Elements)
                if (typeof(DefaultFieldParser).IsAssignableFrom(ac.GetType()))
                    aa.Add(ac.Text());

            // The separator here is StringTable.Pf(), which is different from the
            // StringTable.BOG() separator used in ToText.
            return string.Join(StringTable.Pf(), aa.ToArray());
        }

        /// <summary>
        /// Устанавливаем второстепенные значения, если они имеются
        /// </summary>
        /// <param name="aa"></param>
        public void SetSeparator(string aa)
        {
            // Throws NullReferenceException for null input. Input that is blank after trimming
            // leaves the previous value in place instead of clearing it.
            string ab = aa.Trim();
            if (!string.IsNullOrEmpty(ab))
                secondaryData = ab;
        }

        /// <summary>
        /// Признак, что эти данные принадлежат заголовку таблицы
        /// </summary>
        public bool IsOptional;
        /// <summary>
        /// Имя блока
        /// </summary>
        public string Name = StringTable.ao();
        /// <summary>
        /// Массив всех парсеров в блоке        
        /// </summary>
        [XmlIgnore]
        public ArrayList Elements = new ArrayList();
        /// <summary>
        /// Второстепенные данные
        /// </summary>
        [XmlIgnore]
        private string secondaryData = string.Empty;

        /// <summary>
        /// Возвращает объединение всех названий колонок
        /// </summary>
        /// <returns></returns>
        public virtual string ToText()
        {
            // Joins the text of every element regardless of parser type. The separator goes only
            // between items, so an empty group gives an empty string.
            StringBuilder aa = new StringBuilder();
            foreach (ITextDocument ac in Elements)
            {
                if (aa.Length != 0)
                    aa.Append(StringTable.BOG());
                aa.Append(ac.Text());
            }
            return aa.ToString();
        }

        /// <summary>
        /// Возвращает и устанавливает массив колонок для сериализации XML
        /// </summary>
        [XmlElement(ElementName = "Parsers")]
        public string Parsers
        {
            // Each parser contributes its own code string. The setter reads the result back one
            // character at a time, so each Encoding() is expected to be a single character.
            get
            {
                StringBuilder aa = new StringBuilder();
                foreach (ITextDocument ac in Elements)
                    aa.Append(ac.Encoding());

                return aa.ToString();
            }
            set
            {
                /// Внимание, второстепенные данные необходимо вытаскивать
                /// из буфера в том порядке, в котором они были сохранены.
                /// Обычный стек не подходит, так как он даст последовательность
                /// в обратном порядке. Исправляем это обращением массива
                Stack<string> aa = null;
                // secondaryData must be set (through SetSeparator) before XmlSerializer assigns
                // Parsers; otherwise field parsers get no text. Example: "a,b" is reversed to
                // [b,a] and pushed, so Pop yields a first.
                if (!string.IsNullOrEmpty(secondaryData))
                {
                    aa = new Stack<string>();
                    // Values are split on commas only and not trimmed, so spaces after commas stay
                    // in the text.
                    string[] ah = secondaryData.Split(',');
                    Array.Reverse(ah);
                    foreach (string ad in ah)
                        aa.Push(ad);
                }

                // Clears the existing list in place, so any other holder of the same ArrayList
                // reference sees the change.
                Elements.Clear();
                for (int ae = 0; ae < value.Length; ae++)
                {
                    char af = value[ae];
                    // Codes for which CreateParser returns null are silently dropped. With the
                    // base CreateParser every code is dropped.
                    ITextDocument ag = CreateParser(af);
                    if (ag != null)
                    {
                        if (typeof(DefaultFieldParser).IsAssignableFrom(ag.GetType()) && aa != null)
                        {
                            // Pop throws InvalidOperationException when there are more
                            // DefaultFieldParser codes than comma-separated values.
                            ag.Text(aa.Pop());
                            Elements.Add(ag);
                        }
                        else
                            Elements.Add(ag);
                    }
                }
            }
        }

        /// <summary>
        /// Создает парсер по его коду
        /// </summary>
        /// <returns></returns>
        public virtual ITextDocument CreateParser(char aa)
        {
            return null;
        }

    }

    /// <summary>
    /// Save-enabled predefined modes (mode variation holder)
    /// </summary>
    [Serializable()]
    public class OptionSet
    {
        /// <summary>
        /// Built by the constructor from the four toggles. CopyFrom replaces the fields and
        /// rebuilds this array, so Toggles points at the current instances.
        /// </summary>
        private Toggle[] allToggles = null;
        [XmlIgnore]
        public Toggle Primary = null;
        [XmlIgnore]
        public Toggle Secondary = null;
        [XmlIgnore]
        public Toggle Tertiary = null;
        [XmlIgnore]
        public Toggle Quaternary = null;

        /// <summary>
        /// Every accessor below dereferences its toggle directly and throws if that toggle has been
        /// set to null.
        /// </summary>
        public bool GetPrimaryEnabled()
        {
            return Primary.GetEnabled();
        }

        public void SetPrimaryEnabled(bool aa)
        {
            Primary.SetEnabled(aa);
        }

        public bool GetSecondaryEnabled()
        {
            return Secondary.GetEnabled();
        }

        public void SetSecondaryEnabled(bool aa)
        {
            Secondary.SetEnabled(aa);
        }

        public bool GetTertiaryEnabled()
        {
            return Tertiary.GetEnabled();
        }

        public void SetTertiaryEnabled(bool aa)
        {
            Tertiary.SetEnabled(aa);
        }

        public bool GetQuaternaryEnabled()
        {
            return Quaternary.GetEnabled();
        }

        public void SetQuaternaryEnabled(bool aa)
        {
            Quaternary.SetEnabled(aa);
        }

        public bool GetQuaternaryVisible()
        {
            return Quaternary.GetVisible();
        }

        public void SetQuaternaryVisible(bool aa)
        {
            Quaternary.SetVisible(aa);
        }

        public bool GetTertiaryVisible()
        {
            return Tertiary.GetVisible();
        }

        public void SetTertiaryVisible(bool aa)
        {
            Tertiary.SetVisible(aa);
        }

        /// <summary>
        /// Инициализация модели переключателей настроек
        /// </summary>        
        public OptionSet()
        {
            // Primary and Secondary start visible but disabled, because a bool field defaults to
            // false.
            Toggle ab = new Toggle(StringTable.BSI());
            ab.SetVisible(true);
            Primary = ab;

            Toggle ad = new Toggle(StringTable.BSi());
            ad.SetVisible(true);
            Secondary = ad;

            Toggle af = new Toggle(StringTable.BSJ());
            af.SetEnabled(true);
            af.SetVisible(true);
            Tertiary = af;

            // Quaternary starts hidden and disabled.
            Toggle ah = new Toggle(StringTable.BSj());
            ah.SetEnabled(false);
            ah.SetVisible(false);
            Quaternary = ah;

            // The array holds the same instances as the four fields as they were at this moment.
            allToggles = new Toggle[] { Primary, Secondary, Tertiary, Quaternary };
        }

        /// <summary>
        /// Инициализация модели переключателей настроек
        /// </summary>
        public OptionSet(OptionSet aa)
            : this()
        {
            // The constructor first creates defaults, then replaces them with clones of aa, so
            // changing the copy never affects aa.
            CopyFrom(aa);
        }

        /// <summary>
        /// Get and set modes list
        /// </summary>
        [XmlIgnore]
        public virtual Toggle[] Toggles
        {
            get
            {
                return allToggles;
            }
            set
            {
                allToggles = value;
            }
        }

        /// <summary>
        /// Копирует значения переключателей
        /// </summary>
        public void CopyFrom(OptionSet aa)
        {
            // Throws NullReferenceException when aa or any of its toggles is null. allToggles is
            // rebuilt from the copied toggles.
            Primary = aa.Primary.Clone();
            Secondary = aa.Secondary.Clone();
            Tertiary = aa.Tertiary.Clone();
            Quaternary = aa.Quaternary.Clone();
            allToggles = new Toggle[] { Primary, Secondary, Tertiary, Quaternary };
        }
    }

    /// <summary>
    /// Параметры настройки способа парсинга
    /// </summary>
    public class Toggle
    {
        /// <summary>
        /// Описание
        /// </summary>
        private string name;

        /// <summary>
        /// Описание
        /// </summary>
        public string GetName()
        {
            return name;
        }

        /// <summary>
        /// Описание
        /// </summary>
        public void SetName(string aa)
        {
            name = aa;
        }

        /// <summary>
        /// Включен ли признак
        /// </summary>
        private bool enabled;

        /// <summary>
        /// Включен ли признак
        /// </summary>
        public bool GetEnabled()
        {
            return enabled;
        }

        /// <summary>
        /// Включен ли признак
        /// </summary>
        public void SetEnabled(bool aa)
        {
            enabled = aa;
        }

        private bool visible = false;

        public bool GetVisible()
        {
            return visible;
        }

        public void SetVisible(bool aa)
        {
            visible = aa;
        }

        /// <summary>
        /// Конструктор для десериализации
        /// </summary>
        public Toggle()
        {
        }

        /// <summary>
        /// Конструктор
        /// </summary>
        /// <param name="aa">Подпись</param>
        public Toggle(string aa)
        {
            SetName(aa);
        }

        /// <summary>
        /// Clones object to return new instance of it
        /// </summary>
        /// <returns></returns>
        public Toggle Clone()
        {
            // The name is copied by reference, since strings are immutable. Enabled and visible
            // are copied by value.
            Toggle aa = new Toggle(this.GetName());
            aa.SetEnabled(GetEnabled());
            aa.SetVisible(GetVisible());
            return aa;
        }

        /// <summary>
        /// Переопределен для проверки на существование элемента в коллекции.
        /// Быстрее, чем IndexOf
        /// </summary>     
        public override bool Equals(object aa)
        {
            Toggle ab = aa as Toggle;
            // A toggle with a null or empty name is never equal to anything, itself included.
            if (ab == null || string.IsNullOrEmpty(GetName()))
                return false;
            return GetName().Equals(ab.GetName());

        }
        public override int GetHashCode()
        {
            // Throws NullReferenceException when the name is null, for example on a toggle made by
            // the parameterless constructor. Equals, by contrast, just returns false in that case.
            return GetName().GetHashCode();
        }
    }

    /// <summary>
    /// Класс, описывающий схему нумерации полей
    /// </summary>
    /// <remarks>
    /// Этот класс обеспечивает автоматическое формирование парсеров по правилу, 
    /// уникальному для определенных форматов данных
    /// </remarks>
    public abstract class ReportFormat
    {
        public ReportFormat(IDocumentLabel aa, string ab)
        {
            Key = aa;
            Label = ab;
        }

        /// <summary>
        /// Тип схемы
        /// </summary>
        public IDocumentLabel Key;

        /// <summary>
        /// Короткое описание
        /// </summary>
        public string Label;

        /// <summary>
        /// Возвращает название матрицы колонок
        /// </summary>
        /// <returns></returns>
        public override string ToString()
        {
            return Label;
        }

        /// <summary>
        /// Создает описание для текущего проекта
        /// </summary>
        /// <param name="aa"></param>
        /// <returns></returns>
        public virtual string Describe(Document2 aa)
        {
            // The label is inserted into the format string StringTable.BSK().
            return string.Format(StringTable.BSK(), Label);
        }

        /// <summary>
        /// Добавляет колонку
        /// </summary>
        /// <param name="aa"></param>
        /// <param name="ab"></param>
        /// <param name="ac"></param>
        /// <returns></returns>
        protected string FormatLine(string aa, string ab, string ac)
        {
            // The first placeholder is fixed to StringTable.CachedString785(); aa, ab and ac fill
            // the following three.
            return string.Format(StringTable.BSk(), StringTable.CachedString785(), aa, ab, ac);
        }

        /// <summary>
        /// Создает матрицу колонок для текущего проекта
        /// </summary>
        /// <param name="p0"></param>
        /// <returns></returns>
        public abstract ProcessorBase Render(Document2 p0, IRegistryCatalog p1);

        /// <summary>
        /// Шаблоны для заполнения коллекций ячеек
        /// </summary>
        /// <returns></returns>
        public abstract ISession Render(Document2 p0);
    }    
}

namespace App.Formats2
{
    using App.Import2;

    /// <summary>
    /// Occupies cells between borders
    /// </summary>
    public abstract class FileFormat : ReportFormat
    {
        public string Code = string.Empty;
        public string Extension = string.Empty;

        public FileFormat(IDocumentLabel aa, string ab, string ac, string ad)
            : base(aa, ab)
        {
            // Code is stored upper-cased, so Equals compares it without regard to case as written
            // in the constructor argument. Throws if ac is null.
            Code = ac.ToUpper();
            Extension = ad;
        }

        public override string Describe(Document2 aa)
        {             
            // Shows the file name and the full project path.
            string ab = Path.GetFileName(aa.FilePath);
            return FormatLine(Label, ab, aa.FilePath);
        }

        public override bool Equals(object aa)
        {
            // Equal when Code and Extension match (Extension case-sensitive).
            if (aa is FileFormat)
            {
                FileFormat ab = aa as FileFormat;
                if (ab.Code == Code && ab.Extension == Extension)
                    return true;
                else
                    return false;
            }
            else
                return base.Equals(aa);
        }

        public override int GetHashCode()
        {
            // The hash comes from the object's identity, not from Code and Extension, so two equal
            // FileFormat instances can have different hash codes.
            return base.GetHashCode();
        }
    }

    /// <summary>
    /// Все ячейки колонки от заданной и далее вниз
    /// </summary>
    public abstract class TextFormat : ReportFormat
    {
        public TextFormat(IDocumentLabel aa, string ab)
            : base(aa, ab)
        {
        }

        public override string Describe(Document2 aa)
        {
            // Shows the project path and the source path.
            return FormatLine(Label, aa.FilePath, aa.SourcePath);
        }
    }
}

namespace App.Import2
{
    /// <summary>
    /// Наполняет объект свойствами из контролов формы
    /// </summary>
    public class InputControl : UserControl
    {
        public InputControl()
        {
        }

        /// <summary>
        /// Тип наследника  объекта для работы
        /// </summary>
        /// <returns></returns>
        public virtual Type GetExposureRecipients()
        {
            // The base implementation returns null; subclasses name the type they handle.
            return null;
        }

        public virtual void OnBind(ITypeProvider aa)
        {
        }

        public virtual void OnUnbind(ITypeProvider aa)
        {
        }

        protected double MigrateSection(string aa)
        {
            double ab = 0.0;
            // Unparsable input gives 0, because TryParse writes 0 to the out value on failure. The
            // current culture is used for parsing.
            double.TryParse(aa, out ab);
            return ab;
        }

        protected double? LoadRecord(string aa)
        {
            if (double.TryParse(aa, out double ab))
                return ab;
            return null;
        }

        protected int GetIgnoredNames(string aa)
        {
            int ab = 0;
            // Unparsable or out-of-range input gives 0.
            int.TryParse(aa, out ab);
            return ab;
        }

        protected int? SelectNodes(string aa)
        {
            if (int.TryParse(aa, out int ab))
                return ab;
            return null;
        }

        protected DateTime ParseDate(string aa)
        {
            // The Now initializer is always overwritten by TryParse. On failure the result is
            // DateTime.MinValue, not the current time.
            DateTime ab = DateTime.Now;
            DateTime.TryParse(aa, out ab);
            return ab;
        }

        protected DateTime? TryParseDate(string aa)
        {
            if (DateTime.TryParse(aa, out DateTime ab))
                return ab;
            return null;
        }

        protected string ToText(object aa)
        {
            if (aa != null)
                return aa.ToString();
            return string.Empty;
        }

        protected string FormatDate(DateTime aa)
        {
            // Compares only the date part, so MinValue, as returned by a failed ParseDate, is
            // shown as an empty string.
            if (aa.Date > DateTime.MinValue)
                return aa.Date.ToShortDateString();
            return string.Empty;
        }

        protected string FormatNullableDate(DateTime? aa)
        {
            if (aa.HasValue)
                return FormatDate(aa.Value);
            return string.Empty;
        }
    }
}
