/*
 * Serializable object graph nested under Publication.raw_data. PublicationData groups an
 * Applicant, a Debtor and a Manager, and Manager in turn holds an Sro. Almost every value is a
 * string, dates included, so these classes neither parse nor check formats. The few typed members
 * keep the default values of their types when not set.
 */
using System;

namespace torlavan.models
{
    [Serializable]
    public class PublicationData
    {
        /// <summary>
        /// Unlike its siblings, applicant is a public field rather than an auto-property, so code
        /// that reflects over properties alone does not list it.
        /// </summary>
        public Applicant applicant;
        public Debtor debtor { get; set; }
        public Manager au { get; set; }
    }

    [Serializable]
    public class Sro
    {
        public string inn { get; set; }
    }

    [Serializable]
    public class Debtor
    {
        public string type { get; set; }
        public string case_number { get; set; }
        public string court_name { get; set; }
        public string debtor_type { get; set; }
        public string debtor_opf { get; set; }
        public string debtor_name { get; set; }
        public string debtor_name_full { get; set; }
        /// <summary>
        /// Dates here stay as strings exactly as received; nothing in this class parses them.
        /// </summary>
        public string birth_date { get; set; }
        public string birth_place { get; set; }
        public string debtor_inn { get; set; }
        public string debtor_snils { get; set; }
        public string debtor_ogrn { get; set; }
        public string debtor_kpp { get; set; }
        public string debtor_address { get; set; }
        public string debtor_post_index { get; set; }
        /// <summary>
        /// Nullable, so a missing category stays null instead of becoming 0.
        /// </summary>
        public int? debtor_category { get; set; }
        public bool au_is_io { get; set; }
        public string au_assign_date { get; set; }
        public string au_motivation_date { get; set; }
        /// <summary>
        /// Non-nullable int, so an unset value reads as 0 rather than null.
        /// </summary>
        public int procedure_type_id { get; set; }
        public string procedure_motivation_date { get; set; }
        public string procedure_resolutive_date { get; set; }
    }

    [Serializable]
    public class Manager
    {
        public string firstname { get; set; }
        public string middlename { get; set; }
        public string lastname { get; set; }
        public string efrsb_number { get; set; }
        public string inn { get; set; }
        public string snils { get; set; }
        public string phone { get; set; }
        public string email { get; set; }
        public string address { get; set; }
        public Sro sro { get; set; }
    }

    [Serializable]
    public class Applicant
    {
        public int type { get; set; }
        public int pay_documents_for { get; set; }
        public int pay_documents_send { get; set; }
        public string phone { get; set; }
        public string comment { get; set; }
    }

}
