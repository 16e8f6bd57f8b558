/*
 * Backs the web page of the dialog that adds a procedure, and is exposed to the page through COM.
 * It hands the page the current model as JSON and takes edited JSON back on save. It also pages
 * through procedure search results from the bridge. Every entry point runs inside GetHandledTask,
 * so a failure is logged under the calling method's name. Saving replaces Model as a whole and
 * sets the view's DialogResult to OK, so the hosting form can read Model once the dialog closes.
 */
using qualavik.obledor.Core.Forms;
using qualavik.obledor.Helpers;
using qualavik.obledor.Model;
using qualavik.obledor.seed;
using valvinia.mod.obledor.bind_gartaro;
using Newtonsoft.Json;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Runtime.InteropServices;
using System.Threading.Tasks;
using System.Windows.Forms;

namespace qualavik.obledor.Forms
{
    [ComVisible(true)]
    public class AddProcedureExternal : BaseWebExternal
    {
        private readonly IМетоды _amaBridge;

        /// <summary>
        /// The initializer leaves a usable empty model when the constructor receives a null model.
        /// </summary>
        internal ProcedureAppModel Model { get; private set; } = new ProcedureAppModel();

        public AddProcedureExternal(ProcedureAppModel model, IМетоды ama)
        {
            if (model != null)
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
                Model = JsonConvert.DeserializeObject<ProcedureAppModel>(dataJSON);
                // The nested DebtorProcedure and Manager objects are given the top-level ids that
                // came in the same JSON, so the ids stay in step after deserialization.
                Model.DebtorProcedure.DebtorId = Model.DebtorId;
                Model.DebtorProcedure.ProcedureId = Model.ManprocId;
                Model.Manager.Id = Model.ManagerId;
                View.DialogResult = DialogResult.OK;
            });
        }

        /// <summary>
        /// This lock is static, so all instances share it and only one search loop calls the bridge
        /// at a time.
        /// </summary>
        static readonly object _lock = new object();
        public Task<string> FindProcedureAsync(string query, int pageIndex = 0, int pageSize = 10)
        {
            return GetHandledTask(() =>
            {
                РеквизитыПроцедуры[] proceduresInfo = null;
                List<ProcedureModel> result = new List<ProcedureModel>();
                lock (_lock)
                {
                    // The first pass always runs because proceduresInfo starts null. The loop then
                    // fetches the next page while fewer than pageSize results are kept and the
                    // last page was full. Example with pageSize 10: page 0 returns 10 rows and 3
                    // are filtered out, leaving 7. Page 1 returns 4 rows, giving 11, and the loop
                    // stops because 4 is not 10.
                    while (proceduresInfo == null || result.Count < pageSize && proceduresInfo.Length == pageSize)
                    {
                        proceduresInfo = _amaBridge.Поиск_процедур(query, pageIndex++, pageSize);
                        if (proceduresInfo == null)
                            break;
                        if (proceduresInfo.Length == 0)
                            break;
                        // Procedures whose ama_Id is already in
                        // SpecialAccountAppExternal.SelectedManprocIds are dropped before they are
                        // mapped to ProcedureModel.
                        result.AddRange(proceduresInfo?.Where(p => !SpecialAccountAppExternal.SelectedManprocIds.Contains(p.ama_Id))?.Select(t => new ProcedureModel().Fill(t)) ?? null);
                    }
                }
                // Take trims any surplus from the last page fetched, such as the 11 rows in the
                // example above, down to pageSize.
                return JsonConvert.SerializeObject(result.Take(pageSize).ToArray());
            });
        }
    }
}
