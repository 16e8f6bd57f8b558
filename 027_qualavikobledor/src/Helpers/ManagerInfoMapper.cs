/*
 * Extension methods that copy procedure and manager records from the bridge into ManagerInfoModel
 * and its ELK sub-model. Each method accepts a null model, creates one, and returns the instance
 * it filled, so callers have to use the return value. Fill applies FillManprocInfo first and then
 * FillManagerInfo with the procedure's manager record.
 */
using qualavik.obledor.Model;
using qualavik.obledor.seed;
using System.IO;

namespace qualavik.obledor.Helpers
{
    internal static class ManagerInfoMapper
    {
        internal static ManagerInfoModel Fill(this ManagerInfoModel model, РеквизитыПроцедуры manproc)
        {
            if (model == null)
                model = new ManagerInfoModel();
            FillManprocInfo(model, manproc);
            FillManagerInfo(model, manproc.РеквизитыАУ);
            return model;
        }

        internal static ManagerInfoModel FillManagerInfo(this ManagerInfoModel model, РеквизитыАУ manager)
        {
            if (model == null)
                model = new ManagerInfoModel();
            // Trim drops the trailing space left by an empty patronymic, so "A B " becomes "A B".
            // GetShortName on the next line throws ArgumentException if the surname or first name
            // is blank.
            model.FullName = $"{manager.Фамилия} {manager.Имя} {manager.Отчество}".Trim();
            model.ShortName = StringHelper.GetShortName(manager.Фамилия, manager.Имя, manager.Отчество);
            model.INN = manager.ИНН;
            model.ManagerEmail = manager.Email;
            model.ManagerPhone = manager.Телефон;
            model.PassportPath = manager.ПутьСканПаспорта;
            model.AppDocPath = manager.ПутьЗаявление;
            if (manager.Адрес != null)
                model.Region = manager.Адрес.Регион;
            // These assignments overwrite the ones above and turn null paths into empty strings.
            model.AppDocPath = manager.ПутьЗаявление ?? string.Empty;
            // A file name is derived only when a path exists; for example, C:\d\app.docx gives
            // "app".
            model.AppDocFileName = string.IsNullOrEmpty(manager.ПутьЗаявление) ? string.Empty : Path.GetFileNameWithoutExtension(manager.ПутьЗаявление);
            model.PassportPath = manager.ПутьСканПаспорта ?? string.Empty;
            model.PassportFileName = string.IsNullOrEmpty(manager.ПутьСканПаспорта) ? string.Empty : Path.GetFileNameWithoutExtension(manager.ПутьСканПаспорта);
            // The existing Id is kept when the bridge supplies an empty one.
            if (!string.IsNullOrEmpty(manager.ama_id))
            {
                model.Id = manager.ama_id;
            }
            // A null or zero-length signature clears ManagerSign rather than leaving the old value
            // in place.
            if (manager.ПодписьАУ != null && manager.ПодписьАУ.Length > 0)
            {
                model.ManagerSign = manager.ПодписьАУ.PrepareAsBase64();
            }
            else
            {
                model.ManagerSign = null;
            }
            // ELK data is filled only when the model already has an ElkData instance. The returned
            // instance is not stored, so a null ElkData stays null.
            model.ElkData?.Fill(manager.УчетныеДанныеЕЛК);
            return model;
        }

        internal static ManagerInfoModel FillManprocInfo(this ManagerInfoModel model, РеквизитыПроцедуры manproc)
        {
            if (model == null)
                model = new ManagerInfoModel();
            if (manproc != null)
            {
                model.UseProcedureEmail = manproc.ИспользоватьEmailПроцедуры;
                model.ProcedureEmail = manproc.Email;
            }
            return model;
        }

        internal static ElkInfoModel Fill(this ElkInfoModel model, УчетныеДанныеЕЛК data)
        {
            if (model == null)
                model = new ElkInfoModel();
            // Null ELK data leaves the model unchanged, apart from the new instance created when
            // the model itself was null.
            if (data == null)
                return model;
            model.HasData = data.ЕстьЛК;
            model.Email = data.Email;
            model.Phone = data.Телефон;
            return model;
        }
    }
}
