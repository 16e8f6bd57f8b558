using System;
using System.Collections.Generic;
using System.Xml;
using System.Xml.Serialization;
using System.Xml.Schema;
using OBVEVO.DataExchange.Xml;

namespace OBVEVO.CaseBook.Report.Xml
{
    public class ДатыСудебногоДела
    {
        public string Принято_заявление { get; set; }
        public string Введена_процедура { get; set; }
        public string Резолютивная_часть { get; set; }
        /// <summary>
        /// This is kept separate from the main resolution date. The two can differ when the
        /// practitioner is appointed by a later act.
        /// </summary>
        public string Резолютивная_часть_ау { get; set; }
        public string Назначен_АУ { get; set; }
        public string Конец { get; set; }
        public string Продлена_до { get; set; }
        /// <summary>
        /// Each extension records both the court act date and the new end date. Продлена_до alone
        /// keeps only the latest one.
        /// </summary>
        public Продление[] История_продлений_процедуры { get; set; }
    }

    public class Продление
    {
        public string Дата_судебного_акта { get; set; }
        public string Дата_продления { get; set; }
    }

    public class Специалист
    {
        public string Тип { get; set; }
        public string Наименование { get; set; }
        public string ИНН { get; set; }
        public string Аккредитация { get; set; }
        public ДоговорСпециалиста Договор { get; set; }
        public ПлатежнаяИнформация Оплата { get; set; }
        public string Вид_расходов { get; set; }
    }

    /// <summary>
    /// The string Договор and Оплата hide the typed base members of the same names. Code that holds
    /// this object as Специалист sees the base objects, not these strings. Serializing both under
    /// one element name can conflict.
    /// </summary>
    public class SpecialistForPreview : Специалист
    {
        public string Договор { get; set; }
        public string Оплата { get; set; }
        public ДопСоглашение[] Доп_соглашения { get; set; }

    }

    public class ДоговорСпециалиста
    {
        public string Наименование { get; set; }
        public string Номер { get; set; }
        public string Дата { get; set; }
        public СрокиПоДоговру Срок { get; set; }
    }

    public class ДопСоглашение
    {
        public string Наименование { get; set; }
        public string Оплата { get; set; }
    }

    public class СрокиПоДоговру
    {
        public string Начало { get; set; }
        public ЗавершениеДоговора Конец { get; set; }
    }

    public class ЗавершениеДоговора
    {
        public string Дата { get; set; }
        public string Событие { get; set; }
    }

    public class ПлатежнаяИнформация
    {
        public string Размер { get; set; }
        public string Вид_начисления { get; set; }
        public string Источник { get; set; }
    }

    public class Жалоба
    {
        public string Документ_по_итогам { get; set; }
        public string Заявитель { get; set; }
        public string Содержание { get; set; }
        public string Квалификация { get; set; }
        public РассмотревшаяОрганизация Рассмотрение { get; set; }
        public string Сведения_о_пересмотре { get; set; }
    }

    public class РассмотревшаяОрганизация
    {
        public string Организация { get; set; }
        public string Дата { get; set; }
        public string Решение { get; set; }
    }

    public class Группа_мер
    {
        public string Наименование { get; set; }
        public Мера[] Меры_в_группе { get; set; }
    }

    public class Мера
    {
        /// <summary>
        /// Both the action and its outcome use the same text-plus-date shape.
        /// </summary>
        public Результат Предпринято { get; set; }
        public Результат Результат { get; set; }
    }

    public class Результат
    {
        public string Текстом { get; set; }
        public string Дата { get; set; }
    }

    public class Реестр
    {
        public string ФИО { get; set; }
        public string Адрес { get; set; }
        public string Номер_договора { get; set; }
        public string Дата_договора { get; set; }
        public Страхование Страхование { get; set; }
    }

    public class Группа_расходов
    {
        public string Вид { get; set; }
        public Расход[] Расходы_группы { get; set; }
    }

    public class Расход
    {
        public Получатель Получатель { get; set; }
        public string Цель { get; set; }
        public string Номер { get; set; }
        public string Сумма { get; set; }
        public ДатаНомер Собрание { get; set; }
    }

    public class Получатель
    {
        public string Наименование { get; set; }
        public string ИНН { get; set; }
    }

    public class ДатаНомер
    {
        public string Дата { get; set; }
        public string Номер { get; set; }
    }

    public class КонкурснаяМасса
    {
        public Внеоборотные_активы Внеоборотные_активы { get; set; }
        public Оборотные_активы Оборотные_активы { get; set; }
        /// <summary>
        /// Holds the total for the whole estate. It is not computed from the parts here, so whoever
        /// fills it must keep it consistent with them.
        /// </summary>
        public Включается_Исключается Всего_имущества { get; set; }
    }

    public class Внеоборотные_активы
    {
        /// <summary>
        /// Each level carries its own included and excluded totals next to the detailed lines below
        /// it. Nothing here keeps them summed.
        /// </summary>
        public Стоимость Включается { get; set; }
        public Стоимость Исключается { get; set; }

        public Основные_средства Основные_средства { get; set; }
        public Включается_Исключается Нематериальные_активы { get; set; }
        public Включается_Исключается Незавершенное_строительство { get; set; }
        public Включается_Исключается Долгосрочные_финансовые_вложения { get; set; }
        public Включается_Исключается Прочие_внеоборотные_активы { get; set; }
    }

    public class Основные_средства
    {
        public Стоимость Включается { get; set; }
        public Стоимость Исключается { get; set; }


        public Включается_Исключается Здания { get; set; }
        public Включается_Исключается Сооружения { get; set; }
        public Включается_Исключается Транспортные_средства { get; set; }
        public Включается_Исключается Машины_оборудования { get; set; }
        public Включается_Исключается Прочие { get; set; }
        public Включается_Исключается Земельный_участок { get; set; }
        public Включается_Исключается Изолированное_помещение { get; set; }
    }

    public class Оборотные_активы
    {
        public Стоимость Включается { get; set; }
        public Стоимость Исключается { get; set; }

        public Запасы Запасы { get; set; }
        public Включается_Исключается Денежные_средства { get; set; }
        public Включается_Исключается НДС { get; set; }
        public Включается_Исключается Дебиторская_задолженность { get; set; }
        public Включается_Исключается Краткосрочные_финансовые_вложения { get; set; }
        public Включается_Исключается Прочие_оборотные_активы { get; set; }
    }

    public class Запасы
    {
        public Стоимость Включается { get; set; }
        public Стоимость Исключается { get; set; }

        public Включается_Исключается Незавершенное_производство { get; set; }
        public Включается_Исключается Готовая_продукция { get; set; }
    }

    public class Включается_Исключается
    {
        public Стоимость Включается { get; set; }
        public Стоимость Исключается { get; set; }
    }

    /// <summary>
    /// These are plain doubles, so a missing element reads as 0. A zero value cannot be told apart
    /// from one that was never given.
    /// </summary>
    public class Стоимость
    {
        public double Балансовая_стоимость { get; set; }
        public double Рыночная_стоимость { get; set; }
    }

    public class Поступление
    {
        public string Источник { get; set; }
        public string Дата { get; set; }
        public string Сумма { get; set; }
    }

    public class Задолженность
    {
        public Дебитор Дебитор { get; set; }
        public Предьявлена Предьявлена { get; set; }
    }

    public class Дебитор
    {
        public string Наименование { get; set; }
        public string ИНН { get; set; }
    }

    public class Предьявлена
    {
        public string Сумма { get; set; }
        /// <summary>
        /// The share is kept as text, so no numeric range is enforced here.
        /// </summary>
        public string Доля_в_общей_задолженности { get; set; }
        public string Получено_от_взыскания { get; set; }
    }

    public class Работники
    {
        public string Дата_уведомления { get; set; }
        public Работник[] Работающие { get; set; }
        public Работник[] Уволенные { get; set; }
    }

    public class Работник
    {
        public string ФИО { get; set; }
        public string Должность { get; set; }
        public string Дата_приказа_об_увольнении { get; set; }
    }

    public class Субсидиарка
    {
        public string Лицо { get; set; }
        public string Дата_требований { get; set; }
        public string Сумма_требований { get; set; }
        public string Результат { get; set; }
    }

    public class Финанализ
    {
        public string Анализ_деятельности { get; set; }
        public string Анилиз_документов { get; set; }
        public string Инвентаризация_имущества { get; set; }
        public string Балансовая_стоимость_имущества { get; set; }
        public string Рыночная_стоимость_имущества { get; set; }
        public string Выявление_преднамеренного_фиктивного_банкротства { get; set; }

        public РезультатыФинанализа Результаты { get; set; }
    }

    public class РезультатыФинанализа
    {
        public string Покрытие_расходов { get; set; }
        public string Восстановить_платежеспособность { get; set; }

        public Ходатайствовать Ходатайствовать { get; set; }
    }

    public class Ходатайствовать
    {
        public string Введение_процедуры { get; set; }
        public string Источник_покрытия_расходов { get; set; }
    }

    public class Собрание
       {
        public Первое_собрание Первое_собрание { get; set; }
        public Участники Участники { get; set; }
        public string Сумма_требований { get; set; }
        /// <summary>
        /// Holds numeric codes for the agenda items rather than text.
        /// </summary>
        public int[] Повестка_дня { get; set; }
    }

    public class Первое_собрание
    {
        public string Дата { get; set; }
        public string Номер { get; set; }
    }

    public class Участники
    {
        public string Количество { get; set; }
        public string Количество_с_правом_голоса { get; set; }
    }

    public class AppealsJson
    {
        public string СведенияОЗаявителе { get; set; }
        public string СодержаниеЖалобы { get; set; }
        public string Статья { get; set; }
        public string СведенияОРассмотрении { get; set; }
        public string ДатаРассмотрения { get; set; }
        public string НомерДокументаПоИтогам { get; set; }
        public string ПриятоеРешение { get; set; }
        public string СведенияОПересмотре { get; set; }
    }

    public class Информация_о_формировании_реестра
    {
        public Информация_о_публикации Публикация { get; set; }
        public String Уведомление_кредиторов { get; set; }
        public String Дата_закрытия_реестра { get; set; }
        public int Всего_рассмотрено_заявленных_требований { get; set; }
        public int Заявлено_и_рассмотрено_возражений { get; set; }
        public int Принято_решений_о_включении { get; set; }
        public int Принято_решений_об_отказе { get; set; }
        public int Количество_кредиторов_включенных_в_реестр { get; set; }
        /// <summary>
        /// Uses decimal, unlike the double sums elsewhere, so the total keeps exact kopecks.
        /// </summary>
        public decimal Общая_сумма_требований { get; set; }

    }

    public class Информация_о_публикации
    {
        public String Название_газеты { get; set; }
        public String Номер_газеты { get; set; }
        public String Номер_объявления { get; set; }
        public String Дата_объявлениея { get; set; }
        public String Номер_публикации_ЕФРСБ { get; set; }
        public String Дата_объявления_ЕФРСБ { get; set; }
    }

    public class Информация_о_плане_реструктуризации
    {
        public Информация_о_требовании[] Список_требований { get; set; }
        public bool План_утвержден { get; set; }
    }

    public class Информация_о_требовании
    {
        /// <summary>
        /// Together with Часть_очереди, this identifies the priority group and its part within that
        /// group.
        /// </summary>
        public int Номер_очереди { get; set; }
        public int Часть_очереди { get; set; }
        public String Наименование_кредитора { get; set; }
        public double Сумма_требования { get; set; }
        public double Сумма_погашения { get; set; }
        /// <summary>
        /// A null date means no repayment is planned or made. The planned and actual dates are
        /// independent, and either may be set alone.
        /// </summary>
        public DateTime? Плановая_дата_погашения { get; set; }
        public DateTime? Фактическая_дата_погашения { get; set; }
    }

    public class Информация_о_мере
    {
        public DateTime? Дата_принятой_меры { get; set; }
        public string Вид_меры { get; set; }
        public String Принятая_мера { get; set; }
        public String Результат { get; set; }
    }
}
