/*
 * Gathers the data that fills an HTML template for one manager procedure. The constructor loads
 * the procedure row and then the debtor and manager rows it references, so subclasses can read all
 * three fields when they build their static and item data. The JSON methods serialize whatever the
 * subclass returns using Newtonsoft.Json.
 */
using GARTARO.Data.CS.Documents.HtmlToDocument.Interface;
using Newtonsoft.Json;
using OBVEVO.Data.BO;
using static OBVEVO.Data.DeptorDS;
using static OBVEVO.Data.ManagerDS;
using static OBVEVO.Data.ManagerProcedureDS;
using System;
using System.Collections.Generic;
using System.Linq;

namespace GARTARO.Data.CS.Documents.HtmlToDocument.Base
{
    public abstract class BaseHtmlContentController<TStaticData, TItemsData> : IHtmlContentController
    {
        protected DeptorRow debtorRow;

        protected ManagerRow managerRow;

        protected ManagerProcedureRow manProcRow;

        public abstract IDocumentPathGenerator PathGenerator { get; }
        public abstract TItemsData[] GetItemsDataForDocument();

        public abstract TStaticData GetStaticDataForDocument();

        public BaseHtmlContentController(Guid manProcID)
        {
            InitNecessaryRows(manProcID);
        }

        private void InitNecessaryRows(Guid manProcID)
        {
            // The order matters, because the debtor and manager ids are read from the procedure
            // row; a missing row of any of the three stops construction with an exception.
            manProcRow = ManagerProcedureBO.GetByManProcId(manProcID).ManagerProcedure.FirstOrDefault();
            if (manProcRow == null) { throw new Exception("Процедура не найдена!"); }


            debtorRow = DeptorBO.GetById(manProcRow.deptor_id).Deptor.FirstOrDefault();
            if (debtorRow == null) { throw new Exception("Должник не найден!"); }

            managerRow = ManagerBO.GetById(manProcRow.manager_id).Manager.FirstOrDefault();
            if (managerRow == null) { throw new Exception("Управляющий не найден!"); }
        }

        /// <summary>
        /// By default no images are supplied; subclasses can override this to return images keyed
        /// by name.
        /// </summary>
        public virtual Dictionary<string, ImageWithSizeInfo> GetImagesForDocument() => null;

        /// <summary>
        /// Each call rebuilds the items from the subclass before serializing, so nothing is cached
        /// between calls.
        /// </summary>
        public string GetItemsJsonForDocument() => JsonConvert.SerializeObject(GetItemsDataForDocument());

        public string GetStaticDataJsonForDocument() => JsonConvert.SerializeObject(GetStaticDataForDocument());
    }
}
