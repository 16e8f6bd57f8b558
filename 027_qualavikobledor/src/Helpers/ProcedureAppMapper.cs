/*
 * Maps bridge procedure data into ProcedureAppModel and ProcedureModel, and turns an application
 * model into a row of cell values ordered by a list of header names. ColumnMappings ties each
 * header to a function of the model; GetRowByHeaders walks the headers and applies those
 * functions. The helper methods choose the phone and e-mail, preferring ELK data when it is
 * present. They also name and count the account types selected by six boolean flags on the model.
 */
using qualavik.obledor.Model;
using qualavik.obledor.seed;
using System;
using System.Collections.Generic;
using System.Linq;

namespace qualavik.obledor.Helpers
{
    internal static class ProcedureAppMapper
    {
        /// <summary>
        /// Keys must match header text exactly, because the indexer in GetRowByHeaders throws
        /// KeyNotFoundException for an unknown header. Most extractors fall back to an empty string
        /// when a value is null.
        /// </summary>
        internal static readonly Dictionary<string, Func<ProcedureAppModel, object>> ColumnMappings = new Dictionary<string, Func<ProcedureAppModel, object>>
        {
            ["ИНН АУ"] = p => p.Manager?.INN ?? "",
            ["ФИО АУ"] = p => p.Manager?.FullName ?? "",
            ["Телефон АУ"] = p => GetPhone(p) ?? "",
            ["ИНН должника"] = p => p.DebtorProcedure?.INN ?? "",
            ["ФИО должника"] = p => p.DebtorProcedure?.FullName ?? "",
            ["Паспорт должника иностранный"] = p => "",
            ["Серия и номер паспорта должника"] = p =>
                ($"{p.DebtorProcedure?.PassportSerial} {p.DebtorProcedure?.PassportNumber}").Trim(),
            ["Дата рождения должника"] = p => p.DebtorProcedure?.BirthDate ?? "",
            ["Кем выдан паспорт должника"] = p => p.DebtorProcedure?.PassportGiven ?? "",
            ["Дата выдачи паспорта должника"] = p => p.DebtorProcedure?.PassportDate ?? "",
            ["Код подразделения выдавшего паспорт"] = p => p.DebtorProcedure?.PassportCode ?? "",
            ["Страна рождения должника"] = p => "Россия",
            ["Место рождения должника"] = p => p.DebtorProcedure?.BirthPlace ?? "",
            ["Страна регистрации должника"] = p => string.Empty,
            ["Адрес регистрации должника"] = p => p.DebtorProcedure?.Address ?? "",
            ["Пол должника"] = p => p.DebtorProcedure.Sex == true ? "М" : "Ж",
            ["Стадия должника"] = p => p.DebtorProcedure?.ProcedureTypeRaw,
            ["Номер дела о банкротстве"] = p => p.DebtorProcedure?.ProcedureActNumber ?? "",
            ["Дата решения"] = p => p.DebtorProcedure?.ProcedureDate ?? "",
            ["Необходимое кол-во счетов для должника"] = p => GetRequiredAccountsCount(p).ToString(),
            ["Наименования типов счетов, необходимых для открытия"] = p => GetAccountTypes(p),
            ["Источник заявки (e-mail АУ)"] = p => GetELKEmail(p),
            ["Источник заявки (e-mail копия)"] = p => "no-reply-app@mailer.example",
            ["Комментарий по открытию заявки"] = p => p.Comment ?? "",
        };

        internal static ProcedureAppModel Fill(this ProcedureAppModel model, РеквизитыПроцедуры manproc)
        {
            if (model == null)
                model = new ProcedureAppModel();
            if (manproc == null)
                return model;
            
            // A null or whitespace-only id is stored as an empty string.
            model.ManprocId = string.IsNullOrWhiteSpace(manproc.ama_Id) ? string.Empty : manproc.ama_Id;
            model.ManagerId = string.IsNullOrWhiteSpace(manproc.ama_managerId) ? string.Empty : manproc.ama_managerId;
            model.DebtorId = string.IsNullOrWhiteSpace(manproc.ama_debtorId) ? string.Empty : manproc.ama_debtorId;
            // The nested Fill methods may create the nested models, so their return values are
            // assigned back.
            model.DebtorProcedure = model.DebtorProcedure.Fill(manproc);
            model.Manager = model.Manager.Fill(manproc);
            return model;
        }
       
        internal static ProcedureModel Fill(this ProcedureModel model, РеквизитыПроцедуры manproc)
        {
            if (model == null)
                model = new ProcedureModel();
            if (manproc == null)
                return model;

            model.ManprocId = string.IsNullOrWhiteSpace(manproc.ama_Id) ? string.Empty : manproc.ama_Id;
            model.ManagerId = string.IsNullOrWhiteSpace(manproc.ama_managerId) ? string.Empty : manproc.ama_managerId;
            model.DebtorId = string.IsNullOrWhiteSpace(manproc.ama_debtorId) ? string.Empty : manproc.ama_debtorId;
            model.DebtorProcedure = model.DebtorProcedure.Fill(manproc);
            model.Manager = model.Manager.Fill(manproc);
            return model;
        }

        /// <summary>
        /// "Дата заявки" is not in ColumnMappings and takes the date argument instead. For example,
        /// headers ["ИНН АУ", "Дата заявки"] give [the manager's INN or "", date].
        /// </summary>
        internal static IList<object> GetRowByHeaders(this ProcedureAppModel model, IList<string> header, string date = null)
        {
            var result = new List<object>();
            foreach (var item in header)
            {
                if (item == "Дата заявки")
                    result.Add(date);
                else
                    result.Add(ColumnMappings[item](model));
            }
            return result;
        }

        internal static string GetPhone(ProcedureAppModel p)
        {
            // The ELK phone wins whenever ELK data exists; otherwise the manager's own phone is
            // used.
            if (p.Manager.ElkData.HasData)
                return p.Manager.ElkData.Phone;
            return p.Manager.ManagerPhone;
        }

        internal static string GetCopyEmail(ProcedureAppModel p)
        {
            // With ELK data the result follows GetManagerEmail. Without it, the manager e-mail is
            // returned only when UseProcedureEmail is true, and an empty string otherwise.
            if (p.Manager?.ElkData?.HasData == true)
                return GetManagerEmail(p);
            if (p.Manager?.UseProcedureEmail != true)
                return string.Empty;
            return p.Manager?.ManagerEmail ?? string.Empty;
        }
        internal static string GetManagerEmail(ProcedureAppModel p)
        {
            // The procedure e-mail replaces the manager's own e-mail only when UseProcedureEmail
            // is true.
            if (p.Manager?.UseProcedureEmail == true)
                return p.Manager.ProcedureEmail;
            return p.Manager?.ManagerEmail ?? string.Empty;
        }

        internal static string GetELKEmail(ProcedureAppModel p)
        {
            // The ELK e-mail takes priority, and GetManagerEmail decides the fallback.
            if (p.Manager?.ElkData?.HasData == true)
                return p.Manager.ElkData.Email;
            return GetManagerEmail(p);
        }

        internal static string GetAccountTypes(ProcedureAppModel model)
        {
            var accounts = new List<string>();
            if (model.IsMain)
                accounts.Add("Основной");
            if (model.IsColletral)
                accounts.Add("Залог");
            if (model.IsDeposit)
                accounts.Add("Задатки");
            if (model.IsUTK)
                accounts.Add("УТК");
            if (model.IsReward)
                accounts.Add("Вознаграждение АУ");
            if (model.IsConfiscatedHouse)
                accounts.Add("Изъятое жилье");
            // Names appear in a fixed flag order. For example, IsMain and IsReward set give
            // "Основной, Вознаграждение АУ", and no flags give "".
            return string.Join(", ", accounts);
        }

        internal static int GetRequiredAccountsCount(ProcedureAppModel model)
        {
            // This counts the same six flags that GetAccountTypes names, so the result ranges from
            // 0 to 6 and matches the number of names listed.
            return (model.IsMain ? 1 : 0) +
                (model.IsColletral ? 1 : 0) +
                (model.IsDeposit ? 1 : 0) +
                (model.IsUTK ? 1 : 0) +
                (model.IsReward ? 1 : 0) +
                (model.IsConfiscatedHouse ? 1 : 0);
        }
    }
}
