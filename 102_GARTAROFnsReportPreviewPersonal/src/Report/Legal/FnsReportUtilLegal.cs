using System.Collections.Generic;
using System.Linq;
using System.Text;
using GARTARO.Data.CS.ManagerProcedure.Report;
using GARTARO.Data.CS.ManagerProcedure.Report.Models;

namespace GARTARO.FnsReportPreviewPersonal.Report.Legal
{
    /// <summary>
    /// The legal entities' counterpart of FnsReportUtilPersonal: the file name and the tax
    /// authority file built from the legal entities' report model.
    /// </summary>
    class FnsReportUtilLegal
    {
        /// <summary>
        /// "N_" when N is true, the debtor's name and the procedure code, e.g. "N_ООО_Ромашка_(КП)".
        /// </summary>
        public static string formatFileName(Информация_для_отчета_АУ baseModel, bool N)
        {
            StringBuilder name = new StringBuilder();
            if (N)
            {
                name.Append("N_");
            }
            name.Append(baseModel.Должник.Наименование);
            name.Append("_(");
            var procedure = baseModel.Сведения_о_процедуре;
            if (procedure.Процедура_Н != null) { name.Append("Н"); }
            else if (procedure.Процедура_ВУ != null) { name.Append("ВУ"); }
            else if (procedure.Процедура_КП != null) { name.Append("КП"); }
            else if (procedure.Процедура_ОД != null) { name.Append("ОД"); }
            else if (procedure.Процедура_РД != null) { name.Append("РД"); }
            else if (procedure.Процедура_РИ != null) { name.Append("РИ"); }
            else if (procedure.Процедура_УД != null) { name.Append("УД"); }
            name.Append(")");
            return name.ToString().Replace(" ", "_").Replace("\"", "");
        }

        /// <summary>
        /// Maps the report model onto the tax authority file, section by section as the personal
        /// variant does. A debtor with a 12-digit INN is an individual.
        /// </summary>
        public static Файл buildFnsFileDocument(Информация_для_отчета_АУ baseModel)
        {
            Файл file = new Файл();
            file.ВерсПрог = "1";
            file.ВерсФорм = ФайлВерсФорм.Item501;
            file.ИдФайл = baseModel.buildFileId();
            file.Документ = new ФайлДокумент();
            file.Документ.ДатаДок = baseModel.Дата_отчета;
            var report = file.Документ.ОтчетАУ = new ФайлДокументОтчетАУ();
            report.ТипОтчет = ФайлДокументОтчетАУТипОтчет.Item1;
            report.ТипПроц = GartaroToFnsExtensionsLegal.procedureTypeFromGartaro(baseModel.Тип_процедуры);
            report.ДатаОткрПр = baseModel.Судебное_дело.Даты.Введена_процедура;
            report.ДатаРазм = baseModel.Судебное_дело.Даты.Принято_заявление;
            report.ДатаПродПр = baseModel.Судебное_дело.Даты.Продлена_до;
            report.СведАУ = baseModel.Арбитражный_управляющий.toFns();
            var inn = baseModel.Должник.ИНН;
            report.СвДолж = inn != null && inn.Length == 12
                ? new ФайлДокументОтчетАУСвДолж(baseModel.Должник.toFnsPersonal())
                : new ФайлДокументОтчетАУСвДолж(baseModel.Должник.toFns());
            report.СвДелБанкр = baseModel.Судебное_дело.toFns();
            report.ИнфЖалоб = baseModel.Жалобы_На_Действия_АУ.toFns();
            report.ПривСпец = baseModel.Привлеченные_специалисты.toFns();

            var procedure = baseModel.Сведения_о_процедуре;
            КонкурснаяМасса mass = null;
            ИмуществоГражданина citizenProperty = null;
            Поступление[] receipts = null;
            Работники workers = null;
            СведенияОСубсидиарке subsidiary = null;
            СведенияОДебиторке debts = null;
            СведенияОПродажеИмущества sales = null;
            if (procedure.Процедура_Н != null)
            {
                subsidiary = procedure.Процедура_Н.Сведения_о_субсидиарке;
            }
            else if (procedure.Процедура_ВУ != null)
            {
                debts = procedure.Процедура_ВУ.Сведения_о_дебиторке;
            }
            else if (procedure.Процедура_КП != null)
            {
                var p = procedure.Процедура_КП;
                mass = p.Конкурсная_Масса; receipts = p.Поступившие_денежные_средства; workers = p.Работники;
                subsidiary = p.Сведения_о_субсидиарке; debts = p.Сведения_о_дебиторке; sales = p.Сведения_о_продаже_имущества;
            }
            else if (procedure.Процедура_ОД != null)
            {
                var p = procedure.Процедура_ОД;
                mass = p.Конкурсная_Масса; receipts = p.Поступившие_денежные_средства; workers = p.Работники;
                subsidiary = p.Сведения_о_субсидиарке; debts = p.Сведения_о_дебиторке; sales = p.Сведения_о_продаже_имущества;
            }
            else if (procedure.Процедура_РИ != null)
            {
                var p = procedure.Процедура_РИ;
                citizenProperty = p.Имущество_Гражданина; receipts = p.Поступившие_денежные_средства; workers = p.Работники;
                subsidiary = p.Сведения_о_субсидиарке; debts = p.Сведения_о_дебиторке; sales = p.Сведения_о_продаже_имущества;
            }
            else if (procedure.Процедура_УД != null)
            {
                var p = procedure.Процедура_УД;
                citizenProperty = p.Имущество_Гражданина; receipts = p.Поступившие_денежные_средства; workers = p.Работники;
                subsidiary = p.Сведения_о_субсидиарке; debts = p.Сведения_о_дебиторке; sales = p.Сведения_о_продаже_имущества;
            }

            var property = new List<ФайлДокументОтчетАУСвИнвИмущ>();
            if (mass != null) { property.AddRange(mass.toFns()); }
            if (citizenProperty != null) { property.AddRange(citizenProperty.toFns()); }
            if (property.Count > 0) { report.СвИнвИмущ = property.ToArray(); }
            if (sales != null) { report.СвХодРеал = sales.toFns(); }
            if (receipts != null && receipts.Length > 0) { report.СвРазмДенСр = receipts.toFns(); }
            if (workers != null && (workers.Работающие.Length > 0 || workers.Уволенные.Length > 0))
            {
                report.СвРаботник = workers.toFns();
            }
            if (subsidiary != null) { report.СвТретЛиц = subsidiary.toFns(); }
            if (debts != null) { report.СвВзысЗадол = debts.toFns(); }

            report.МерОбСохр = baseModel.Информация_о_мерах.toFns();
            report.ФормРеестр = baseModel.Формирование_реестра.toFns(baseModel.Арбитражный_управляющий, baseModel.Реестродержатель);
            report.СвРазмТреб = baseModel.Сведения_о_требованиях_кредиторов.toFns();
            report.СвРасход = baseModel.Расходы_на_процедуру.toFns();
            report.СвСуммОбяз = baseModel.Сведения_о_текущих_требованиях.toFns();
            return file;
        }
    }
}
