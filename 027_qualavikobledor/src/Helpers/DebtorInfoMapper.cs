/*
 * Copies a core procedure record and its debtor requisites into a DebtorInfoModel used by the UI.
 * Fill runs the procedure part first and then the debtor part on the same model. Each method
 * creates a new model when given null and returns it, so callers must use the return value rather
 * than the variable they passed. Fields whose source block is missing keep whatever the model
 * already held.
 */
using qualavik.obledor.Model;
using System.IO;

namespace qualavik.obledor.Helpers
{
    /// <summary>
    /// Маппинг данных между ответом ядра и моделью
    /// </summary>
    internal static class DebtorInfoMapper
    {
        /// <summary>
        /// Преобразует модель ядра в модель информации по должнику и процедуре
        /// </summary>
        internal static DebtorInfoModel Fill(this DebtorInfoModel model, qualavik.obledor.seed.РеквизитыПроцедуры procedure)
        {
            // A null receiver is allowed because this is an extension method; the new instance is
            // then shared by both steps below.
            if (model == null)
            {
                model  = new DebtorInfoModel();
            }

            FillProcedureInfo(model, procedure);
            FillDebtorInfo(model, procedure.РеквизитыДолжника);
                        
            return model;
        }

        /// <summary>
        /// Преобразует модель ядра в модель информации по должнику
        /// </summary>
        internal static DebtorInfoModel FillDebtorInfo(this DebtorInfoModel model, qualavik.obledor.seed.РеквизитыДолжника debtor )
        {
            if (model == null)
            {
                model = new DebtorInfoModel();
            }
            // Null parts concatenate as empty, and Trim drops the dangling spaces: "Ivanov",
            // "Ivan", null gives "Ivanov Ivan".
            model.FullName = (debtor.Фамилия + " " + debtor.Имя + " " + debtor.Отчество).Trim();
            model.ShortName = StringHelper.GetShortName(debtor.Фамилия, debtor.Имя, debtor.Отчество);
            model.INN = debtor.ИНН;
            model.Sex = debtor.Пол;

            // Without a passport block, the passport and birth fields are left unchanged.
            if (debtor.Паспорт != null)
            {
                model.PassportSerial = debtor.Паспорт.Серия;
                model.PassportNumber = debtor.Паспорт.Номер;
                model.PassportDate = debtor.Паспорт.ДатаВыдачи;
                model.PassportGiven = debtor.Паспорт.Выдан;
                model.PassportCode = debtor.Паспорт.КодПодразделения;
                model.BirthPlace = debtor.Паспорт.МестоРождения;
                model.BirthDate = debtor.Паспорт.ДатаРождения;
            }

            if (debtor.Адрес != null)
            {
                var debtorAddress = debtor.Адрес;
                // Trim strips separators only at the ends: empty index and street give "Region,
                // City", but an empty middle part still leaves ", ,".
                model.Address = (debtorAddress.Индекс + ", " + debtorAddress.Регион + ", " + debtorAddress.Город + ", " +
                                 debtorAddress.УлицаДомКвартира).Trim(new[] { ',', ' ' });
            }

            model.PassportPath = debtor.ПутьСканПаспорта ?? string.Empty;
            // Only the bare name is shown, without folder or extension: "C:\scans\p.pdf" gives
            // "p".
            model.PassportFileName = !string.IsNullOrEmpty(debtor.ПутьСканПаспорта)
                ? Path.GetFileNameWithoutExtension(debtor.ПутьСканПаспорта)
                : string.Empty;

            // An empty id never overwrites an id already set on the model.
            if (!string.IsNullOrEmpty(debtor.ama_id))
            {
                model.DebtorId = debtor.ama_id;
            }
            return model;
        }

        /// <summary>
        /// Преобразует модель ядра в модель информации по процедуре
        /// </summary>
        internal static DebtorInfoModel FillProcedureInfo(this DebtorInfoModel model, qualavik.obledor.seed.РеквизитыПроцедуры procedure)
        {
            if (model == null)
            {
                model = new DebtorInfoModel();
            }

            if (procedure != null)
            {
                model.ProcedureId = procedure.ama_Id;
                model.ProcedureTypeRaw = procedure.Тип_процедуры;
                model.ProcedureActNumber = procedure.НомерДела;
                model.ProcedureDate = procedure.ДатаПризнанияБанкротом;
                model.ProcedureActPath = procedure.ПутьСудебныйАкт ?? string.Empty;
                // The display name is a fixed label, not taken from the path, and is set only when
                // a path exists.
                model.ProcedureActFileName = !string.IsNullOrEmpty(procedure.ПутьСудебныйАкт)
                    ? "Судебный_акт"
                    : string.Empty;
                model.AccountAgreementPath = procedure.ПутьЗаявлениеНаОткрытиеСчета ?? string.Empty;
                model.AccountAgreementFileName = !string.IsNullOrEmpty(procedure.ПутьЗаявлениеНаОткрытиеСчета)
                    ? "Заявление_на_счет_РД"
                    : string.Empty;
            }
            return model;
        }
    }
}
