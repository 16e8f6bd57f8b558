/*
 * Holds a procedure type name and its list of attached documents, read from and written to JSON
 * under the Cyrillic keys in JsonProperty; both stay null when their key is absent.
 */
using Newtonsoft.Json;

namespace GARTARO.Data.CS.ManagerProcedure.Report.Models.AttachedDocs
{
    public class AttachedDocsSettings
    {
        private string _procedureTypeName;
        private ПриложенныйДокумент[] _documentList;

        [JsonProperty("ТипПроцедуры")]
        public string ProcedureTypeName
        {
            get { return _procedureTypeName; }
            set { _procedureTypeName = value; }
        }

        [JsonProperty("СписокДокументов")]
        public ПриложенныйДокумент[] DocumentList
        {
            get { return _documentList; }
            set { _documentList = value; }
        }
    }
}
