/*
 * Newtonsoft.Json models for a debtor record: JSONDebtor wraps one DebtorDetail under results, and
 * DebtorDetail nests a JSONDebtorPassport under паспорт. No attributes rename anything, so the
 * Cyrillic property names themselves are the JSON keys and must match the incoming keys. Dates
 * stay plain strings, so no date parsing happens here. DebtorDetail is also reused as
 * DebtorData.детали in the procedure model.
 */
using Newtonsoft.Json;

namespace valvinia.evrono.Models
{
    public class JSONDebtor
    {
        public DebtorDetail results { get; set; }
    }

    public class DebtorDetail
    {
        public JSONDebtorPassport паспорт { get; set; }
        
        public string дата_рождения { get; set; }
        
        public string место_рождения { get; set; }
        
        public string адрес_регистрации { get; set; }
        
        public string наименование_суда { get; set; }
        
        public string дата_решения { get; set; }
        
        public string дата_заявления { get; set; }
        
        public string основание_введения { get; set; }
        
        public string номер_дела { get; set; }
        
        public string номер_сообщения_в_ефрсб { get; set; }
        
        public string PostAddress { get; set; }
        
        public string тип_процедуры { get; set; }
    }

    public class JSONDebtorPassport
    {
        public string серия { get; set; }
        
        public string номер { get; set; }
        
        public string дата { get; set; }
        
        public string выдан { get; set; }
        
        public string код { get; set; }

    }
}
