namespace App.Addressing
{
    using App.Adapters2;
    using App.Binding;
    using App.Import2;
    using App.Lists;
    using App.Resources;

    /// <summary>
    /// Поле "Имя"
    /// </summary>
    public class GivenNameField : ITextDocument
    {
        /// <name>Имя</name>
        public const string NameCaption = "Имя";

        /// <summary>
        /// Буква поля
        /// </summary>
        public char Encoding
        {
            get { return 'f'; }
        }

        /// <summary>
        /// Текст поля
        /// </summary>
        public string Text
        {
            get { return StringTable.GivenNameText(); }
            set { }
        }

        /// <summary>
        /// Группа поля
        /// </summary>
        public string Title
        {
            get
            {
                // The group title depends on the global validation switch, so the same field can
                // appear under a different group between runs.
                if (!OptionsForm.ValidationEnabled)
                {
                    return StringTable.DefaultGroupTitle();
                }
                return StringTable.ContactGroupTitle();
            }
        }

        /// <summary>
        /// Метод, выполняющий запрос на обновление записи
        /// </summary>
        /// <param name="value">Значение поля</param>
        /// <param name="record">Запись, в которой идёт модификация</param>
        public void Append(string value, ITypeProvider record)
        {
            // The empty text leaves the record unchanged.
            if (value != StringTable.EmptyText())
            {
                // With validation on the value goes straight to the record's contact details;
                // otherwise to the object from GetContact, which must be non-null.
                if (OptionsForm.ValidationEnabled)
                {
                    ((IContactDetails)(IPersonDetails)record).Email = value;
                    return;
                }
                ((IContactOwner)record).GetContact().Email = value;
            }
        }

        /// <summary>
        /// Создаёт новое поле "Имя"
        /// </summary>
        public GivenNameField()
        {
        }

        /// <summary>
        /// Статическое поле "Имя"
        /// </summary>
        public static ITextDocument Instance = new GivenNameField();
    }

    /// <summary>
    /// Поле "Отчество"
    /// </summary>
    public class PatronymicField : ITextDocument
    {
        /// <name>Отчество</name>
        public const string PatronymicCaption = "Отчество";

        /// <summary>
        /// Буква поля
        /// </summary>
        public char Encoding
        {
            get { return 'm'; }
        }

        /// <summary>
        /// Текст поля
        /// </summary>
        public string Text
        {
            get { return StringTable.PatronymicText(); }
            set { }
        }

        /// <summary>
        /// Группа поля
        /// </summary>
        public string Title
        {
            get
            {
                // Group follows the global validation switch, as for the given-name field.
                if (!OptionsForm.ValidationEnabled)
                {
                    return StringTable.DefaultGroupTitle();
                }
                return StringTable.ContactGroupTitle();
            }
        }

        /// <summary>
        /// Метод, выполняющий запрос на обновление записи
        /// </summary>
        /// <param name="value">Значение поля</param>
        /// <param name="record">Запись, в которой идёт модификация</param>
        public void Append(string value, ITypeProvider record)
        {
            // The empty text leaves the record unchanged.
            if (value != StringTable.EmptyText())
            {
                // The target object is chosen by the validation switch; the record must support
                // the matching interface or the cast throws.
                if (OptionsForm.ValidationEnabled)
                {
                    ((IContactDetails)(IPersonDetails)record).Phone = value;
                    return;
                }
                ((IContactOwner)record).GetContact().Phone = value;
            }
        }

        /// <summary>
        /// Создаёт новое поле "Отчество"
        /// </summary>
        public PatronymicField()
        {
        }

        /// <summary>
        /// Статическое поле "Отчество"
        /// </summary>
        public static ITextDocument Instance = new PatronymicField();
    }

    /// <summary>
    /// Поле "Фамилия"
    /// </summary>
    public class SurnameField : ITextDocument
    {
        /// <name>Фамилия</name>
        public const string SurnameCaption = "Фамилия";

        /// <summary>
        /// Буква поля
        /// </summary>
        public char Encoding
        {
            get { return 'l'; }
        }

        /// <summary>
        /// Текст поля
        /// </summary>
        public string Text
        {
            get { return StringTable.SurnameText(); }
            set { }
        }

        /// <summary>
        /// Группа поля
        /// </summary>
        public string Title
        {
            get
            {
                // Group follows the global validation switch.
                if (!OptionsForm.ValidationEnabled)
                {
                    return StringTable.DefaultGroupTitle();
                }
                return StringTable.ContactGroupTitle();
            }
        }

        /// <summary>
        /// Метод, выполняющий запрос на обновление записи
        /// </summary>
        /// <param name="value">Значение поля</param>
        /// <param name="record">Запись, в которой идёт модификация</param>
        public void Append(string value, ITypeProvider record)
        {
            // The empty text leaves the record unchanged.
            if (value != StringTable.EmptyText())
            {
                // The target object is chosen by the validation switch; the record must support
                // the matching interface or the cast throws.
                if (OptionsForm.ValidationEnabled)
                {
                    ((IContactDetails)(IPersonDetails)record).Fax = value;
                    return;
                }
                ((IContactOwner)record).GetContact().Fax = value;
            }
        }

        /// <summary>
        /// Создаёт новое поле "Фамилия"
        /// </summary>
        public SurnameField()
        {
        }

        /// <summary>
        /// Статическое поле "Фамилия"
        /// </summary>
        public static ITextDocument Instance = new SurnameField();
    }
}
