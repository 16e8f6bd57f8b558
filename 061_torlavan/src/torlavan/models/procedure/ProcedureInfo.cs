/*
 * Procedure record that IМетоды.GetProcedureInfo returns for a debtor's INN, OGRN and SNILS.
 * ProcedureInfo links a case number to a Debtor, a Court and extra procedure fields, and the
 * debtor in turn nests DebptorExtraParams and a Passport. All types are plain serializable
 * property bags with no validation, so dates, codes and numbers arrive as strings.
 */
using System;

namespace torlavan.models.procedure
{
    [Serializable]
    public class ProcedureInfo
    {
        public string CaseNumber { get; set; }

        public string Inn { get; set; }

        /// <summary>
        /// Held as a string here, while Debtor and ManagerInfo use int for ArbitrManagerID, so
        /// matching them needs a conversion.
        /// </summary>
        public string ArbitrManagerID { get; set; }

        public string code_mptype { get; set; }
        public Debtor debtor { get; set; }
        public Court court { get; set; }

        public ProcedureExtraParams ExtraParams { get; set; }
    }

    [Serializable]
    public class ProcedureExtraParams
    {
        public string begin_foundation { get; set; }
        public string procedure_start { get; set; }
        public string procedure_start_resulte { get; set; }
    }
    [Serializable]
    public class Debtor
    {
        public string Name { get; set; }
        public string Inn { get; set; }
        public string Snils { get; set; }
        public string OGRN { get; set; }
        public string Address { get; set; }
        public string Address_placement { get; set; }
        public int ArbitrManagerID { get; set; }
        public DebptorExtraParams ExtraParams { get; set; }
    }
    [Serializable]
    public class DebptorExtraParams
    {
        public string ShortName { get; set; }
        public string BirthDate { get; set; }
        public string BirthAddress { get; set; }
        public Passport Passport { get; set; }
    }
    [Serializable]
    public class Passport
    {
        public string Series { get; set; }
        public string Number { get; set; }
        public string Given { get; set; }
        public string Date { get; set; }
        public string Code { get; set; }
    }
    [Serializable]
    public class Court
    {
        public string post_index { get; set; }
        public string city { get; set; }
        public string a_address { get; set; }
        public string Name { get; set; }
        public string CasebookTag { get; set; }
        public string ShortName { get; set; }
        public string Address { get; set; }
        /// <summary>
        /// A public field, not a property, so serializers that bind only properties leave it at its
        /// default of 0.
        /// </summary>
        public int id_court;
        public string NumberPrefix { get; set; }
        public string INN { get; set; }
        public string KPP { get; set; }
        public string OGRN { get; set; }
        public string HeadFIO { get; set; }
        /// <summary>
        /// Nullable, so a missing revision is told apart from 0.
        /// </summary>
        public int? Revision { get; set; }
    }
}
