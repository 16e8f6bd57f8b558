/*
 * COM-visible object behind the special account application page. It holds a model that lists
 * procedures, and it lets the page edit each procedure's debtor and manager through nested
 * FromBuilder dialogs, add or remove procedures, and build or send the application.
 * SelectedManprocIds is static, so all instances share one set; each constructor clears and
 * refills it, and adding or removing a procedure keeps it in step with the model. Debtor and
 * manager edits go through StringHelper.Copy and are written back only when the nested dialog
 * returns a model. CreateApplicationInternal rebuilds the model from the page's JSON, generates
 * the archive, stores it through the bridge and replaces Model.
 */
using valvinia.mod.obledor.bind_gartaro;
using qualavik.obledor.Documents;
using qualavik.obledor.Helpers;
using qualavik.obledor.Model;
using qualavik.obledor.seed;
using Newtonsoft.Json;
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Runtime.InteropServices;
using System.Threading.Tasks;
using System.Xml.Linq;

namespace qualavik.obledor.Forms
{
    //------------------------------------------------------------------
    [ComVisible(true)]
    public class SpecialAccountAppExternal : BaseWebExternal
    {
        /// <summary>
        /// Being a HashSet, it keeps one entry per ManprocId, so adding an id that is already
        /// present changes nothing.
        /// </summary>
        public static readonly HashSet<string> SelectedManprocIds = new HashSet<string>();
        internal Model.SpecialAccoutAppModel Model { get; private set; } = new Model.SpecialAccoutAppModel();

        private readonly IМетоды _amaBridge;

        //------------------------------------------------------------------
        public SpecialAccountAppExternal(Model.SpecialAccoutAppModel model, IМетоды ama)
        {
            Model = model;
            _amaBridge = ama;
            // Clearing first drops ids left behind by any earlier instance.
            SelectedManprocIds.Clear();

            foreach (var service in model.Procedures)
            {
                SelectedManprocIds.Add(service.ManprocId);
            }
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
        public override void SaveAsync(string dataJSON)
        {
        }

        public Task<string> EditDebtorAsync(string manprocId)
        {
            return GetHandledTask(
              () =>
              {
                  var service = Model.Procedures.FirstOrDefault(p => p.ManprocId == manprocId);
                  // An unknown manprocId yields an empty string, not null.
                  if (service == null) return string.Empty;

                  Model.DebtorInfoModel debtorCopy = StringHelper.Copy(service.DebtorProcedure);
                  // The procedure's ids are set on the debtor model before the dialog opens, and
                  // they are set again on the returned model so that it matches its procedure.
                  debtorCopy.DebtorId = service.DebtorId;
                  debtorCopy.ProcedureId = service.ManprocId;

                  var viewResult = View.Invoke(new Func<Model.DebtorInfoModel>(() =>
                  {
                      return FromBuilder.OpenFormDialog(debtorCopy, _amaBridge, View as System.Windows.Forms.IWin32Window);
                  }));

                  Model.DebtorInfoModel debtorResult = viewResult as Model.DebtorInfoModel;
                  if (debtorResult != null)
                  {
                      service.DebtorProcedure = debtorResult;
                      service.DebtorProcedure.DebtorId = service.DebtorId;
                      service.DebtorProcedure.ProcedureId = service.ManprocId;
                  }

                  // After a cancel this serializes the unchanged DebtorProcedure, so the page
                  // still gets the current debtor.
                  return JsonConvert.SerializeObject(service.DebtorProcedure);
              },
           nameof(EditDebtorAsync));
        }

        public async void ShowAccountsAsync(string manprocId)
        {
            await GetHandledTask(
              () =>
              {
                  View.Invoke(new Action(() =>
                  {
                      _amaBridge.Открыть_счета_должника(manprocId);
                  }));
              },
           nameof(ShowAccountsAsync));
        }


        public Task<string> EditManagerAsync(string manprocId)
        {
            return GetHandledTask(
              () =>
              {
                  var procedure = Model.Procedures.FirstOrDefault(p => p.ManprocId == manprocId);
                  if (procedure == null) return string.Empty;

                  ManagerInfoModel managerCopy = StringHelper.Copy(procedure.Manager);
                  managerCopy.Id = procedure.ManagerId;

                  var factoryResult = View.Invoke(new Func<ManagerInfoModel>(() =>
                  {
                      return FromBuilder.OpenFormDialog(managerCopy, _amaBridge, View as System.Windows.Forms.IWin32Window);
                  }));

                  ManagerInfoModel managerResult = factoryResult as ManagerInfoModel;
                  if (managerResult != null)
                  {
                      procedure.Manager = managerResult;
                      procedure.Manager.Id = procedure.ManagerId;

                      // Every procedure with the same ManagerId receives the same returned
                      // instance, so a manager edited from one row shows in all of them. After a
                      // cancel, managerResult is null and the page gets the JSON "null".
                      foreach (var item in Model.Procedures.Where(p => p.ManagerId == procedure.ManagerId))
                      {
                          item.Manager = managerResult;
                      }
                  }

                  return JsonConvert.SerializeObject(managerResult);
              },
           nameof(EditManagerAsync));
        }

        public Task<string> AddProcedureAsync()
        {
            return GetHandledTask(
              () =>
              {
                  var result = View.Invoke(new Func<string>(() =>
                  {
                      // A returned procedure is reported to statistics, refreshed with the
                      // bridge's current data for its ManprocId, and added to both the model and
                      // SelectedManprocIds; a cancelled dialog yields an empty string.
                      var procedure = FromBuilder.OpenFormDialog(new ProcedureAppModel(), _amaBridge, View as System.Windows.Forms.IWin32Window);
                      if (procedure != null)
                      {
                          _amaBridge.Отправить_метку_статистики(МеткиСтатистики.Добавили_должника_в_заявку);
                          ProcedureAppMapper.Fill(procedure, _amaBridge.Получить_актуальные_данные_процедуры(procedure.ManprocId));

                          Model.Procedures.Add(procedure);
                          SelectedManprocIds.Add(procedure.ManprocId);

                          return JsonConvert.SerializeObject(procedure);
                      }
                      return string.Empty;
                  }));

                  // View.Invoke returns an object; the delegate returns a string on both branches.
                  return result.ToString();
              },
           nameof(AddProcedureAsync));
        }

        public Task<bool> CreateApplicationAsync(string dataJSON)
        {
            return GetHandledTask(
            () =>
            {
                View.Invoke(new Action(() =>
                {
                    CreateApplicationInternal(dataJSON);
                    if (!string.IsNullOrEmpty(Model.ApplicationPath))
                    {
                        if (File.Exists(Model.ApplicationPath))
                        {
                            // Explorer opens with the stored application selected, but only when
                            // the path is set and the file exists.
                            Process.Start("explorer.exe", "/select, \"" + Model.ApplicationPath + "\"");
                        }
                    }
                }));
                // The lambda returns false in every case; success shows only through
                // Model.ApplicationPath.
                return false;
            },
            nameof(CreateApplicationAsync));
        }

        public Task<bool> SendApplicationAsync(string dataJSON)
        {
            // The statistics label is sent before the task is created, so it goes out even if
            // building the application then fails.
            _amaBridge.Отправить_метку_статистики(МеткиСтатистики.Отправить_в_банк);
            return GetHandledTask(
            () =>
            {
                View.Invoke(new Action(() =>
                {
                    CreateApplicationInternal(dataJSON);

                    // If the generator produced no file, Model is not replaced and WithSending is
                    // set on the previous model. OK does not change what FromBuilder returns for
                    // this model type, because that case ignores the dialog result.
                    Model.WithSending = true;
                    View.DialogResult = System.Windows.Forms.DialogResult.OK;
                }));
                return false;
            },
            nameof(SendApplicationAsync));
        }

        public async void RemoveProcedureAsync(string manprocId)
        {
            await GetHandledTask(
              () =>
              {
                  // The id leaves the shared set even when no procedure in the model has it.
                  SelectedManprocIds.Remove(manprocId);

                  var procedure = Model.Procedures.FirstOrDefault(p => p.ManprocId == manprocId);
                  if (procedure != null)
                  {
                      Model.Procedures.Remove(procedure);
                  }
              },
           nameof(RemoveProcedureAsync));
        }

        public async void OpenInstructionAsync()
        {
            await GetHandledTask(
              () =>
              {
                  _amaBridge.Открыть_инструкцию();
              },
           nameof(OpenInstructionAsync));
        }

        /// <summary>
        /// Copies the procedure-level ids into the nested debtor and manager models, the same
        /// pairing that the edit methods keep; both nested models must be non-null.
        /// </summary>
        private void RestoreId(ProcedureModel model) 
        {
            model.DebtorProcedure.DebtorId = model.DebtorId;
            model.DebtorProcedure.ProcedureId = model.ManprocId;
            model.Manager.Id = model.ManagerId;
        }

        private void CreateApplicationInternal(string dataJSON) 
        {
            var model = JsonConvert.DeserializeObject<Model.SpecialAccoutAppModel>(dataJSON);
            // The date comes from the bridge's clock, written as two-digit day, two-digit month
            // and four-digit year separated by dots.
            model.ApplicationDate = _amaBridge.GetNow().ToString("dd.MM.yyyy");
                    
            foreach (var item in model.Procedures)
            {
                RestoreId(item);
            }

            var docFile = SpecialAccountAppGenerator.CreateZipForApplication(model);
            // An empty result from the generator leaves Model and any existing application file
            // unchanged.
            if (!string.IsNullOrEmpty(docFile))
            {
                docFile = _amaBridge.Записать_заявку_в_СКБ_в_ФХ(docFile);
                // The earlier application file named in the page's JSON is deleted only after the
                // new file has been stored, and its path is then replaced.
                if (!string.IsNullOrEmpty(model.ApplicationPath))
                {
                    if (File.Exists(model.ApplicationPath))
                    {
                        File.Delete(model.ApplicationPath);
                    }
                }
                model.ApplicationPath = docFile;

                Model = model;
                _amaBridge.Отправить_метку_статистики(МеткиСтатистики.Сформировали_заявку);
            }
        }
    }
}
