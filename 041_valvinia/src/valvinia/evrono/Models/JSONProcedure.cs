/*
 * Models a list of procedures for Newtonsoft.Json: JSONProcedure.results holds Procedure items
 * whose data is a DebtorData, which nests the debtor's DebtorDetail and a ManagerSRO carrying a
 * ProcedureSro. JsonProperty attributes map Cyrillic or Latin JSON keys onto English property
 * names, while properties without one, such as id_debtor, детали and manager, use their own names
 * as keys. results starts as an empty list.
 */
using System.Collections.Generic;
using Newtonsoft.Json;


namespace valvinia.evrono.Models
{
    /// <summary>
    /// Процедуры банкротства
    /// </summary>
    public class JSONProcedure
    {
        public List<Procedure> results { get; set; } = new List<Procedure>();
    }

    public class Procedure
    {
        public int id { get; set; }
        public string text { get; set; }
        public DebtorData data { get; set; }
    }

    public class DebtorData
    {
        public int id_debtor {  get; set; }

        /// <summary>
        /// Each attribute fixes the exact JSON key, so renaming the C# property does not change
        /// what is read or written.
        /// </summary>
        [JsonProperty("наименование")]
        public string Name { get; set; }

        [JsonProperty("ИНН")]
        public string INN { get; set; }

        [JsonProperty("ОГРН")]
        public string OGRN { get; set; }

        [JsonProperty("СНИЛС")]
        public string SNILS { get; set; }
        
        /// <summary>
        /// Read from the JSON key id_procedure, not from BankruptId.
        /// </summary>
        [JsonProperty("id_procedure")]
        public int BankruptId { get; set; }
        
        public DebtorDetail детали { get; set; }
        
        public ManagerSRO manager { get; set; }

    }

    public class ManagerSRO
    {
        public int id_manager { get; set; }

        [JsonProperty("LastName")]
        public string LastName { get; set; }
       
        [JsonProperty("FirstName")]
        public string FirstName { get; set; }
       
        [JsonProperty("MiddleName")]
        public string MiddleName { get; set; }

        [JsonProperty("INN")]
        public string INN { get; set; }

        [JsonProperty("SNILS")]
        public string SNILS { get; set; }
       
        [JsonProperty("SRO")]
        public ProcedureSro sro { get; set; }

    }
    

    public class ProcedureSro
    {
        [JsonProperty("RegNum")]
        public string RegNum { get; set; }

        [JsonProperty("Name")]
        public string Name { get; set; }

        [JsonProperty("INN")]
        public string INN { get; set; }

        [JsonProperty("OGRN")]
        public string OGRN { get; set; }

        [JsonProperty("Address")]
        public string Address { get; set; }

    }


}
