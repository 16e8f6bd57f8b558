/*
 * Holds one court's identifier, name, registration codes, postal address, number prefix and
 * revision as a plain data object that CourtMapper fills from either source row. Every property
 * reads or writes its backing field with no checks.
 */
using System;


namespace GARTARO.Data.CS.CourtContact.Model
{
    public class Court
    {
        private Guid _Id;
        /// <summary>
        /// The string fields default to null. Only the Арбитражный_суд mapping replaces nulls with
        /// empty strings.
        /// </summary>
        private string _Name;
        private string _ShortName;
        private string _INN;
        private string _OGRN;
        private string _KPP;
        private string _PostIndex;
        private string _Region;
        private string _City;
        private string _Address;
        private string _NumberPrefix;
        /// <summary>
        /// Defaults to 0, which is also the value CourtMapper writes when the dataset row's
        /// revision is null.
        /// </summary>
        private long _Revision;

        /// <summary>
        /// Stays Guid.Empty when built from an Арбитражный_суд row, because that mapping never
        /// assigns Id.
        /// </summary>
        public Guid Id
        {
            get { return _Id; }
            set { _Id = value; }
        }
        public string Name
        {
            get { return _Name; }
            set { _Name = value; }
        }
        public string ShortName
        {
            get { return _ShortName; }
            set { _ShortName = value; }
        }
        public string INN
        {
            get { return _INN; }
            set { _INN = value; }
        }
        public string OGRN
        {
            get { return _OGRN; }
            set { _OGRN = value; }
        }
        public string KPP
        {
            get { return _KPP; }
            set { _KPP = value; }
        }
        public string PostIndex
        {
            get { return _PostIndex; }
            set { _PostIndex = value; }
        }
        public string Region
        {
            get { return _Region; }
            set { _Region = value; }
        }
        public string City
        {
            get { return _City; }
            set { _City = value; }
        }
        public string Address
        {
            get { return _Address; }
            set { _Address = value; }
        }
        public string NumberPrefix
        {
            get { return _NumberPrefix; }
            set { _NumberPrefix = value; }
        }
        public long Revision
        {
            get { return _Revision; }
            set { _Revision = value; }
        }
    }
}
