/*
 * Builds two outputs for a debtor's bankruptcy-case report from an Информация_для_отчета_АУ model:
 * a file name from the debtor's name and procedure kind, and a Файл object tree.
 * buildFnsFileDocument fills fixed header values and sections common to every case through
 * GartaroToFnsExtensionsPesonal converters. It then takes the first procedure found (РД, РИ, УД)
 * to gather its property, sales, receipts, workers, subsidiary and receivables data, and converts
 * whichever of those were found. Both methods only read the passed model and keep no state between
 * calls.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using GARTARO.ReportPreviewPersonal.Report;
using GARTARO.ReportPreviewPersonal.Report.Models;
using GARTARO.Common.CS;
using СведенияОСубсидиарке = GARTARO.Data.CS.ManagerProcedure.Report.Models.СведенияОСубсидиарке;

namespace GARTARO.FnsReportPreviewPersonal.Report.Pesonal
{
    class FnsReportUtilPersonal
    {

        /// <summary>
        /// Joins an optional "N_" prefix, the first word of the name, the initials of the second
        /// and third words, and a procedure tag in parentheses. Words after the third are ignored.
        /// For example, "Иванов Петр Сергеевич" with N false and Процедура_РИ set gives
        /// "Иванов_ПС_(РИ)".
        /// </summary>
        public static string formatFileName(Информация_для_отчета_АУ baseModel, bool N)
        {
            StringBuilder name = new StringBuilder();

            if (N)
            {
                name.Append("N_");
            }

            // Split(' ') returns at least one element even for an empty name, so the first word,
            // possibly empty, is always appended.
            string[] fnames = baseModel.Должник.Наименование_без_предыдущего_ФИО.Split(' ');
            if (fnames.Length > 0)
            {
                name.Append(fnames[0]);
                name.Append("_");
            }

            // Three or more words give two initials, and exactly two words give one. A single word
            // adds no initials and no extra underscore.
            if (fnames.Length > 2)
            {
                name.Append(fnames[1].First());
                name.Append(fnames[2].First());
                name.Append("_");
            }
            else if (fnames.Length > 1)
            {
                name.Append(fnames[1].First());
                name.Append("_");
            }

            name.Append("(");
            // Only the first non-null procedure in the order РД, РИ, УД is tagged. If none is set,
            // the name ends with "()".
            if (baseModel.Сведения_о_процедуре.Процедура_РД != null) { name.Append("РД"); }
            else if (baseModel.Сведения_о_процедуре.Процедура_РИ != null) { name.Append("РИ"); }
            else if (baseModel.Сведения_о_процедуре.Процедура_УД != null) { name.Append("УД"); }
            name.Append(")");

            // Spaces left inside the appended words become underscores and double quotes are
            // dropped. For example, "ООО \"Ромашка\"" becomes "ООО_Ромашка" as its first word.
            return name.ToString().Replace(" ", "_").Replace("\"", "");
        }

        /// <summary>
        /// Header fields and the common sections come first. The procedure branch then fills the
        /// locals below, and the conditional blocks after it add only the sections that branch
        /// supplied.
        /// </summary>
        public static Файл buildFnsFileDocument(Информация_для_отчета_АУ baseModel)
        {
            Файл file = new Файл();
            // The program version, form version and report type are fixed values, whatever the
            // model contains.
            file.ВерсПрог = "1";
            file.ВерсФорм = ФайлВерсФорм.Item501;
            file.Документ = new ФайлДокумент();
            file.ИдФайл = GartaroToFnsExtensionsPesonal.buildFileId(baseModel);
            file.Документ.ДатаДок = baseModel.Дата_отчета;
            file.Документ.ОтчетАУ = new ФайлДокументОтчетАУ();
            file.Документ.ОтчетАУ.ТипОтчет = ФайлДокументОтчетАУТипОтчет.Item1;
            file.Документ.ОтчетАУ.ТипПроц = GartaroToFnsExtensionsPesonal.procedureTypeFromGartaro(baseModel.Тип_процедуры);
            file.Документ.ОтчетАУ.ДатаОткрПр = baseModel.Судебное_дело.Даты.Введена_процедура;
            file.Документ.ОтчетАУ.ДатаРазм = baseModel.Судебное_дело.Даты.Принято_заявление;
            file.Документ.ОтчетАУ.ДатаПродПр = baseModel.Судебное_дело.Даты.Продлена_до;
            file.Документ.ОтчетАУ.СведАУ = GartaroToFnsExtensionsPesonal.toFns(baseModel.Арбитражный_управляющий);
            file.Документ.ОтчетАУ.СвДолж = new ФайлДокументОтчетАУСвДолж(GartaroToFnsExtensionsPesonal.toFnsPersonal(baseModel.Должник));
            file.Документ.ОтчетАУ.СвДелБанкр = GartaroToFnsExtensionsPesonal.toFns(baseModel.Судебное_дело);
            // These locals stay null, or an empty list, for РД and when no procedure is set. The
            // checks further down then leave the matching sections unset.
            СведенияОПродажеИмущества Сведения_о_продаже_имущества = null;
            List<Поступление> Поступления = new List<Поступление>();
            Работники Работники = null;
            СведенияОСубсидиарке Сведения_о_субсидиарке = null;
            СведенияОДебиторке Сведения_о_дебиторке = null;
            file.Документ.ОтчетАУ.ИнфЖалоб = GartaroToFnsExtensionsPesonal.toFns(baseModel.Жалобы_На_Действия_АУ);
            file.Документ.ОтчетАУ.ПривСпец = GartaroToFnsExtensionsPesonal.toFns(baseModel.Привлеченные_специалисты.Специалисты);
            if (baseModel.Сведения_о_процедуре.Процедура_РД != null)
            {
                // имущество отсуствует при РД
            }
            else if (baseModel.Сведения_о_процедуре.Процедура_РИ != null)
            {
                var im = GartaroToFnsExtensionsPesonal.toFns(baseModel.Сведения_о_процедуре.Процедура_РИ.Имущество_Гражданина);
                // In the РИ branch the inventory section is set only when the converter returns a
                // non-empty array. The УД branch assigns it unconditionally, so an empty array can
                // be stored there.
                if (im.Length > 0)
                {
                    file.Документ.ОтчетАУ.СвИнвИмущ = im;
                }
                Сведения_о_субсидиарке = baseModel.Сведения_о_процедуре.Процедура_РИ.Сведения_о_субсидиарке;
                Сведения_о_продаже_имущества = baseModel.Сведения_о_процедуре.Процедура_РИ.Сведения_о_продаже_имущества;
                // Receipts to the main account and cash receipts are merged into one list,
                // main-account entries first, and converted together.
                foreach (var post in baseModel.Сведения_о_процедуре.Процедура_РИ.Поступления_на_основной_счет)
                {
                    Поступления.Add(post);
                }
                foreach (var post in baseModel.Сведения_о_процедуре.Процедура_РИ.Поступления_наличных_средств)
                {
                    Поступления.Add(post);
                }
                Работники = baseModel.Сведения_о_процедуре.Процедура_РИ.Работники;
                Сведения_о_дебиторке = baseModel.Сведения_о_процедуре.Процедура_РИ.Сведения_о_дебиторке;

            }
            else if (baseModel.Сведения_о_процедуре.Процедура_УД != null)
            {
                // Same gathering as the РИ branch, except the inventory result is assigned without
                // a length check.
                file.Документ.ОтчетАУ.СвИнвИмущ = GartaroToFnsExtensionsPesonal.toFns(baseModel.Сведения_о_процедуре.Процедура_УД.Имущество_Гражданина);
                Сведения_о_субсидиарке = baseModel.Сведения_о_процедуре.Процедура_УД.Сведения_о_субсидиарке;
                Сведения_о_продаже_имущества = baseModel.Сведения_о_процедуре.Процедура_УД.Сведения_о_продаже_имущества;
                foreach (var post in baseModel.Сведения_о_процедуре.Процедура_УД.Поступления_на_основной_счет)
                {
                    Поступления.Add(post);
                }
                foreach (var post in baseModel.Сведения_о_процедуре.Процедура_УД.Поступления_наличных_средств)
                {
                    Поступления.Add(post);
                }
                Работники = baseModel.Сведения_о_процедуре.Процедура_УД.Работники;
                Сведения_о_дебиторке = baseModel.Сведения_о_процедуре.Процедура_УД.Сведения_о_дебиторке;
            }
            if (Сведения_о_продаже_имущества != null)
            {
                file.Документ.ОтчетАУ.СвХодРеал = GartaroToFnsExtensionsPesonal.toFns(Сведения_о_продаже_имущества);
            }
            // The list is never null here, so only the count decides. With no receipts in either
            // source, СвРазмДенСр stays unset.
            if (Поступления != null && Поступления.Count() > 0)
            {
                file.Документ.ОтчетАУ.СвРазмДенСр = GartaroToFnsExtensionsPesonal.toFns(Поступления.ToArray());
            }
            // The workers section is written only when at least one current or dismissed worker is
            // present. Both arrays must be non-null for this check.
            if (Работники != null && (Работники.Работающие.Length > 0 || Работники.Уволенные.Length > 0))
            {
                file.Документ.ОтчетАУ.СвРаботник = GartaroToFnsExtensionsPesonal.toFns(Работники);
            }

            if (Сведения_о_субсидиарке != null)
            {
                file.Документ.ОтчетАУ.СвТретЛиц = GartaroToFnsExtensionsPesonal.toFns(Сведения_о_субсидиарке);
            }

            if (Сведения_о_дебиторке != null)
            {
                file.Документ.ОтчетАУ.СвВзысЗадол = GartaroToFnsExtensionsPesonal.toFns(Сведения_о_дебиторке);
            }

            // These sections are assigned for every procedure type, after the branch-specific
            // ones. The register converter also receives the manager and the register holder.
            file.Документ.ОтчетАУ.МерОбСохр = GartaroToFnsExtensionsPesonal.toFns(baseModel.Информация_о_мерах);
            file.Документ.ОтчетАУ.ФормРеестр = GartaroToFnsExtensionsPesonal.toFns(baseModel.Формирование_реестра, baseModel.Арбитражный_управляющий, baseModel.Реестродержатель);
            file.Документ.ОтчетАУ.СвРазмТреб = GartaroToFnsExtensionsPesonal.toFns(baseModel.Сведения_о_требованиях_кредиторов);
            file.Документ.ОтчетАУ.СвРасход = GartaroToFnsExtensionsPesonal.toFns(baseModel.Расходы_на_процедуру);
            file.Документ.ОтчетАУ.СвСуммОбяз = GartaroToFnsExtensionsPesonal.toFns(baseModel.Сведения_о_текущих_требованиях);
            return file;
        }
    }
}
