/*
 * Declares data contracts shaped for DataContractJsonSerializer: the unpacked license with its
 * limits, hardware identifiers and flagged procedures, plus manager and procedure records,
 * workplace blocking results, session details, version lists and temporary-license status. Members
 * marked DataMember go to JSON under their property names unless a Name is given.
 * create_manager_record carries no contract attributes, and ProcedureStatus holds only constants.
 * stored_procedure and shortlived_license_info send themselves to the server through a new
 * SLFunctions instance.
 */
using System;
using System.Collections.Generic;
using System.Runtime.Serialization;


namespace GARTARO.ServerLicense.Models
{
    /// <summary>
    /// A reply whose answer and date both stay strings; nothing here turns them into a bool or a
    /// DateTime.
    /// </summary>
    [DataContract]
    public class boolean_answer
    {
        public void BlockObfuscator()
        {
        }

        [DataMember]
        public string answer { get; set; }

        [DataMember]
        public string date { get; set; }
    }

    [DataContract]
    public class license_unpacked
    {
        public void BlockObfuscator()
        {
        }

        [DataMember]
        public string edition { get; set; }

        [DataMember]
        public string version { get; set; }

        [DataMember]
        public string email { get; set; }

        [DataMember]
        public string phone { get; set; }

        [DataMember]
        public string mac { get; set; }

        [DataMember]
        public string pcname { get; set; }

        /// <summary>
        /// The counts are JSON numbers; when a member is absent from the input, the serializer
        /// leaves it at 0.
        /// </summary>
        [DataMember]
        public int work_place_count { get; set; }

        [DataMember]
        public int manager_count { get; set; }

        [DataMember]
        public int debtors_count { get; set; }

        /// <summary>
        /// Kept as a string rather than a bool, so callers compare text.
        /// </summary>
        [DataMember]
        public string blocked { get; set; }

        [DataMember]
        public string tech_support { get; set; }

        [DataMember]
        public string trial_date_start { get; set; }

        [DataMember]
        public int active_manager_count { get; set; }

        [DataMember]
        public string processor_id { get; set; }

        [DataMember]
        public int terminal_count { get; set; }

        [DataMember]
        public string rsit_login { get; set; }

        [DataMember]
        public string rsit_password { get; set; }

        [DataMember]
        public string unique_drive_id { get; set; }

        /// <summary>
        /// A flag stored beside unique_drive_id; it reads as false when the member is absent.
        /// </summary>
        [DataMember]
        public bool use_unique_drive_id { get; set; }

        /// <summary>
        /// Stays null when the JSON omits it, so check for null before iterating.
        /// </summary>
        [DataMember]
        public bad_procedures bad_procedures { get; set; }

        [DataMember]
        public bool trial_manager { get; set; }

        [DataMember]
        public string license_id { get; set; }

        [DataMember]
        public string mimelio_date_end { get; set; }

        [DataMember]
        public string subscription_date_end { get; set; }
    }

    /// <summary>
    /// CollectionDataContract makes this list serialize as a JSON array of bad_procedure objects.
    /// </summary>
    [CollectionDataContract]
    public class bad_procedures : List<bad_procedure>
    {
    }

    [DataContract]
    public class bad_procedure
    {
        /// <summary>
        /// Type and DealNumber have no Name, so their JSON keys are exactly "Type" and
        /// "DealNumber".
        /// </summary>
        [DataMember]
        public string Type { get; set; }

        [DataMember]
        public string DealNumber { get; set; }

        /// <summary>
        /// The Name values are the JSON keys, spelled deptor_*. Renaming these C# properties keeps
        /// the format, but changing a Name changes the format.
        /// </summary>
        [DataMember (Name="deptor_name")]
        public string DeptorName { get; set; }

        [DataMember (Name = "deptor_inn")]
        public string DeptorInn { get; set; }

        [DataMember (Name = "deptor_ogrn")]
        public string DeptorOgrn { get; set; }

        [DataMember (Name = "procedure_guid")]
        public string ProcedureGuid { get; set; }

        [DataMember (Name = "status")]
        public string Status { get; set; }

        [DataMember (Name = "status_changed")]
        public string StatusChanged { get; set; }

    }

    /// <summary>
    /// Not a data contract; const strings are copied into calling code when it is compiled.
    /// </summary>
    public class ProcedureStatus
    {
        public const string READ_ONLY = "ReadOnly";
        public const string WARNING_ONLY = "WarningOnly";
    }

    /// <summary>
    /// Its property names, including proceduresList and source, are the JSON keys.
    /// </summary>
    [DataContract]
    public class managers
    {
        public void BlockObfuscator()
        {
        }

        [DataMember]
        public string efrsb_id { get; set; }

        [DataMember]
        public string Name { get; set; }

        [DataMember]
        public List<procedure> proceduresList { get; set; }

        [DataMember]
        public source_manager source { get; set; }
        /// <summary>
        /// Lets code build an empty record; the serializer fills deserialized objects without
        /// calling constructors.
        /// </summary>
        public managers()
        {

        }
        /// <summary>
        /// Keeps the caller's list reference, so later changes to that list show up in this record.
        /// </summary>
        public managers(string efrsb_id, string Name, List<procedure> proceduresList, source_manager source)
        {
            this.efrsb_id = efrsb_id;
            this.Name = Name;
            this.proceduresList = proceduresList;
            this.source = source;
        }
    }

    /// <summary>
    /// The snake_case property names are used directly as JSON keys. Unlike bad_procedure, this
    /// class also carries deptor_snils.
    /// </summary>
    [DataContract]
    public class procedure
    {
        public void BlockObfuscator()
        {
        }

        [DataMember]
        public string type { get; set; }

        [DataMember]
        public string number { get; set; }

        [DataMember]
        public string deptor_name { get; set; }

        [DataMember]
        public string deptor_inn { get; set; }

        [DataMember]
        public string deptor_ogrn { get; set; }  

        [DataMember]
        public string deptor_snils { get; set; }

        [DataMember]
        public string procedure_guid { get; set; }

        public procedure()
        {

        }
        /// <summary>
        /// Sets only type and number; the debtor fields and procedure_guid stay null.
        /// </summary>
        public procedure(string type, string number)
        {
            this.type = type;
            this.number = number;
        }
    }

    [DataContract]
    public class license_decrypt
    {
        public void BlockObfuscator()
        {
        }

        [DataMember]
        public string contract_number { get; set; }

        [DataMember]
        public license_unpacked license_unpacked { get; set; }

        /// <summary>
        /// The only constructor takes both parts, so code must supply the contract number together
        /// with the license.
        /// </summary>
        public license_decrypt(string contract_number, license_unpacked license_unpacked)
        {
            this.contract_number = contract_number;
            this.license_unpacked = license_unpacked;
        }
    }

    /// <summary>
    /// Has no DataContract or DataMember attributes, unlike the other classes here.
    /// </summary>
    public class create_manager_record
    {
        public void BlockObfuscator()
        {
        }

        public string login { get; set; }

        public string manager_id { get; set; }
    }


    [DataContract]
    public class blocking_workplace
    {
        public void BlockObfuscator()
        {
        }

        /// <summary>
        /// A blocking result paired with a transfer code string.
        /// </summary>
        [DataMember]
        public bool blocking_result { get; set; }

        [DataMember]
        public string transfer_code { get; set; }
    }


    [DataContract]
    public class session_access_db
    {
        public void BlockObfuscator()
        {
        }

        [DataMember]
        public string pc_name { get; set; }

        [DataMember]
        public string user_name { get; set; }

        [DataMember]
        public string time_login { get; set; }
    }

    [DataContract]
    public class test_procedure_response
    {
        public void BlockObfuscator()
        {
        }

        [DataMember]
        public string file_name { get; set; }

        /// <summary>
        /// File bytes travel as Base64 text next to an md5 string; nothing in this class checks the
        /// hash against the content.
        /// </summary>
        [DataMember]
        public string file_content_base64 { get; set; }

        [DataMember]
        public string md5 { get; set; }
    }

    /// <summary>
    /// Serializes as a JSON array of versionItem entries.
    /// </summary>
    [CollectionDataContract]
    public class versions : List<versionItem>
    {
    }

    [DataContract]
    public class versionItem
    {
        [DataMember]
        public string version { get; set; }

        [DataMember]
        public string date { get; set; }

        [DataMember]
        public string download_link { get; set; }

        [DataMember]
        public string md5_file { get; set; }
    }

    [DataContract]
    public class stored_procedure
    {
        [DataMember]
        public string license_id { get; set; }

        [DataMember]
        public string manager_name { get; set; }

        [DataMember]
        public string manager_efrsb { get; set; }

        [DataMember]
        public procedure procedure { get; set; }

        /// <summary>
        /// Builds a new SLFunctions for each call, and any exception from SaveProcedure reaches the
        /// caller.
        /// </summary>
        public void SaveToServer()
        {
            SLFunctions functions = new SLFunctions();
            functions.SaveProcedure(this);
        }
    }

    [DataContract]
    public class shortlived_license_info
    {
        [DataMember]
        public string license_id { get; set; }

        [DataMember]
        public string date_record { get; set; }

        [DataMember]
        public string date_last_modified { get; set; }

        [DataMember]
        public bool has_write_permission { get; set; }

        [DataMember]
        public bool has_read_permission { get; set; }

        [DataMember]
        public bool has_readonly_attribute { get; set; }

        [DataMember]
        public bool status { get; set; }

        [DataMember]
        public string error_message { get; set; }

        /// <summary>
        /// Static and not a DataMember, so it is never serialized.
        /// </summary>
        private static log4net.ILog log = log4net.LogManager.GetLogger(typeof(shortlived_license_info));

        /// <summary>
        /// Сохраняет информацию о статусе временной лицензии на сервер
        /// </summary>
        public void SaveToServer()
        {
            // Failures are only logged with their message, so a caller cannot tell that the save
            // did not happen.
            try
            {
                SLFunctions functions = new SLFunctions();
                functions.SaveShortlivedLicenseInfo(this);
            }
            catch (Exception ex)
            {
                log.ErrorFormat("Ошибка при сохранении статуса временной лицензии: {0}", ex.Message);
            }
        }
    }
}
