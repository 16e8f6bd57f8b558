using System;
using System.Collections.Generic;
using System.Web.Script.Serialization;
using System.Windows.Forms;
using OBVEVO.Domain.Converters;

namespace OBVEVO.Domain.FA
{
/// <summary>
/// Результаты работы с ЕФРСБ, то, что нужно извлечь и как интерпретировать
/// </summary>
public class Результаты
{
    /// <summary>
    /// Ordered from "must ask the user" to "nothing to do". Уточнить_действие never downgrades a
    /// confirm result.
    /// </summary>
    public enum после_анализа
    {
        /// <summary>
        /// сохранить после подтверждения пользователем
        /// </summary>
        сохранить_после_подтверждения,
        /// <summary>
        /// сохранить безо всяких подтверждений
        /// </summary>
        сохранить_без_подтверждения,
        /// <summary>
        /// не сохранять (неизменение результатов)
        /// </summary>
        не_сохранять,
    }

    /// <summary>
    /// средства должника на покрытие расходов, связанных с проведением процедуры
    /// </summary>
    public Средств средств;
    /// <summary>
    /// действия по восстановлению платёжеспособности должника
    /// </summary>
    public Восстановить восстановить;
    /// <summary>
    /// должником подано или должны быть поданы ходатайства о введении другой процедуры
    /// </summary>
    public Ходатайствовать ходатайствовать;
    /// <summary>
    /// за счёт каких средств рассчитываться
    /// </summary>
    public Источник источник;
    /// <summary>
    /// тип процедуры, на которую должны переходить, при наличии достаточного количества средтсв
    /// </summary>
    public Тип_процедуры перейти_к;
    /// <summary>
    /// текст для ситуации, когда вознаграждение рассчитывается за счёт "Указать, за счет каких средств будет рассчитываться вознаграждение арбитражного управляющего"
    /// </summary>
    public string другой_источник;

    /// <summary>
    /// Значение типа процедуры по названию
    /// </summary>
    /// <param name="name">Полное название процедуры ("Наблюдение", "Конкурсное производство", "Реструктуризация долгов", "Реализация имущества", "Внешнее управление")</param>
    /// <returns>Возвращает значение типа процедуры, соответствующее её названию; если процедура не определена, возвращает ``Тип_процедуры.Неопределено``</returns>
    public static Тип_процедуры По_названию(string name) => name switch
    {
        "Наблюдение" => Тип_процедуры.Н,
        "Конкурсное производство" => Тип_процедуры.КП,
        "Реструктуризация долгов" => Тип_процедуры.РД,
        "Реализация имущества" => Тип_процедуры.РИ,
        "Внешнее управление" => Тип_процедуры.ВУ,
        _ => Тип_процедуры.Неопределено,
    };

    /// <summary>
    /// Указание значений по умолчанию для заданного типа процедуры
    /// </summary>
    /// <param name="тип">Тип процедуры (``Тип_процедуры``) для которой будут выставлены значения по умолчанию</param>
    public void Указать_по_умолчанию_для_процедуры(Тип_процедуры тип)
    {
        // Each field is set before перейти_к. If Следующая_процедура throws for an unknown type,
        // the other fields are already overwritten.
        средств = Средств.Достаточно;
        восстановить = Восстановить.Невозможно;
        ходатайствовать = Ходатайствовать.О_переходе_к_процедуре;
        источник = Источник.Неопределено;
        // Set to an empty string rather than null, so that Что_после_анализа treats it as "no
        // value".
        другой_источник = "";
        перейти_к = Следующая_процедура(тип);
    }

    /// <summary>
    /// Копировать значения
    /// </summary>
    /// <param name="from">Источник</param>
    /// <param name="to">Цель</param>
    public static void CopyFromTo(Результаты from, Результаты to)
    {
        // Copies field by field; none of the fields refers to shared mutable state, so the two
        // objects stay independent afterwards.
        to.средств  = from.средств;
        to.восстановить = from.восстановить;
        to.ходатайствовать = from.ходатайствовать;
        to.источник = from.источник;
        to.другой_источник = from.другой_источник;
        to.перейти_к = from.перейти_к;
    }

    /// <summary>
    /// Следующая процедура по умолчанию, для переданного типа текущей
    /// </summary>
    /// <param name="тип">Тип процедуры (``Тип_процедуры``) для которой выбирается по умолчанию следующяя</param>
    /// <returns>Возвращает значение по умолчанию для следующей процедуры (``Тип_процедуры``)</returns>
    public static Тип_процедуры Следующая_процедура(Тип_процедуры тип)
    {
        // Supervision and external management lead to КП. Debt restructuring leads to РИ. КП and
        // РИ map to themselves.
        switch (тип)
        {
            case Тип_процедуры.Н:  return Тип_процедуры.КП;
            case Тип_процедуры.КП: return Тип_процедуры.КП;
            case Тип_процедуры.РД: return Тип_процедуры.РИ;
            case Тип_процедуры.РИ: return Тип_процедуры.РИ;
            case Тип_процедуры.ВУ: return Тип_процедуры.КП;
        }

        // Reached for Неопределено and for any value not listed above.
        throw new Exception(String.Format("неизвестный тип процедуры {0}", тип));
    }

    /// <summary>
    /// If the report field was empty and nothing so far needs confirming, the change can be saved
    /// silently. Overwriting an existing value, or an earlier confirm, always gives
    /// сохранить_после_подтверждения.
    /// </summary>
    private static после_анализа Уточнить_действие(bool _CourtHearingTime, после_анализа b)
    {
        if (_CourtHearingTime == false && b != после_анализа.сохранить_после_подтверждения)
        {
            return после_анализа.сохранить_без_подтверждения;
        }
        else
        {
            return после_анализа.сохранить_после_подтверждения;
        }
    }


    /// <summary>
    /// Что делать после анализа полей '.Результаты' приходящих из анализа с имеющимися в арбитражном управлящем Результатов
    /// </summary>
    /// <param name="из_анализа">Результаты из анализа, пришедшие из анализируемого документа</param>
    /// <param name="для_отчёта">Результат, который должен быть использован при дальнейшем взаимодействии с пользователем</param>
    public static после_анализа Что_после_анализа(Результаты из_анализа, Результаты для_отчёта)
    {
        // Starts at не_сохранять, so the result stays that way when no field changes.
        после_анализа r = после_анализа.не_сохранять;
        // A value from the analysis is taken only when it is defined and differs from the report.
        // Example: an undefined report field filled from the analysis gives
        // сохранить_без_подтверждения. If the report held Достаточно and the analysis holds a
        // different defined value, the result is a confirm.
        if (из_анализа.средств != для_отчёта.средств && из_анализа.средств != Средств.Неопределено)
        {
            r = Уточнить_действие(для_отчёта.средств != Средств.Неопределено, r);
            // The report object is changed here, before the user confirms anything. Callers
            // wanting to roll back need their own copy, made for example with CopyFromTo.
            для_отчёта.средств = из_анализа.средств;
        }
        if (из_анализа.восстановить != для_отчёта.восстановить && из_анализа.восстановить != Восстановить.Неопределено)
        {
            r = Уточнить_действие(для_отчёта.восстановить != Восстановить.Неопределено, r);
            для_отчёта.восстановить = из_анализа.восстановить;
        }
        if (из_анализа.ходатайствовать != для_отчёта.ходатайствовать && из_анализа.ходатайствовать != Ходатайствовать.Неопределено)
        {
            r = Уточнить_действие(для_отчёта.ходатайствовать != Ходатайствовать.Неопределено, r);
            для_отчёта.ходатайствовать = из_анализа.ходатайствовать;
        }
        if (из_анализа.источник != для_отчёта.источник && из_анализа.источник != Источник.Неопределено)
        {
            r = Уточнить_действие(для_отчёта.источник != Источник.Неопределено, r);
            для_отчёта.источник = из_анализа.источник;
        }
        if (из_анализа.перейти_к != для_отчёта.перейти_к && из_анализа.перейти_к != Тип_процедуры.Неопределено)
        {
            r = Уточнить_действие(для_отчёта.перейти_к != Тип_процедуры.Неопределено, r);
            для_отчёта.перейти_к = из_анализа.перейти_к;
        }
        // An empty or null incoming text never clears an existing one. A null and an empty report
        // value both count as "no value".
        if (из_анализа.другой_источник != для_отчёта.другой_источник && !String.IsNullOrEmpty(из_анализа.другой_источник))
        {
            r = Уточнить_действие(!String.IsNullOrEmpty(для_отчёта.другой_источник), r);
            для_отчёта.другой_источник = из_анализа.другой_источник;
        }
        return r;
    }

    /// <summary>
    /// Проверка Результаты на валидность
    /// </summary>
    /// <returns>Возвращает ``true``, если базовая проверка валидности пройдена, в противном случае - ``false``</returns>
    public bool Valid()
    {
        // Every enum must be defined. When the debtor's funds are not the source, the other-source
        // text is required as well. перейти_к is not checked.
        return средств != Средств.Неопределено &&
               восстановить != Восстановить.Неопределено &&
               ходатайствовать != Ходатайствовать.Неопределено &&
               источник != Источник.Неопределено &&
               ((источник != Источник.Не_средства_должника) ||
               !String.IsNullOrEmpty(другой_источник));
    }

    /// <summary>
    /// Представить результат работы с ЕФРСБ в формате JSON
    /// </summary>
    /// <returns>Возвращает строку с сериализованнными в JSON полями результатов работы с ЕФРСБ</returns>
    public string ToJSON()
    {
        // Enums are written by member name, so renaming a member breaks JSON already stored. A
        // value that is not a defined member is written as null.
        var dict = new Dictionary<string, string>
        {
            { "средств", Enum.GetName(typeof(Средств), средств) },
            { "восстановить", Enum.GetName(typeof(Восстановить), восстановить) },
            { "ходатайствовать", Enum.GetName(typeof(Ходатайствовать), ходатайствовать) },
            { "источник", Enum.GetName(typeof(Источник), источник) },
            { "перейти_к", Enum.GetName(typeof(Тип_процедуры), перейти_к) },
            { "другой_источник", другой_источник },
        };
        var jSerializer = new JavaScriptSerializer();
        return jSerializer.Serialize(dict);
    }

    /// <summary>
    /// Десериализовать из JSON
    /// </summary>
    /// <param name="json_text">Строка JSON, содержащая сериализованнные из ``Результаты``</param>
    /// <returns>В случае, если не получилось распарсить значения из JSON, возвращает Неопределено, в противнос случае - распарсенные значения</returns>
    public static Результаты FromJSON(string json_text)
    {
        var jSerializer = new JavaScriptSerializer();

        // Throws if the text is not valid JSON, and a JSON null gives a null dictionary.
        var dict = jSerializer.Deserialize<Dictionary<string, string>>(json_text);

        var r = new Результаты();

        string enum_item;

        // A missing key leaves the field at its initial value. A name that does not parse sets the
        // field to the enum's zero value, because TryParse writes default on failure.
        if (dict.TryGetValue("средств", out enum_item))
        {
            Enum.TryParse<Средств>(enum_item, out r.средств);
        }

        if (dict.TryGetValue("восстановить", out enum_item))
        {
            Enum.TryParse<Восстановить>(enum_item, out r.восстановить);
        }

        if (dict.TryGetValue("ходатайствовать", out enum_item))
        {
            Enum.TryParse<Ходатайствовать>(enum_item, out r.ходатайствовать);
        }

        if (dict.TryGetValue("источник", out enum_item))
        {
            Enum.TryParse<Источник>(enum_item, out r.источник);
        }

        if (dict.TryGetValue("перейти_к", out enum_item))
        {
            Enum.TryParse<Тип_процедуры>(enum_item, out r.перейти_к);
        }

        // A missing key sets the text to null, not to an empty string.
        dict.TryGetValue("другой_источник", out r.другой_источник);

        return r;
    }
}
}
