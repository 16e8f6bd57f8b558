/*
 * Backs the debtor details dialog. It holds a DebtorInfoModel and returns results to the page as
 * JSON, either the updated model or a DocInfo for an attached file. Every call to the bridge and
 * every file dialog runs inside View.Invoke, so it executes on the form's UI thread even though
 * the surrounding work runs on the thread pool. A method returns null when the bridge or the user
 * supplies nothing. Ids that belong to the dialog rather than to the page are captured before the
 * page's JSON replaces Model and are restored afterwards.
 */
using qualavik.obledor.Core.Forms;
using qualavik.obledor.Helpers;
using qualavik.obledor.Model;
using qualavik.obledor.seed;
using valvinia.mod.obledor.bind_gartaro;
using Newtonsoft.Json;
using System;
using System.Diagnostics;
using System.IO;
using System.Runtime.InteropServices;
using System.Threading.Tasks;
using System.Windows.Forms;

namespace qualavik.obledor.Forms
{
    [ComVisible(true)]
    public class DebtorInfoExternal : BaseWebExternal
    {
        private readonly IМетоды _amaBridge;

        internal DebtorInfoModel Model { get; private set; } = new DebtorInfoModel();

        public DebtorInfoExternal(DebtorInfoModel model, IМетоды ama)
        {
            // The argument is assigned as given, so the initializer's empty model is always
            // replaced, even by null.
            Model = model;
            _amaBridge = ama;
        }

        public override Task<string> GetContentAsync()
        {
            return GetHandledTask(() => JsonConvert.SerializeObject(Model));
        }

        public async override void SaveAsync(string dataJSON)
        {
            await GetHandledTask(() =>
            {
                // Deserializing replaces the whole model, so DebtorId is read first and put back
                // onto the new instance.
                var debtorId = Model.DebtorId;
                Model = JsonConvert.DeserializeObject<DebtorInfoModel>(dataJSON);
                Model.DebtorId = debtorId;
                View.DialogResult = DialogResult.OK;
            });
        }

        public Task<string> AppendPassportAsync()
        {
            return GetHandledTask(() =>
            {
                // Invoke returns object, and ToString turns it back into the path. A null or empty
                // path means nothing was added, and the page receives null.
                var passportPath = View.Invoke(new Func<string>(() => _amaBridge.Добавить_Копию_Паспорта_Должника(Model.ProcedureId)))?.ToString();
                if (!string.IsNullOrEmpty(passportPath))
                {
                    // The display name is the file name without its extension; for example,
                    // C:\docs\scan.pdf becomes "scan".
                    var doc_name = Path.GetFileNameWithoutExtension(passportPath);
                    return JsonConvert.SerializeObject(new DocInfo { FileName = doc_name, Path = passportPath });
                }
                return null;
            });
        }

        public Task<string> EditDebtorAsync(string dataJSON)
        {
            return GetHandledTask(() =>
            {
                // These three values are captured before Model is replaced by the page data. The
                // ids are restored onto the new model, and the old full name is used below to
                // rewrite the document paths.
                var debtorId = Model.DebtorId;
                var procedureId = Model.ProcedureId;
                var fullName = Model.FullName;
                var model = JsonConvert.DeserializeObject<DebtorInfoModel>(dataJSON);
                Model = model;
                Model.ProcedureId = procedureId;
                Model.DebtorId = debtorId;
                // If the bridge returns no debtor, the method returns null, but by then Model
                // already holds the page's data.
                var debtor = View.Invoke(new Func<РеквизитыДолжника>(() => _amaBridge.Редактировать_Реквизиты_Должника(procedureId))) as РеквизитыДолжника;
                if (debtor == null)
                    return null;
                DebtorInfoMapper.FillDebtorInfo(Model, debtor);
                // Attached document paths contain the debtor's name, so a rename is reflected in
                // them; AccountAgreementPath may be null even when a court act path exists.
                if (fullName != Model.FullName && !string.IsNullOrEmpty(Model.ProcedureActPath))
                {
                    // Replace rewrites every occurrence of the old name. For example, D:\Old
                    // Name\act.pdf becomes D:\New Name\act.pdf when the name changes from "Old
                    // Name" to "New Name".
                    Model.ProcedureActPath = Model.ProcedureActPath.Replace(fullName, Model.FullName);
                    Model.AccountAgreementPath = Model.AccountAgreementPath?.Replace(fullName, Model.FullName);
                }
                return JsonConvert.SerializeObject(Model);
            });
        }

        public Task<string> AppendCourtActAsync()
        {
            return GetHandledTask(() =>
            {
                var courtActPath = View.Invoke(new Func<string>(() => _amaBridge.Добавить_Копию_Суд_Акта(Model.ProcedureId)))?.ToString();
                if (!string.IsNullOrEmpty(courtActPath))
                {
                    // A court act is always labelled with the fixed StringHelper.COURT_DOC_NAME,
                    // whatever the chosen file is called.
                    var doc_name = StringHelper.COURT_DOC_NAME;
                    return JsonConvert.SerializeObject(new DocInfo { FileName = doc_name, Path = courtActPath });
                }
                return null;
            });
        }

        public Task<string> AppendAgreementAsync()
        {
            return GetHandledTask(() =>
            {
                var agreementPath = View.Invoke(new Func<string>(() =>
                {
                    // This file dialog is created and shown inside Invoke, so it opens on the UI
                    // thread. FilterIndex is 1-based, so 1 preselects the docx/pdf filter.
                    using (OpenFileDialog of = new OpenFileDialog())
                    {
                        of.Filter = "Документы (*.docx;*.pdf)|*.docx;*.pdf|Все файлы (*.*)|*.*";
                        of.FilterIndex = 1;
                        of.Title = "Выберите файл";

                        if (of.ShowDialog() == DialogResult.OK)
                        {
                            return of.FileName;
                        }
                        return null;
                    }
                }))?.ToString();
                if (!string.IsNullOrEmpty(agreementPath))
                {
                    var doc_name = StringHelper.AGREEMENT_DOC_NAME;
                    return JsonConvert.SerializeObject(new DocInfo { FileName = doc_name, Path = agreementPath });
                }
                return null;
            });
        }

        public Task<string> EditProcedureAsync()
        {
            return GetHandledTask(() =>
            {
                // Despite its name, debtor holds procedure details, which DebtorInfoMapper.Fill
                // copies into Model.
                var debtor = View.Invoke(new Func<РеквизитыПроцедуры>(() => _amaBridge.Редактировать_Реквизиты_Процедуры(Model.ProcedureId))) as РеквизитыПроцедуры;
                if (debtor == null)
                    return null;
                DebtorInfoMapper.Fill(Model, debtor);
                return JsonConvert.SerializeObject(Model);
            });
        }

        public async void OpenFileAsync(string path)
        {
            // Only an existing file is passed to Process.Start; a null, empty or missing path does
            // nothing. The body has no await, so it runs synchronously.
            if (!string.IsNullOrEmpty(path) && File.Exists(path))
            {
                Process.Start(path);
            }
        }

        public Task<string> UpdateFromAMAAsync()
        {
            return GetHandledTask(() =>
            {
                var procedure = View.Invoke(new Func<РеквизитыПроцедуры>(() => _amaBridge.Получить_актуальные_данные_процедуры(Model.ProcedureId))) as РеквизитыПроцедуры;
                if (procedure == null)
                    return null;
                // The agreement's file name and path are saved before Fill and restored after it,
                // so the agreement the user attached survives a refresh from the bridge.
                var appdoc = (Model.AccountAgreementFileName, Model.AccountAgreementPath);
                DebtorInfoMapper.Fill(Model, procedure);
                Model.AccountAgreementFileName = appdoc.Item1;
                Model.AccountAgreementPath = appdoc.Item2;
                return JsonConvert.SerializeObject(Model);
            });
        }
    }
}
