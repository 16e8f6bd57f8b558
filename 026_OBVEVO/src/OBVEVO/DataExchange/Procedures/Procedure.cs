namespace OBVEVO.DataExchange.Procedures
{
    /// <summary>
    /// represents an item from /procedure
    /// </summary>
    public class Procedure
    {
        #region Supplementary fields
        public bool IsActive { get; set; } = default;

        /// <summary>
        /// Manager FIO
        /// </summary>
        public string ManagerName { get; set; } = default(string);

        /// <summary>
        /// Manager INN
        /// </summary>
        public string ManagerInn { get; set; } = default(string);

        /// <summary>
        /// debtor name
        /// </summary>
        public string DebtorName { get; set; } = default(string);

        /// <summary>
        /// debtor inn
        /// </summary>
        public string Inn { get; set; } = default(string);

        /// <summary>
        /// debtor ogrn
        /// </summary>
        public string Ogrn { get; set; } = default(string);

        /// <summary>
        /// debtor snils
        /// </summary>
        public string Snils { get; set; } = default(string);

        /// <summary>
        /// caseNumber
        /// </summary>
        public string CaseNumber { get; set; } = default(string);

        /// <summary>
        /// Procedure is already exists in AMA
        /// </summary>
        public bool InAma { get; set; } = default(bool);

        /// <summary>
        /// Fake mimelio ID
        /// </summary>
        public string FakeInn { get; set; } = default(string);

        /// <summary>
        /// Fake debtor name
        /// </summary>
        public string FakeDebtorName { get; set; } = default(string);

        /// <summary>
        /// Procedure registration date
        /// </summary>
        public System.DateTime? RegistrationDate { get; set; } = default(System.DateTime?);

        /// <summary>
        /// Holds the raw identifier; the display name is kept in step with it by the
        /// ProcedureTypeId setter.
        /// </summary>
        private System.Guid? procedureTypeId = default(System.Guid?);

        /// <summary>
        /// Starts empty, so ProcedureTypeName is never null even if ProcedureTypeId is never
        /// assigned.
        /// </summary>
        private string procedureTypeName = string.Empty;

        /// <summary>
        /// Procedure Type id, as Guid from Mimelio
        /// </summary>
        public System.Guid? ProcedureTypeId
        {
            get
            {
                return procedureTypeId;
            }
            set
            {
                // The name is computed here, on assignment, rather than on read, so the two fields
                // must only change together through this setter.
                procedureTypeId = value;
                // Setting null or an unlisted Guid yields an empty name, not an exception.
                procedureTypeName = this
                    .getProcedureTypeNameById(value);
            }
        }

        /// <summary>
        /// Procedure Type as string
        /// </summary>
        public string ProcedureTypeName
        {
            get
            {
                return procedureTypeName;
            }
        }

        /// <summary>
        /// debtor address
        /// </summary>
        public string DebtorAddress { get; set; } = default(string);

        /// <summary>
        /// Court name
        /// </summary>
        public string CourtName { get; set; } = default(string);
        #endregion

        #region Some Mimelio-specific stuff
        /// <summary>
        /// It is ProcedureTypeId - just guids and names
        /// </summary>
        private string getProcedureTypeNameById(System.Guid? id)
        {
            // A null id maps to an empty name, the same as an unknown id.
            if (!id.HasValue)
                return string.Empty;

            System.Guid mimelioDbGuid = id.Value;
            // Only these six fixed Guids have names; any other value falls through to the empty
            // string at the end.
            if (mimelioDbGuid == new System.Guid("00000005-0000-0000-0000-000000000000"))
            {
                // observation:
                return "Н";
            }
            else if (mimelioDbGuid == new System.Guid("00000006-0000-0000-0000-000000000000"))
            {
                // conciliation:
                return "КП";
            }
            else if (mimelioDbGuid == new System.Guid("00000007-0000-0000-0000-000000000000"))
            {
                // external:
                return "ВУ";
            }
            else if (mimelioDbGuid == new System.Guid("00000008-0000-0000-0000-000000000000"))
            {
                // bankruptcy:
                return "ОД";
            }
            else if (mimelioDbGuid == new System.Guid("00000009-0000-0000-0000-000000000000"))
            {
                // sanracy:
                return "РД";
            }
            // This branch begins a new if rather than an else-if, but every earlier branch
            // returns, so the result is the same.
            if (mimelioDbGuid == new System.Guid("0000000A-0000-0000-0000-000000000000"))
            {
                // extrajudicial:
                return "РИ";
            }
            else
            {
                return string.Empty;
            }
        }
        #endregion
    }
}
