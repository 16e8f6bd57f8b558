/*
 * Holds data for updating register-formation details, along with the helpers and option sets that
 * move report choices between JSON and the form. Each options class is a set of boolean flags.
 * Each flag pairs a Russian JSON key with a checkbox name through CheckboxAttribute, and several
 * classes reuse the same keys, so one section choice keeps one serialized name across procedure
 * kinds. KnownTypeBinder makes Json.NET write type names without their assembly and resolve them
 * only against a supplied list. SectionHelper picks one of two configuration flags by joint
 * ownership, and DateParser turns text into a nullable date.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Newtonsoft.Json;
using Newtonsoft.Json.Serialization;
using GARTARO.Data.CS.ManagerProcedure.Report.Models;

namespace GARTARO.Data.CS.ManagerProcedure.Report.Models
{
    /// <summary>
    /// Uses public fields rather than properties, pairing the register-formation details with a
    /// free-text note on the unit the sums are given in.
    /// </summary>
    public class ОбновлениеДанныхОФормированииРеестра
    {
        public ФормированиеРеестра Формирование_реестра;
        public string Суммы_указаны_в;
    }
}

namespace App.Mail.Tracking
{
    /// <summary>
    /// Carries only the checkbox name passed to its constructor, which lets a boolean option be
    /// linked to a form control by that string.
    /// </summary>
    internal class CheckboxAttribute : Attribute
    {
        public string CheckboxName { get; set; }

        public CheckboxAttribute(string checkboxName)
        {
            CheckboxName = checkboxName;
        }
    }

    /// <summary>
    /// Writes and resolves types by their simple name alone. A type name written by BindToName can
    /// be read back only if a type with that same Name is in KnownTypes.
    /// </summary>
    public class KnownTypeBinder : ISerializationBinder
    {
        public IList<Type> KnownTypes { get; set; }

        /// <summary>
        /// Ignores assemblyName and matches on Name. It returns null when no known type matches.
        /// SingleOrDefault throws if two listed types share a simple name, and the LINQ call fails
        /// if KnownTypes is null.
        /// </summary>
        public Type BindToType(string assemblyName, string typeName)
        {
            return KnownTypes.SingleOrDefault(t => t.Name == typeName);
        }

        /// <summary>
        /// Sets the assembly to null so the written name holds no assembly part, which keeps
        /// BindToType's name-only lookup consistent.
        /// </summary>
        public void BindToName(Type serializedType, out string assemblyName, out string typeName)
        {
            assemblyName = null;
            typeName = serializedType.Name;
        }
    }

    /// <summary>
    /// Maps the procedure type and its attached document list to Russian JSON keys.
    /// </summary>
    public class ProcedureInfo2
    {
        [JsonProperty("ТипПроцедуры")]
        public string ProcedureType { get; set; }

        [JsonProperty("СписокДокументов")]
        public ПриложенныйДокумент[] Documents { get; set; }
    }

    public static class DateParser
    {
        /// <summary>
        /// Returns null for null, empty or whitespace text and for text that DateTime.TryParse
        /// rejects under the current culture. For example, "abc" yields null rather than throwing.
        /// </summary>
        public static DateTime? ParseDateOrNull(string text)
        {
            if (string.IsNullOrWhiteSpace(text))
            {
                return null;
            }
            DateTime date;
            if (DateTime.TryParse(text, out date))
            {
                return date;
            }
            return null;
        }
    }

    internal static class SectionHelper
    {
        /// <summary>
        /// Joint ownership reads UseHighContrast, and any other case reads UseAntialiasing. A true
        /// flag gives EnabledTitle and a false one gives DisabledTitle, so the title always matches
        /// what IsSectionEnabled returns for the same argument.
        /// </summary>
        public static string GetReportTitle(bool isJoint)
        {
            if (isJoint)
            {
                if (AmaCore.AppConfig.GetInstance().UseHighContrast)
                {
                    return App.Resources.StringTable.EnabledTitle();
                }
                return App.Resources.StringTable.DisabledTitle();
            }
            if (AmaCore.AppConfig.GetInstance().UseAntialiasing)
            {
                return App.Resources.StringTable.EnabledTitle();
            }
            return App.Resources.StringTable.DisabledTitle();
        }

        /// <summary>
        /// Applies the same flag choice as GetReportTitle, returning the flag itself instead of a
        /// title.
        /// </summary>
        public static bool IsSectionEnabled(bool isJoint)
        {
            if (isJoint)
            {
                return AmaCore.AppConfig.GetInstance().UseHighContrast;
            }
            return AmaCore.AppConfig.GetInstance().UseAntialiasing;
        }

        /// <summary>
        /// Loads the procedure by its identifier and checks the OwnershipId of its first Procedure
        /// entry for joint ownership in the database. It then returns the same flag that
        /// IsSectionEnabled would return for that result.
        /// </summary>
        public static bool IsSectionEnabledFor(Guid procedureId)
        {
            if (App.Data4.RecordHelper.IsJointOwnershipInDb(
                DataSync.ProcedureService.LoadByIdentifier(procedureId).Procedure[0].OwnershipId))
            {
                return AmaCore.AppConfig.GetInstance().UseHighContrast;
            }
            return AmaCore.AppConfig.GetInstance().UseAntialiasing;
        }
    }
}

namespace App.Views2
{
    using App.Mail.Tracking;

    /// <summary>
    /// Its checkbox names share the cbKP prefix. It has the same JSON keys as ReviewOptions, so
    /// both serialize to the same shape.
    /// </summary>
    public class LiquidationOptions : ReportSectionOptions
    {
        [Checkbox("cbKPCurrent")]
        [JsonProperty("Текущие_требования")]
        public bool CurrentRequirements { get; set; }

        [Checkbox("cbKPExcludedFromKM")]
        [JsonProperty("Исключения_из_км")]
        public bool ExcludedFromKm { get; set; }

        [Checkbox("cbKPReport")]
        [JsonProperty("Отчет_по_мероприятиям")]
        public bool ReportOnMeasures { get; set; }

        [Checkbox("cbKPMeetings")]
        [JsonProperty("Проведенные_собрания")]
        public bool MeetingsHeld { get; set; }

        [Checkbox("cbKPOther")]
        [JsonProperty("Иные_сведения")]
        public bool OtherInfo { get; set; }

        /// <summary>
        /// Has a JSON key but no checkbox name, unlike the other flags here. The same holds in
        /// every class that has this property.
        /// </summary>
        [JsonProperty("Журнал_входящих_исходящих")]
        public bool IncomingOutgoingJournal { get; set; }
    }

    /// <summary>
    /// The only options class with the Субсидиарка key. It also combines the procedure-expense key
    /// with the common section keys.
    /// </summary>
    public class ExpenseOptions : ReportSectionOptions
    {
        [Checkbox("cbNExprense")]
        [JsonProperty("Расходы_на_процедуру")]
        public bool ExpenseProcedure { get; set; }

        [Checkbox("cbNCurrent")]
        [JsonProperty("Текущие_требования")]
        public bool CurrentRequirements { get; set; }

        [Checkbox("cbNReport")]
        [JsonProperty("Отчет_по_мероприятиям")]
        public bool ReportOnMeasures { get; set; }

        [Checkbox("cbNMeetings")]
        [JsonProperty("Проведенные_собрания")]
        public bool MeetingsHeld { get; set; }

        [Checkbox("cbNOther")]
        [JsonProperty("Иные_сведения")]
        public bool OtherInfo { get; set; }

        [Checkbox("cbNSubsidiary")]
        [JsonProperty("Субсидиарка")]
        public bool SubsidiaryClaims { get; set; }

        [JsonProperty("Журнал_входящих_исходящих")]
        public bool IncomingOutgoingJournal { get; set; }
    }

    public class ReviewOptions : ReportSectionOptions
    {
        [Checkbox("cbODCurrent")]
        [JsonProperty("Текущие_требования")]
        public bool CurrentRequirements { get; set; }

        [Checkbox("cbODExcludedFromKM")]
        [JsonProperty("Исключения_из_км")]
        public bool ExcludedFromKm { get; set; }

        [Checkbox("cbODReport")]
        [JsonProperty("Отчет_по_мероприятиям")]
        public bool ReportOnMeasures { get; set; }

        [Checkbox("cbODMeetings")]
        [JsonProperty("Проведенные_собрания")]
        public bool MeetingsHeld { get; set; }

        [Checkbox("cbODOther")]
        [JsonProperty("Иные_сведения")]
        public bool OtherInfo { get; set; }

        [JsonProperty("Журнал_входящих_исходящих")]
        public bool IncomingOutgoingJournal { get; set; }
    }

    /// <summary>
    /// Its checkbox names use the cbRD prefix, except CurrentRequirements, which uses cbKPCurrent.
    /// </summary>
    public class RdOptions : ReportSectionOptions
    {
        [Checkbox("cbKPCurrent")]
        [JsonProperty("Текущие_требования")]
        public bool CurrentRequirements { get; set; }

        [Checkbox("cbRDExpense")]
        [JsonProperty("Расходы_на_процедуру")]
        public bool ExpenseProcedure { get; set; }

        [Checkbox("cbRDReport")]
        [JsonProperty("Отчет_по_мероприятиям")]
        public bool ReportOnMeasures { get; set; }

        [Checkbox("cbRDMeetins")]
        [JsonProperty("Проведенные_собрания")]
        public bool MeetingsHeld { get; set; }

        [Checkbox("cbRDOther")]
        [JsonProperty("Иные_сведения")]
        public bool OtherInfo { get; set; }

        [JsonProperty("Журнал_входящих_исходящих")]
        public bool IncomingOutgoingJournal { get; set; }
    }

    /// <summary>
    /// RecoveryOptions repeats the same keys and checkbox pairing, so change both together.
    /// </summary>
    public class RecoveryReportOptions : ReportSectionOptions
    {
        [Checkbox("cbRICurrent")]
        [JsonProperty("Текущие_требования")]
        public bool CurrentRequirements { get; set; }

        [Checkbox("cbRIReport")]
        [JsonProperty("Отчет_по_мероприятиям")]
        public bool ReportOnMeasures { get; set; }

        [Checkbox("cbRIMeetings")]
        [JsonProperty("Проведенные_собрания")]
        public bool MeetingsHeld { get; set; }

        [Checkbox("cbRIOther")]
        [JsonProperty("Иные_сведения")]
        public bool OtherInfo { get; set; }

        [Checkbox("cbRILivingWage")]
        [JsonProperty("Выплаты_прожиточного_минимума")]
        public bool LivingWagePayments { get; set; }

        [Checkbox("cbRIExcludedFromKM")]
        [JsonProperty("Исключения_из_км")]
        public bool ExcludedFromKm { get; set; }

        [JsonProperty("Журнал_входящих_исходящих")]
        public bool IncomingOutgoingJournal { get; set; }
    }

    /// <summary>
    /// Matches RecoveryReportOptions key for key and checkbox for checkbox, including the
    /// living-wage flag that no other class has.
    /// </summary>
    public class RecoveryOptions : ReportSectionOptions
    {
        [Checkbox("cbRICurrent")]
        [JsonProperty("Текущие_требования")]
        public bool CurrentRequirements { get; set; }

        [Checkbox("cbRIReport")]
        [JsonProperty("Отчет_по_мероприятиям")]
        public bool ReportOnMeasures { get; set; }

        [Checkbox("cbRIMeetings")]
        [JsonProperty("Проведенные_собрания")]
        public bool MeetingsHeld { get; set; }

        [Checkbox("cbRIOther")]
        [JsonProperty("Иные_сведения")]
        public bool OtherInfo { get; set; }

        [Checkbox("cbRILivingWage")]
        [JsonProperty("Выплаты_прожиточного_минимума")]
        public bool LivingWagePayments { get; set; }

        [Checkbox("cbRIExcludedFromKM")]
        [JsonProperty("Исключения_из_км")]
        public bool ExcludedFromKm { get; set; }

        [JsonProperty("Журнал_входящих_исходящих")]
        public bool IncomingOutgoingJournal { get; set; }
    }

    /// <summary>
    /// Holds a subset of LiquidationOptions with the same keys and checkbox names. It has no
    /// excluded-from-KM flag and no journal flag.
    /// </summary>
    public class ShortLiquidationOptions : ReportSectionOptions
    {
        [Checkbox("cbKPCurrent")]
        [JsonProperty("Текущие_требования")]
        public bool CurrentRequirements { get; set; }

        [Checkbox("cbKPReport")]
        [JsonProperty("Отчет_по_мероприятиям")]
        public bool ReportOnMeasures { get; set; }

        [Checkbox("cbKPMeetings")]
        [JsonProperty("Проведенные_собрания")]
        public bool MeetingsHeld { get; set; }

        [Checkbox("cbKPOther")]
        [JsonProperty("Иные_сведения")]
        public bool OtherInfo { get; set; }
    }
}
