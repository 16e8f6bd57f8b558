/*
 * Holds ten optional text search criteria (location, registry identifiers and court) as a mutable
 * object. Each property reads or writes its own backing field with no validation, trimming or
 * defaults. Every criterion is null until set, and any string, including an empty one, is kept as
 * given.
 */
namespace OBVEVO.Analytics.API
{
    public sealed class SearchOptions
    {
        /// <summary>
        /// The backing fields are independent, so setting one criterion never clears or changes
        /// another.
        /// </summary>
        private string category;
        private string region;
        private string city;
        private string street;
        private string ogrn;
        private string inn;
        private string okpo;
        private string bik;
        private string kpp;
        private string court;

        public string Category
        {
            get { return category; }
            set { category = value; }
        }

        public string Region
        {
            get { return region; }
            set { region = value; }
        }
        
        public string City
        {
            get { return city; }
            set { city = value; }
        }

        public string Street
        {
            get { return street; }
            set { street = value; }
        }
        public string OGRN
        {
            get { return  ogrn; }
            set { ogrn = value; }
        }

        public string INN
        {
            get { return  inn; }
            set { inn = value; }
        }

        public string OKPO
        {
            get { return  okpo; }
            set { okpo = value; }
        }

        public string BIK
        {
            get { return  bik; }
            set { bik = value; }
        }

        public string KPP
        {
            get { return  kpp; }
            set { kpp = value; }
        }

        public string Court
        {
            get { return  court; }
            set { court = value; }
        }

     }
}
