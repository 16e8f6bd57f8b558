/*
 * Keeps a procedure dataset whose first row carries a JSON payload of asset rows in its
 * TextValue17 column, and builds, edits and saves that payload. BuildRowsJson assembles rows from
 * debt-account items, debtors and, for certain ownership types, agreement records, and each row is
 * given its nested shape by CreateRow. ApplyRowValues maps one agreement's stored JSON into such a
 * row, and ReplaceRowAndSave swaps a matching row and writes the payload back through SaveRecord.
 * ToJson gathers debtor and creditor details into one JSON object. HTTP helpers read responses and
 * send string bodies by POST for SubmitRequest. Most members read row 0, so the dataset needs at
 * least one row.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Text;
using System.Net;

using Newtonsoft.Json;

using log4net;

using AmaCore;
using App.Data4;
using App.DocumentScanning;
using App.Resources;
using CreditorRegistry;
using DataAccess;
using DataSync;

namespace App.DebtorData2
{
    public class JsonReportModel : TableSource
    {
        /// <summary>
        /// The parameterless constructor assigns this again with the same value.
        /// </summary>
        protected ILog logger =
            LogManager.GetLogger(typeof(JsonReportModel));

        /// <summary>
        /// Set once by each constructor, and row 0 of its table holds the payload and the
        /// identifiers read below.
        /// </summary>
        private readonly ManagerProcedureDataSet procedure;

        /// <summary>
        /// DeserializeObject turns JSON objects into Dictionary&lt;string, object&gt; and arrays
        /// into object arrays, which is what the casts throughout this class expect.
        /// </summary>
        private System.Web.Script.Serialization.JavaScriptSerializer serializer = 
            new System.Web.Script.Serialization.JavaScriptSerializer();

        /// <summary>
        /// Filled only by LoadValues, which only the parameterless constructor calls.
        /// </summary>
        private Dictionary<string, object> values;

        private Guid recordId;

        /// <summary>
        /// JSON text of the payload row matched by key in the two-argument constructor, and null if
        /// no row matched.
        /// </summary>
        private string address;

        public string Notes;

        /// <summary>
        /// The dataset is new and may be empty, so row 0 is read only when the dataset contains a
        /// row.
        /// </summary>
        public JsonReportModel()
        {
            logger = LogManager.GetLogger(typeof(JsonReportModel));
            serializer = new System.Web.Script.Serialization.JavaScriptSerializer();
            procedure = new ManagerProcedureDataSet();
            if (procedure.A.Rows.Count > 0)
            {
                LoadValues(procedure.A[0].TextValue17);
            }
        }

        /// <summary>
        /// Loads the procedure only; the payload is parsed later, when a method asks for it.
        /// </summary>
        public JsonReportModel(Guid id)
        {
            procedure = ProcedureService.LoadByIdentifier(id);
        }

        /// <summary>
        /// The payload must be a JSON array of objects, otherwise the casts in the loop throw.
        /// Every row whose key field equals key is serialized into address, so with duplicate keys
        /// the last match wins. Equals compares boxed values, so a number stored in the field never
        /// matches the string key.
        /// </summary>
        public JsonReportModel(Guid id, string key)
        {
            recordId = id;
            procedure = ProcedureService.LoadByIdentifier(id);
            SetPayload(GetRow().TextValue17);
            object rows = serializer.DeserializeObject(GetPayload());
            if(key != StringTable.ao())
            {
                foreach(Dictionary<string, object> row in (IEnumerable<object>)rows)
                {
                    if (row[StringTable.Bey()].Equals(key))
                    {
                        SetAddress(serializer.Serialize(row));
                    }
                }
            }
        }

        /// <summary>
        /// Copies the current payload into row 0 and persists the dataset through UpdateBookings
        /// with no further context.
        /// </summary>
        public void SaveRecord()
        {
            procedure.A[0].TextValue17 = GetPayload();
            ProcedureService.UpdateBookings(procedure, null);
        }

        public void Reset()
        {

        }

        public void Validate()
        {

        }

        /// <summary>
        /// Rebuilds the row list in its original order, substituting replacement for every row
        /// whose key field equals the replacement's. If nothing matches, the unchanged rows are
        /// still serialized and saved. Both arguments must be deserialized JSON, an array of
        /// dictionaries and a dictionary, or the casts throw.
        /// </summary>
        public void ReplaceRowAndSave(object rows, object replacement)
        {
            List<object> result = new List<object>();
            Dictionary<string, object> newRow = (Dictionary<string, object>)replacement;
            foreach(object item in (IEnumerable<object>)rows)
            {
                Dictionary<string, object> row = (Dictionary<string, object>)item;
                if (row[StringTable.Bey()].Equals(newRow[StringTable.Bey()]))
                {
                    row = newRow;
                }
                result.Add(row);
            }
            SetPayload(serializer.Serialize(result));
            SaveRecord();
        }

        /// <summary>
        /// Collects rows from three sources and returns them as one JSON array. Debt-account items
        /// come first, skipped when M matches either of two excluded kinds or H is set. Unflagged
        /// debtors follow, and then, when the procedure's ownership GUID is of type e or E, every
        /// non-cash agreement mapped through ApplyRowValues. Each source appends to the same list,
        /// so the order of sources is the order of rows.
        /// </summary>
        public string BuildRowsJson(Guid id)
        {
            DebtAccount accounts = RecordRepository2.LoadByKey(id);
            IList<Dictionary<string, object>> rows =new List<Dictionary<string, object>>() ;
            for(int index = 0; index < accounts.A.ae; ++index)
            {
                DebtAccount.ItemListRow item = accounts.A[index];
                Dictionary<string, object> row = new Dictionary<string, object>();
                string itemAddress = StringTable.ao();
                if ((item.M.Equals(StringTable.atK()) || item.M.Equals(StringTable.BFq()) ||
                    item.M.Equals(StringTable.bRO()) || item.M.Equals(StringTable.BFr())) ||
                    item.M.Equals(StringTable.bRO()))
                {
                    // Only items of the listed kinds whose Bn() is false have their T text parsed
                    // as real-estate info, and its Address becomes the row's location. Other items
                    // keep the default location.
                    if(!item.Bn())
                    {
                        OBVEVO.Domain.ItemInfo.RealEstateInfo realEstate = serializer.Deserialize<OBVEVO.Domain.ItemInfo.RealEstateInfo>(item.T);
                        if(realEstate!=null)
                        {
                            itemAddress =realEstate.Address;
                        }
                    }
                }
                if(!item.M.Equals(StringTable.BIC()) && !item.M.Equals(StringTable.atH()) && !item.H)
                {
                    // item.C is passed as both name and code, and every optional value is
                    // StringTable.ao().
                    rows.Add(CreateRow(item.A.ToString(), item.C, item.M,
                        item.F, item.C, itemAddress,
                        StringTable.ao(), StringTable.ao(), StringTable.ao(),
                        StringTable.ao(), StringTable.ao(), StringTable.ao(),
                        StringTable.ao(), StringTable.ao(), StringTable.ao(),
                        StringTable.ao(), StringTable.ao(), StringTable.ao(),
                        StringTable.ao(), StringTable.ao(), StringTable.ao(),
                        StringTable.ao()));
                }
            }
            try
            {
                DebtorsDataSet debtors = OrderDataAccess.FetchByIdWithFlag(id, false);
                for (int index = 0; index < debtors.Debtors.ac; ++index)
                {
                    DebtorsDataSet.DebtorsRow debtor = debtors.Debtors[index];
                    Dictionary<string, object> row = new Dictionary<string, object>();
                    if(!debtor.IsFlagged)
                    {
                        // A null principal is sent as 0, and the debtor's name fills the location
                        // slot.
                        row = CreateRow(debtor.RecordId.ToString(), debtor.Code, StringTable.atJ(),
                            debtor.IsPrincipalNull()?0:debtor.Principal, debtor.Code, debtor.Name, StringTable.ao(), StringTable.ao(),
                            StringTable.ao(), StringTable.ao(), StringTable.ao(), StringTable.ao(),
                            StringTable.ao(), StringTable.ao(), StringTable.ao(), StringTable.ao(),
                            StringTable.ao(), StringTable.ao(), StringTable.ao(), StringTable.ao(),
                            StringTable.ao(), StringTable.ao());
                        rows.Add(row);
                    }
                }
            }
            catch (Exception ex)
            {
                // Debtor loading failures are logged and then raised again, so the caller receives
                // the exception and gets no partial JSON.
                logger.ErrorFormat(StringTable.EJv(), (object)ex);
                throw ex;
            }

            var procedureRow =  ProcedureService.LoadByIdentifier(id).A[0];
            if (RecordHelper.IsGuidOfType(procedureRow.a, RecordHelper.OwnershipType2.e) ||
                RecordHelper.IsGuidOfType(procedureRow.a, RecordHelper.OwnershipType2.E) )
            {
                var agreements = RecordRepository2.LoadByKind(id);
                foreach (DebtAccount.ItemListRow item in agreements.A)
                {
                    // Each agreement's T text is expected to hold a JSON object of its details.
                    var details = (Dictionary<string, object>)serializer.DeserializeObject(item.T);
                    if(item.B !=RecordHelper.GetEnumGuid(RecordHelper.AssetKind.Cash))
                    {
                        ApplyRowValues(details, rows, item.B, item.A);
                    }
                }
            }
            serializer.Serialize(rows);
            return serializer.Serialize(rows);

        }

        /// <summary>
        /// Appends one row built from an agreement's detail dictionary and returns the same list it
        /// was given. When the flag field bgV is present and true, the list comes back unchanged.
        /// The amount comes from CDM for valuable property, otherwise from CDJ, and the label and
        /// optional values depend on the asset kind. Fields cast with (string) must hold text or
        /// null, otherwise an InvalidCastException is thrown.
        /// </summary>
        public IList<Dictionary<string, object>> ApplyRowValues(
            Dictionary<string, object> source, 
            IList<Dictionary<string, object>> rows, 
            Guid assetKind, Guid itemId)
        {
            Dictionary<string, object> data = new Dictionary<string, object>();
            double amount = 0;
            string value1 = StringTable.ao();
            string value2 = StringTable.ao();
            string value3 = StringTable.ao();
            string value4 = StringTable.ao();
            string value5 = StringTable.ao();
            string value6 = StringTable.ao();
            string value7 = StringTable.ao();
            string value8 = StringTable.ao();
            string value9 = StringTable.ao();
            string value10 = StringTable.ao();
            string value11 = StringTable.ao();
            string value12 = StringTable.ao();
            string value13 = StringTable.ao();
            string value14 = StringTable.ao();
            string value15 = StringTable.ao();
            string value16 = StringTable.ao();
            data = source;
            if (data.ContainsKey(StringTable.bgV()) && Convert.ToBoolean(data[StringTable.bgV()]))
            {
                return rows;
            }

            string label = StringTable.ao();
            if (assetKind == RecordHelper.GetEnumGuid(RecordHelper.AssetKind.ValuableProperty))
            {
                if (!string.IsNullOrEmpty((string)data[StringTable.CDM()]))
                {
                    amount =
                        Convert.ToDouble(
                            data[StringTable.CDM()].ToString().Replace(
                                StringTable.BJ(),
                                StringTable.Pf()));
                }
            }
            else
            {
                if (!string.IsNullOrEmpty((string)data[StringTable.CDJ()]))
                {
                    amount =
                        Convert.ToDouble(
                            data[StringTable.CDJ()].ToString().Replace(
                                StringTable.BJ(),
                                StringTable.Pf()));
                }
            }

            
            // Guid.ToString gives lowercase text, so it is upper-cased before the comparison with
            // the table values below.
            string kind = assetKind.ToString().ToUpper();
            if (kind == StringTable.BoQ())
            {
                // This kind fills value1 to value10, and the next branch fills value11 to value16.
                // Every other kind leaves all sixteen at StringTable.ao().
                label = RecordHelper.GetDocumentLabel(Convert.ToInt32(data[StringTable.vy()].ToString()));
                value1 = (string)data[StringTable.CGc()];
                value2 = (string)data[StringTable.TH()];
                value3 = (string)data[StringTable.EJW()];
                value4 = (string)data[StringTable.EJw()];
                value5 = (string)data[StringTable.EJX()];
                value6 = (string)data[StringTable.EJx()];
                value7 = (string)data[StringTable.EJY()];
                value8 = (string)data[StringTable.EJy()];
                value9 = (string)data[StringTable.EJZ()];
                value10 = (string)data[StringTable.BpO()];
            }
            else if (kind == StringTable.Bop())
            {
                label = RecordHelper.GetStatusLabel(Convert.ToInt32(data[StringTable.vy()].ToString()));
                value11 = (string)data[StringTable.EJz()];
                value12 = (string)data[StringTable.ciH()];
                value13 = (string)data[StringTable.EjA()];
                value14 = (string)data[StringTable.BPL()];
                value15 = (string)data[StringTable.ciH()];
                value16 = (string)data[StringTable.BpI()];
            }
            else if (kind == StringTable.BoS())
            {
                label = RecordHelper.GetPaymentPeriodLabel(Convert.ToInt32(data[StringTable.vy()].ToString()));
            }
            else if (kind == StringTable.BoT() || kind == StringTable.Bor() ||
                kind == StringTable.Bos() || kind == StringTable.BoR())
            {
                label = RecordHelper.GetAssetKindName(assetKind);
            }
            else
            {
                // For kinds not listed above, the label is the first name in the kind's balance
                // group, and it stays StringTable.ao() when the group is empty.
                ItemGroup group = BalanceRepository.LoadByOwner(assetKind);
                if (group.A.G > 0)
                {
                    label = group.A[0].a;
                }
            }
            // The location is read from the nested WD dictionary, which must exist and hold the LY
            // field.
            Dictionary<string, object> nested = (Dictionary<string, object>)data[StringTable.WD()];
            rows.Add(
                CreateRow(itemId.ToString(), (string)data[StringTable.Ks()], label,
                amount, (string)data[StringTable.bHa()], (string)nested[StringTable.LY()],
                value1, value2, value3, value4,
                value5, value6, value7, value8,
                value9, value10, value11, value12,
                value13, value14, value15, value16
                ));
            return rows;
        }
        /// <summary>
        /// Builds a row as nested dictionaries. The top level holds the id, the code and a details
        /// dictionary, and details holds the id, name, kind, code, amount and a place dictionary
        /// containing the location. One set of kind labels adds registration fields taken from
        /// value11 to value16, while another set adds fields taken from value1 to value10. Any
        /// other kind gets only the base fields.
        /// </summary>
        public Dictionary<string, object> CreateRow(string id, string name,
            string kind, double amount, string code, string location,
            string value1 = "", string value2 = "", string value3 = "", string value4 = "",
            string value5 = "", string value6 = "", string value7 = "", string value8 = "",
            string value9 = "", string value10 = "", string value11 = "", string value12 = "",
            string value13 = "", string value14 = "", string value15 = "", string value16 = "")
        {
            Dictionary<string, object> row = new Dictionary<string, object>();
            row[StringTable.BEB()] = id;
            row[StringTable.LY()] = code;
            row[StringTable.Eja()] = new Dictionary<string, object>();
            Dictionary<string, object> details = (Dictionary<string, object>)row[StringTable.Eja()];
            details[StringTable.BEB()] = id;
            details[StringTable.EjB()] = name;
            details[StringTable.BFQ()] = kind;
            details[StringTable.LY()] = code;
            details[StringTable.Ejb()] = amount;
            details[StringTable.EjC()] = new Dictionary<string, object>();
            Dictionary<string, object> place = (Dictionary<string, object>)details[StringTable.EjC()];
            place[StringTable.BCx()] = location;
            if (kind == StringTable.BFq() || kind == StringTable.atK() ||
                kind == StringTable.atL() || kind == StringTable.Ejc() ||
                kind == StringTable.atk() || kind == StringTable.atl() ||
                kind == StringTable.atM())
            {
                // For this set of kinds the kind text is written to two place fields, each
                // followed by one of value15 and value16.
                place[StringTable.Bce()] = kind;
                place[StringTable.EjD()] = value15;
                place[StringTable.Cea()] = kind;
                place[StringTable.Ejd()] = value16;
                details[StringTable.EjE()] = new Dictionary<string, object>();
                Dictionary<string, object> registration = (Dictionary<string, object>)details[StringTable.EjE()];
                registration[StringTable.BCS()] = value11;
                registration[StringTable.BiM()] = value12;
                registration[StringTable.dFh()] = value13;
                registration[StringTable.Eje()] = value14;
            }
            else if (kind == StringTable.bzH() || kind == StringTable.ato() ||
                kind == StringTable.atP() || kind == StringTable.atp() ||
                kind == StringTable.atQ() || kind == StringTable.atq() ||
                kind == StringTable.atR() || kind == StringTable.atr())
            {
                details[StringTable.EjF()] = StringTable.ao();
                details[StringTable.Ejf()] = value1;
                details[StringTable.EjG()] = value2;
                details[StringTable.Ejg()] = value3;
                details[StringTable.EjH()] = value4;
                details[StringTable.Ejh()] = value4;
                details[StringTable.BiM()] = new Dictionary<string, object>();
                Dictionary<string, object> registration = (Dictionary<string, object>)details[StringTable.BiM()];
                registration[StringTable.EjI()] = value5;
                registration[StringTable.Eji()] = value6;
                registration[StringTable.EjJ()] = value7;
                details[StringTable.Ejj()] = value8;
                details[StringTable.EjK()] = StringTable.ao();
                details[StringTable.Ejk()] = new Dictionary<string, object>();
                Dictionary<string, object> extra = (Dictionary<string, object>)details[StringTable.Ejk()];
                extra[StringTable.EjL()] = value9;
                extra[StringTable.Ejl()] = StringTable.ao();
                details[StringTable.EjM()] = value10;
            }
            return row;
        }
        public string ToJson(Guid id)
        {
            // Combines the full debtor information, a second debtor lookup, the creditor details
            // keyed by IdentifierValue4 and today's date in long form into one JSON object. All
            // three lookups come from row 0.
            return JsonConvert.SerializeObject(
                new Dictionary<string, object>(){
                { StringTable.bDN(), DebtorRepository.GetDebtorFullInfo(GetRow().B) },
                { StringTable.Bht(), DebtorRepository2.C(GetRow().A) },
                { StringTable.BNC(), ProcedureService.BuildCreditorDetails(GetRow().IdentifierValue4) },
                { StringTable.Ejm(), CommonHelpers.FormatDate(DateTime.Today, CommonHelpers.DateMode.Long) }
            });
        }
        [System.Runtime.CompilerServices.SpecialName]
        public Guid GetRecordKey()
        {
            return GetRow().IdentifierValue4;
        }
        [System.Runtime.CompilerServices.SpecialName]
        private ManagerProcedureDataSet.ManagerProcedureRow GetRow()
        {
            // Row 0 of the dataset, and indexing throws when the table has no rows.
            return procedure.A[0];
        }

        [System.Runtime.CompilerServices.SpecialName]
        public string GetPayload()
        {
            // Returns StringTable.ao() when the guarding column is null, otherwise the stored
            // payload.
            return GetRow().IsColumn34Null() ? StringTable.ao() : GetRow().TextValue17;
        }
        [System.Runtime.CompilerServices.SpecialName]
        public void SetPayload(string payload)
        {
            GetRow().TextValue17 = payload;
        }
        [System.Runtime.CompilerServices.SpecialName]
        public string GetAddress()
        {
            // Uses the same null check as GetPayload, so a null guarding column hides any stored
            // address.
            return GetRow().IsColumn34Null() ? StringTable.ao() : address;
        }
        [System.Runtime.CompilerServices.SpecialName]
        public void SetAddress(string value)
        {
            address = value;
        }

        public override System.Data.DataTable BuildTable()
        {
            // Returns the dataset's own procedure table.
            return procedure.A;
        }

        private void LoadValues(string json)
        {
            // The JSON must describe an object, because an array fails the dictionary cast.
            values = (Dictionary<string, object>)serializer.DeserializeObject(json);
        }

        /// <summary>
        /// A 200 response returns the whole body. Any other status returns at most the first 100
        /// lines, each ending with a line break, e.g. a 250-line error page yields its first 100
        /// lines. A null line stops reading early.
        /// </summary>
        private static string ReadResponse(HttpStatusCode status, StreamReader reader)
        {
            if (HttpStatusCode.OK == status)
            {
                return reader.ReadToEnd();
            }

            StringBuilder text = new StringBuilder();
            for (int lineIndex = 0; lineIndex < 100; lineIndex++)
            {
                string line = reader.ReadLine();
                if (line == null)
                {
                    break;
                }
                text.AppendLine(line);
            }
            return text.ToString();
        }

        private WebProxy CreateProxy(AppConfig config) =>
            new WebProxy(config.ProxyHost, config.ProxyPort);

        /// <summary>
        /// Sends a GET request, through the configured proxy when UseSystemProxy is set.
        /// HttpWebRequest raises a WebException for error statuses. One that carries a non-OK
        /// response is logged and reported with that status and the StringTable.dUq() text. Any
        /// other WebException falls through to BadRequest and the same text, and exceptions of
        /// other types propagate.
        /// </summary>
        private string Get(string url, out HttpStatusCode status)
        {
            HttpWebRequest request = (HttpWebRequest)WebRequest.Create(url);
            AppConfig config = AppConfig.k();
            if (AppConfig.k().UseSystemProxy)
            {
                request.Proxy = CreateProxy(config);
            }

            try
            {
                using (HttpWebResponse response = (HttpWebResponse)request.GetResponse())
                {
                    using (Stream stream = response.GetResponseStream())
                    {
                        using (StreamReader reader = new StreamReader(stream, Encoding.UTF8))
                        {
                            status = response.StatusCode;
                            return ReadResponse(status, reader);
                        }
                    }
                }
            }
            catch (WebException ex)
            {
                HttpWebResponse response = (HttpWebResponse)ex.Response;
                if (response != null && response.StatusCode != HttpStatusCode.OK)
                {
                    status = response.StatusCode;
                    logger.Error(ex.Response, ex);
                    return StringTable.dUq();
                }
            }

            status = HttpStatusCode.BadRequest;
            return StringTable.dUq();
        }

        /// <summary>
        /// Has no catch, so a WebException raised for an error status reaches the caller.
        /// </summary>
        private static string GetResponseText(HttpWebRequest request, out HttpStatusCode status)
        {
            using (HttpWebResponse response = (HttpWebResponse)request.GetResponse())
            {
                using (Stream stream = response.GetResponseStream())
                {
                    using (StreamReader reader = new StreamReader(stream, Encoding.UTF8))
                    {
                        status = response.StatusCode;
                        return ReadResponse(status, reader);
                    }
                }
            }
        }

        /// <summary>
        /// The content length is set before the request stream is opened, and the stream is closed
        /// before the response is read.
        /// </summary>
        private string Post(string url, string body, out HttpStatusCode status)
        {
            HttpWebRequest request = (HttpWebRequest)WebRequest.Create(url);
            request.Method = StringTable.aK();
            // ContentLength counts the bytes of the body encoded as UTF-8, so it matches what is
            // written below.
            request.ContentLength = Encoding.UTF8.GetByteCount(body);
            request.ContentType = StringTable.Z();
            using (Stream stream = request.GetRequestStream())
            {
                byte[] bytes = Encoding.UTF8.GetBytes(body);
                stream.Write(bytes, 0, bytes.Length);
                stream.Flush();
                stream.Close();
            }

            return GetResponseText(request, out status);
        }

        /// <summary>
        /// Reads the url, method and body properties by reflection and prefixes the url with
        /// StringTable.dJZ() unless it already starts with StringTable.ByK(). Only a string body is
        /// posted. Other bodies send nothing, and the response text and status are discarded.
        /// Exceptions from Post propagate.
        /// </summary>
        public void SubmitRequest(object request)
        {
            string url = (string)GetPropertyValue(request, StringTable.Wd());
            if (!url.StartsWith(StringTable.ByK()))
            {
                url = StringTable.dJZ() + url;
            }

            string httpMethod = (string)GetPropertyValue(request, StringTable.vy());
            HttpStatusCode status = HttpStatusCode.InternalServerError;
            object body = GetPropertyValue(request, StringTable.bMh());
            if (body is string)
            {
                _ = Post(url, (string)body, out status);
            }
        }

        /// <summary>
        /// Reads a property value through InvokeMember, and a null target throws a
        /// NullReferenceException at GetType.
        /// </summary>
        private static object GetPropertyValue(object target, string propertyName)
        {
            return target.GetType().InvokeMember(propertyName, System.Reflection.BindingFlags.GetProperty,
                null, target,
                new object[0]);
        }
    }
}
