/*
 * Manager record returned by IМетоды.GetManagerInfo for an INN, with contact, address, SRO and
 * reception-hours details nested under ManagerExtraParams. Nested reference properties default to
 * null, so reading something like ExtraParams.SRO.Name needs a null check at each level.
 */
using System;

namespace torlavan.models.manager
{
    [Serializable]
    public class ManagerInfo
    {
        /// <summary>
        /// Two identifiers of different types: id_manager is a string while ArbitrManagerID is an
        /// int, which stays 0 when unset.
        /// </summary>
        public string id_manager { get; set; }
        public int ArbitrManagerID { get; set; }
        public string LastName { get; set; }
        public string FirstName { get; set; }
        public string MiddleName { get; set; }
        public string INN { get; set; }
        public string SNILS { get; set; }
        public string efrsbNumber { get; set; }

        public string email { get; set; }

        public ManagerExtraParams ExtraParams { get; set; }
    }
    [Serializable]
    public class ManagerExtraParams
    {
        public string Phone { get; set; }
        public Address Address { get; set; }
        public SRO SRO { get; set; }
        public ReceptionHours ReceptionHours { get; set; }
        public string Facsimile { get; set; }
    }
    [Serializable]
    public class SRO
    {
        public string FullName { get; set; }
        public string Name { get; set; }
        public string OGRN { get; set; }
        public string Inn { get; set; }
        public string Address { get; set; }
    }
    [Serializable]
    public class ReceptionHours
    {
        /// <summary>
        /// Reception times are plain strings with no format enforced here.
        /// </summary>
        public string Start { get; set; }
        public string End { get; set; }
    }
    [Serializable]
    public class Address
    {
        public string WorkAddress { get; set; }
    }
}
