/*
 * Holds one case row gathered from a case source: the search criteria, debtor identifiers, case
 * number, court and dates. TypeName cannot be set directly; it is recomputed from TypeId each time
 * TypeId is assigned.
 */
using System;
using App.Resources;

namespace App.CreditorDemands
{
    public class CaseRecord
    {
        /// <summary>
        /// Only written through the TypeId setter, so typeName always matches it. The two start as
        /// null and empty.
        /// </summary>
        private Guid? typeId;
        private string typeName = string.Empty;

        public bool IsActive { get; set; }

        public string SearchName { get; set; }

        public string SearchValue { get; set; }

        public string DebtorName { get; set; }

        public string DebtorInn { get; set; }

        public string DebtorOgrn { get; set; }

        public string DebtorSnils { get; set; }

        public string CaseNumber { get; set; }

        public bool IsArchived { get; set; }

        public string Comment { get; set; }

        public string CourtName { get; set; }

        public DateTime? StartDate { get; set; }

        public Guid? TypeId
        {
            get { return typeId; }
            set
            {
                typeId = value;
                typeName = GetTypeName(value);
            }
        }

        public string TypeName
        {
            get { return typeName; }
        }

        public string Address { get; set; }

        public string Court { get; set; }

        /// <summary>
        /// Compares the id against six GUIDs parsed from string-table values and returns the
        /// display text paired with the match. A null id or any unmatched id gives an empty name.
        /// </summary>
        private string GetTypeName(Guid? id)
        {
            if (!id.HasValue)
                return string.Empty;

            var value = id.Value;

            if (value == new Guid(StringTable.LocalText589()))
                return StringTable.LocalText494();

            if (value == new Guid(StringTable.LocalText590()))
                return StringTable.LocalText495();

            if (value == new Guid(StringTable.LocalText591()))
                return StringTable.LocalText496();

            if (value == new Guid(StringTable.LocalText592()))
                return StringTable.LocalText497();

            if (value == new Guid(StringTable.LocalText593()))
                return StringTable.LocalText594();

            if (value == new Guid(StringTable.LocalText595()))
                return StringTable.LocalText596();

            return string.Empty;
        }
    }
}
