/*
 * COM-visible object behind the manager requisites HTML page; its Model is the state that every
 * method reads or replaces. GetContentAsync hands the model out as JSON, and SaveAsync replaces it
 * from JSON and closes the dialog with OK, which is the result FromBuilder checks before returning
 * Model. The edit methods call the IМетоды bridge through View.Invoke, cast the object result
 * back, map it into Model with ManagerInfoMapper and return JSON, or null when the bridge gives
 * nothing. SaveDocAs renders a document to a temp file, stores it through the bridge and then
 * deletes the temp copy.
 */
using valvinia.mod.obledor.bind_gartaro;
using qualavik.obledor.Documents;
using qualavik.obledor.Helpers;
using qualavik.obledor.Model;
using Newtonsoft.Json;
using System;
using System.Diagnostics;
using System.IO;
using System.Runtime.InteropServices;
using System.Threading.Tasks;

namespace qualavik.obledor.Forms
{
    //------------------------------------------------------------------
    [ComVisible(true)]
    public class ManagerInfoExternal : BaseWebExternal
    {
        /// <summary>
        /// The constructor overwrites this initial empty instance with the model passed in, and
        /// SaveAsync later replaces it wholesale.
        /// </summary>
        internal Model.ManagerInfoModel Model { get; private set; } = new Model.ManagerInfoModel();

        private readonly IМетоды _amaBridge;

        private const string DOCX_FORMAT = ".docx";
        private const string PDF_FORMAT = ".pdf";
        
        //------------------------------------------------------------------
        public ManagerInfoExternal(Model.ManagerInfoModel model, IМетоды ama)
        {
            Model = model;
            _amaBridge = ama;
        }
        //------------------------------------------------------------------
        public override Task<string> GetContentAsync()
        {
            return GetHandledTask<string>(
                () =>
                {
                    return JsonConvert.SerializeObject(Model);
                },
                nameof(GetContentAsync));
        }
        //------------------------------------------------------------------
        public override async void SaveAsync(string dataJSON)
        {
            await GetHandledTask(
              () =>
              {
                  // The JSON is deserialized into a new model, so Id must be carried over by hand;
                  // without this the returned model would hold whatever Id the JSON has.
                  string lastId = Model.Id;
                  Model = JsonConvert.DeserializeObject<Model.ManagerInfoModel>(dataJSON);
                  Model.Id = lastId;
                  // OK ends the modal dialog with the result FromBuilder checks, so only a save
                  // makes it return Model.
                  View.DialogResult = System.Windows.Forms.DialogResult.OK;
              },
              nameof(SaveAsync));
        }
        //------------------------------------------------------------------
        public Task<string> SaveDocAs(string content, string extension)
        {
            // The random temp name takes the requested extension, e.g. "k3x9ab2q.w1z" with ".pdf"
            // becomes "k3x9ab2q.pdf". Extensions are compared exactly, so only ".pdf" and ".docx"
            // in lower case and with the dot are accepted; any other value throws
            // ArgumentException before a task is created.
            string fileName = Path.ChangeExtension(Path.GetRandomFileName(), extension);
            string tempPath = Path.Combine(Path.GetTempPath(), fileName);

            if(extension == PDF_FORMAT) 
            {
                // The PDF is printed by the view, and content is not used; the continuation then
                // stores the printed file and returns its DocInfo as JSON.
                return GetHandledTask(View.PrintPdfAsync(tempPath), nameof(SaveDocAs)).ContinueWith(t =>
                {
                    var result = GetAppDocInFileStorage(tempPath);
                    return JsonConvert.SerializeObject(result);
                });
            }

            if(extension == DOCX_FORMAT) 
            {
                return GetHandledTask(
                () =>
                {
                    DocumentConverter.HtmlToDocx(content, tempPath);
                    var result = GetAppDocInFileStorage(tempPath);
                    return JsonConvert.SerializeObject(result);
                },
                  nameof(SaveDocAs));
            }

            throw new ArgumentException("Неизвестный формат документа!", nameof(extension));
        }

        public Task<string> EditPassportAsync()
        {
            return GetHandledTask(
             () =>
             {
                 // The bridge result is turned into a string; if it is null or empty, nothing was
                 // added and the page gets null.
                 var passportCopy = View.Invoke(new Func<string>(() =>
                 {
                     return _amaBridge.Добавить_Копию_Паспорта_АУ(Model.Id);
                 }))?.ToString();

                 if (!string.IsNullOrEmpty(passportCopy))
                 {
                     // FileName is the stored path without its folder or extension, e.g. a path
                     // ending in passport.pdf gives "passport".
                     string lastIdPart = Path.GetFileNameWithoutExtension(passportCopy);
                     return JsonConvert.SerializeObject(new DocInfo()
                     {
                         FileName = lastIdPart,
                         Path = passportCopy
                     });
                 }

                 return null;
             },
          nameof(EditPassportAsync));
        }

        //------------------------------------------------------------------
        public Task<string> EditELKAsync() 
        {
            return GetHandledTask(
             () =>
             {
                 var viewResult = View.Invoke(new Func<qualavik.obledor.seed.УчетныеДанныеЕЛК>(() =>
                 {
                     return _amaBridge.Редактировать_данные_ЕЛК(Model.Id);
                 }));

                 // If the result is null or not of the expected type, Model is left untouched and
                 // null is returned.
                 var elkMetodResul = viewResult as qualavik.obledor.seed.УчетныеДанныеЕЛК;

                 if (elkMetodResul == null)
                 {
                     return null;
                 }

                 // Only the ELK part of the model is refreshed and sent back, whereas
                 // EditManagerAsync returns the whole model.
                 ManagerInfoMapper.Fill(Model.ElkData, elkMetodResul);
                 return JsonConvert.SerializeObject(Model.ElkData);
             },
          nameof(EditELKAsync));
        }
        //------------------------------------------------------------------
        public Task<string> EditManagerAsync()
        {
            return GetHandledTask(
              () =>
              {
                  var viewResult = View.Invoke(new Func<qualavik.obledor.seed.РеквизитыАУ>(() =>
                  {
                      return _amaBridge.Редактировать_Реквизиты_АУ(Model.Id);
                  }));

                  var managerMetodResul = viewResult as qualavik.obledor.seed.РеквизитыАУ;

                  if (managerMetodResul == null)
                  {
                      return null;
                  }

                  ManagerInfoMapper.FillManagerInfo(Model, managerMetodResul);
                  return JsonConvert.SerializeObject(Model);
              },
           nameof(EditManagerAsync));
        }
        //------------------------------------------------------------------
        public Task<string> UpdateFromAMAAsync()
        {
            return GetHandledTask(
              () =>
              {
                  // Same flow as EditManagerAsync; the only difference is the bridge method
                  // called.
                  var viewResult = View.Invoke(new Func<qualavik.obledor.seed.РеквизитыАУ>(() =>
                  {
                      return _amaBridge.Получить_актуальные_данные_АУ(Model.Id);
                  }));

                  var managerMetodResul = viewResult as qualavik.obledor.seed.РеквизитыАУ;

                  if (managerMetodResul == null)
                  {
                      return null;
                  }

                  ManagerInfoMapper.FillManagerInfo(Model, managerMetodResul);
                  return JsonConvert.SerializeObject(Model);
              },
           nameof(UpdateFromAMAAsync));
        }

        public Task<string> GetNowDate()
        {
            return GetHandledTask(
              () =>
              {
                  // ToShortDateString follows the current culture, so the format depends on the
                  // machine's settings.
                  return _amaBridge.GetNow().ToShortDateString();
              },
           nameof(GetNowDate));
        }

        public async void OpenFileAsync(string path)
        {
            // Only a non-empty path to an existing file reaches Process.Start; any other path does
            // nothing.
            if (!string.IsNullOrEmpty(path) && File.Exists(path))
            {
                Process.Start(path);
            }
        }

        private DocInfo GetAppDocInFileStorage(string tempPath) 
        {
            // The bridge receives Model.Id and the temp path and returns the saved path. Once the
            // call returns, the temp copy is deleted. A null result yields a DocInfo with null
            // FileName and Path.
            string savedFile = View.Invoke(new Func<string>(() =>
            {
                return _amaBridge.Записать_ПДН_в_СКБ_в_ФХ(Model.Id, tempPath);
            }))?.ToString();

            if (File.Exists(tempPath))
            {
                File.Delete(tempPath);
            }

            return new DocInfo
            {
                FileName = Path.GetFileNameWithoutExtension(savedFile),
                Path = savedFile
            };
        }
    }
}
