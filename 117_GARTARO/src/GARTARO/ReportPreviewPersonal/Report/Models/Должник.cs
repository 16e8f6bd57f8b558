using log4net;
using Newtonsoft.Json;
using OBVEVO.Data.BO;

namespace GARTARO.ReportPreviewPersonal.Report.Models
{
    /// <summary>
    /// ДОЛЖНИК
    /// </summary>
    public class Должник
    {
        /// <summary>
        /// Наименование_должника
        /// </summary>
        public string Наименование { get => _Наименование; set => _Наименование = value; } private string _Наименование { get; set; }

        /// <summary>
        /// Сокращенное_наименование_должника
        /// </summary>
        public string Сокращенное_наименование { get => _Сокращенное_наименование; set => _Сокращенное_наименование = value; } private string _Сокращенное_наименование { get; set; }

        /// <summary>
        /// ИНН_должника
        /// </summary>
        public string ИНН { get => _ИНН; set => _ИНН = value; } private string _ИНН { get; set; }

        /// <summary>
        /// ОКВЭД
        /// </summary>
        public string ОКВЭД { get => _ОКВЭД; set => _ОКВЭД = value; }  private string _ОКВЭД { get; set; }

        /// <summary>
        /// Категория_должника
        /// </summary>
        public string Категория { get => _Категория; set => _Категория = value; }  private string _Категория { get; set; }
         
        /// <summary>
        /// Юридический_адрес
        /// </summary>
        public string Юридический_адрес { get => _Юридический_адрес; set => _Юридический_адрес = value; } private string _Юридический_адрес { get; set; }

        /// <summary>
        /// Почтовый_адрес
        /// </summary>
        public string Почтовый_адрес { get => _Почтовый_адрес; set => _Почтовый_адрес = value; } private string _Почтовый_адрес { get; set; }

        /// <summary>
        /// НаименованиеРод
        /// </summary>
        public string НаименованиеРод { get => _НаименованиеРод; set => _НаименованиеРод = value; } private string _НаименованиеРод { get; set; }

        /// <summary>
        /// Наименование_должника_без_предыдущего_ФИО
        /// </summary>
        public string Наименование_без_предыдущего_ФИО { get => _Наименование_без_предыдущего_ФИО; set => _Наименование_без_предыдущего_ФИО = value; } private string _Наименование_без_предыдущего_ФИО { get; set; }

        /// <summary>
        /// Дата_рождения
        /// </summary>
        public string Дата_рождения { get => _Дата_рождения; set => _Дата_рождения = value; } private string _Дата_рождения { get; set; }

        /// <summary>
        /// Место_рождения
        /// </summary>
        public string Место_рождения { get => _Место_рождения; set => _Место_рождения = value; } private string _Место_рождения { get; set; }

        /// <summary>
        /// СНИЛС
        /// </summary>
        public string СНИЛС { get => _СНИЛС; set => _СНИЛС = value; } private string _СНИЛС { get; set; }

        /// <summary>
        /// Индивидуальный_предприниматель
        /// </summary>
        public bool Индивидуальный_предприниматель { get => _Индивидуальный_предприниматель; set => _Индивидуальный_предприниматель = value; } private bool _Индивидуальный_предприниматель { get; set; }

        /// <summary>
        /// ОГРНИП
        /// </summary>
        public string ОГРНИП { get => _ОГРНИП; set => _ОГРНИП = value; } private string _ОГРНИП { get; set; }

        /// <summary>
        /// Банковские_карты_должника
        /// </summary>
        public Карта[] Банковские_карты_должника { get => _Банковские_карты_должника; set => _Банковские_карты_должника = value; } private Карта[] _Банковские_карты_должника { get; set; }

        /// <summary>
        /// Счета_должника
        /// </summary>
        public Счет[] Счета_должника { get => _Счета_должника; set => _Счета_должника = value; } private Счет[] _Счета_должника { get; set; }

        /// <summary>
        /// Супруги
        /// </summary>
        public Супруг[] Супруги { get => _Супруги; set => _Супруги = value; } private Супруг[] _Супруги { get; set; }

        /// <summary>
        /// Дети
        /// </summary>
        public Ребёнок[] Дети { get => _Дети; set => _Дети = value; } private Ребёнок[] _Дети { get; set; }

        /// <summary>
        /// Предыдущие_ФИО
        /// </summary>
        public ФИО[] Предыдущие_ФИО { get => _Предыдущие_ФИО; set => _Предыдущие_ФИО = value; } private ФИО[] _Предыдущие_ФИО { get; set; }

        /// <summary>
        /// Адрес_регистрации_по_месту_жительства
        /// </summary>
        public Адрес Адрес_регистрации_по_месту_жительства { get => _Адрес_регистрации_по_месту_жительства; set => _Адрес_регистрации_по_месту_жительства = value; } private Адрес _Адрес_регистрации_по_месту_жительства { get; set; }

        /// <summary>
        /// Адрес_фактический
        /// </summary>
        public Адрес Адрес_фактический { get => _Адрес_фактический; set => _Адрес_фактический = value; } private Адрес _Адрес_фактический { get; set; }

        /// <summary>
        /// Снят_с_регистрации_в_связи_со_смертью
        /// </summary>
        public bool Снят_с_регистрации_в_связи_со_смертью { get => _Снят_с_регистрации_в_связи_со_смертью; set => _Снят_с_регистрации_в_связи_со_смертью = value; } private bool _Снят_с_регистрации_в_связи_со_смертью { get; set; }



        /// <summary>
        /// Пол_должника
        /// </summary>
        public bool Пол_должника { get => _Пол_должника; set => _Пол_должника = value; } private bool _Пол_должника { get; set; }
    }
}
