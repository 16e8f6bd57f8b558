using GARTARO.Robot.Денежные_срества;
using System;
using System.Collections.Generic;

namespace GARTARO.Robot
{
    /// <summary>Who set the task and who carries it out, with a comment.</summary>
    public interface IПостановка_задачи
    {
        string Комментарий { get; set; }
        Guid ПостановщикЗадачи { get; set; }
        Guid ОтветственныйЗаВыполнение { get; set; }
    }

    /// <summary>A task of the manager's task front.</summary>
    public interface IЗадача : IПостановка_задачи
    {
        string ЗадачаID { get; set; }
        string ПроцедураID { get; set; }
        DateTime К_сроку { get; set; }
        Статус Статус { get; set; }
        DateTime ДатаРешения { get; set; }
        ТипЗадачи Тип { get; set; }
        string ТипЗадачи { get; set; }
        string Формулировка { get; }
        string КраткаяФормулировка { get; }
        string ОписаниеЗадачи { get; }
    }

    public interface IДля_процедуры { Процедура процедура { get; set; } }

    public interface IДля_собрания { Собрание собрание { get; set; } }

    public interface IДля_кредитора { Кредитор кредитор { get; set; } }

    public interface IДля_требования { Требование требование { get; set; } }

    public interface IДля_инвентаризации { Инвентаризация инвентаризация { get; set; } }

    public interface IДля_торгов { Торги торги { get; set; } }

    public interface IДля_ошибки { string ex { get; set; } }

    public interface IДля_банка
    {
        string Наименование_банка { get; set; }
        string Счет { get; set; }
    }

    public interface IПо_шаблону_исходящего { Исходящее.Шаблон шаблон_исходящего { get; set; } }

    /// <summary>Builds a task of a given type for a procedure.</summary>
    public interface IПостановщик
    {
        IЗадача сформулировать(Type type, string taskType, DateTime date, Процедура proc);
        IЗадача сформулировать(Type type, string taskType, DateTime date, Action<IЗадача> настроить_дополнительно, Процедура proc);
    }

    /// <summary>Plans the task front of the manager's procedures.</summary>
    public interface IПланировщик
    {
        List<IЗадача> Запланировать_фронт_задач(List<IЗадача> managerTaskList, List<Процедура> proc);
        List<IЗадача> Запланировать_фронт_задач(List<IЗадача> managerList, Процедура proc);
        Процедура ПолучитьПроцедуру(Guid manproc_id);
        string Build_timeline(string procedureId);
        List<IЗадача> ВсеЗадачи(Процедура _процедура);
    }

    /// <summary>
    /// What the planner reads of a procedure's case: letters, answers, claims, meetings, EFRSB
    /// messages and the tasks already resolved. The two publication checks give a boolean.
    /// </summary>
    public interface IДела
    {
        Процедура Процедура(string ID);
        Исходящее Исходящее(string ID);
        IEnumerable<Исходящее> ВсеИсходящие(string manproc_id, string type);
        IEnumerable<Исходящее> ВсеУведомления(string procedure, string type);
        Ответ ОтветНа(string requestID);
        IEnumerable<Ответ> ВсеВходящие(string procedureID, string type = null);
        IEnumerable<Публикация> ВсеПубликации(string procedureID);
        Кредитор Кредитор(string ID);
        IEnumerable<Требование> ВсеТребования(string procedureID, bool? included = null);
        IEnumerable<Собрание> ВсеСобрания(string procedureID);
        Собрание ПоследнееСобрание(string procedureID);
        IEnumerable<Счет> ВсеСчета(string procedureID);
        IEnumerable<Торги> ВсеТорги(string procedureID);
        IEnumerable<Анализ> ВсеАнализы(string procedureID);
        IEnumerable<Инвентаризация> ВсеИнвентаризации(string procedureID);
        IЗадача Задача_решена(IЗадача задача);
        List<IЗадача> ВсеПропущенныеЗадачи(string procedureID);
        dynamic ПроверитьДатуПубликацииКоммерсанта(string manProcId);
        dynamic ПроверитьДатуПубликацииЕфрсб(string manProcId);
        IEnumerable<Efrsb_message_record> ВсеЕфрсбСообщения(string debtorId);
        Efrsb_message_record ПолучитьЕфрсбСообщение(string debtorId, string type);
    }

    /// <summary>Records what the manager decided about a task.</summary>
    public interface IРегистратор_изменений
    {
        void Зарегистрировать_решение(IЗадача задача, string taskType);
    }

    /// <summary>The manager's open procedures, readable and recordable.</summary>
    public interface IДела_в_работе : IДела, IРегистратор_изменений
    {
        List<Процедура> ВсеПроцедуры();
    }

    /// <summary>Balances of the accounting groups.</summary>
    public interface IРасчёты
    {
        decimal ТекущееСальдо(IДела дела, string manproc_id, Учётная_группа учетнаяГруппа);
    }

    /// <summary>Ids for new records, replaceable in tests.</summary>
    public interface IGuidProvider
    {
        Guid New { get; }
    }

    /// <summary>The letters of a procedure made from one template.</summary>
    public static class Дела
    {
        public static IEnumerable<Исходящее> ВсеИсходящие(IДела дела, Процедура процедура, Исходящее.Шаблон шаблон)
            => дела.ВсеИсходящие(процедура.ID, шаблон.Тип);
    }
}
