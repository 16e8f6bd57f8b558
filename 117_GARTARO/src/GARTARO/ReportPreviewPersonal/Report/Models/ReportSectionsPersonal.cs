using Newtonsoft.Json;
using OBVEVO.Domain.Converters.JsonConverters;
using System;

namespace GARTARO.ReportPreviewPersonal.Report.Models
{
    // The individuals' report sections that hold this report's own element classes (Вопрос_собрания,
    // ТекущиеТребованияОчередь, ТребованиеКредитора, ДоговорСпециалиста, ПлатежнаяИнформация,
    // ДатыСудебногоДела).

    public class Собрание
    {
        public string ЕФРСБ_Публикация { get; set; }
        public string ЕФРСБ_Решение { get; set; }
        public string ИмяДолжника { get; set; }
        public string ЕФРСБ_НомерСообщения { get; set; }
        public string ЕФРСБ_НомерСообщенияРезультат { get; set; }
        public bool Заочная { get; set; }
        public string Дата { get; set; }
        public string Дата_номер_протокола { get; set; }
        public string Количество_участников { get; set; }
        public string Количество_участников_голос { get; set; }
        public string Сумма_требований { get; set; }
        public bool Не_состоялось { get; set; }
        public bool Первое_собрание { get; set; }
        public string Номер_газеты { get; set; }
        public string Номер_объявления { get; set; }
        public string Дата_публикации_объявления { get; set; }
        public Вопрос_собрания[] Основные_вопросы { get; set; }
        public Вопрос_собрания[] Дополнительные_вопросы { get; set; }
        public string Cозвано_по_инициативе { get; set; }
        public bool Повторное_собрание { get; set; }
        public bool Отображается_в_таблице_4_2 { get; set; }
    }

    public class Собрания
    {
        public Собрание[] Собрания_кредиторов { get; set; }
        public Собрание[] Собрания_работников { get; set; }
        public Собрание[] Собрания_комитета { get; set; }
        public Собрание[] Собрания_участников_строительства { get; set; }
    }

    public class Специалист
    {
        public string Тип { get; set; }
        public string Наименование { get; set; }
        public string ИНН { get; set; }
        public string Аккредитация { get; set; }
        public string Характер_услуг { get; set; }
        public ДоговорСпециалиста Договор { get; set; }
        public ПлатежнаяИнформация Оплата { get; set; }
        public string Вид_расходов { get; set; }
        public string Дата_судебного_акта { get; set; }
        public bool Признак_физического_лица { get; set; }
    }

    public class СудебноеДело
    {
        public string Суд { get; set; }
        public string Номер { get; set; }
        public ДатыСудебногоДела Даты { get; set; }
        public string Основание { get; set; }
        public string ОснованиеРод { get; set; }
        public bool Признак_заявитель_должник { get; set; }
    }

    public class СведенияОТекущихТребованияхКредиторов
    {
        public ТекущиеТребованияОчередь[] Текущие_требования_очереди { get; set; }
    }

    public class СведенияОРеестреТребованийКредиторов
    {
        public ТребованиеКредитора[] Список_требований_кредиторов { get; set; }
    }

    public class СведенияОФинансовомАнализе
    {
        public СведенияОФинансовомАнализеИнфо Анализа_финансового_состояния { get; set; }
        public string Сведения_о_возможности_восстановления_платежеспособности_должника { get; set; }
        public string Сведения_о_платежеспособности_должника { get; set; }
        public string Сведения_о_достаточности_имущества_для_выплат_финансовому_управляющему { get; set; }
        public string Сведения_о_вознагражении_финансовому_управляющему { get; set; }
        public СведенияОФинансовомАнализеИнфо Выявление_признаков_преднамеренного_банкротства { get; set; }
        public СведенияОФинансовомАнализеИнфо Выявление_признаков_фиктивного_банкротства { get; set; }
    }

    public class СведенияОФинансовомАнализеИнфо
    {
        public bool Проведено { get; set; }

        [JsonConverter(typeof(DateConverter))]
        public DateTime? Дата { get; set; }

        public string Дополнительная_информация { get; set; }
    }

    public class СведенияОбОставлении
    {
        public bool ОбъектОставленЗаЗалоговымКредитором { get; set; }
        public string Основание { get; set; } = string.Empty;
        public string НаименованиеКредитора { get; set; } = string.Empty;
        public string Цена { get; set; } = string.Empty;
    }

    // The citizen's property values: the individuals' data collection leaves a value unset (null) where
    // neither the manager nor the appraiser gave one and sums them null-aware, unlike
    // GARTARO.Data.CS's classes of the same name.
    public class СтоимостьОбъектаИГ
    {
        public double? Стоимость_от_АУ { get; set; }
        public double? Стоимость_от_оценщика { get; set; }
    }

    public class СведенияОСтоимостиИГ
    {
        public string Валюта { get; set; }
        public СтоимостьОбъектаИГ Включается { get; set; }
        public СтоимостьОбъектаИГ Исключается { get; set; }
    }
}
