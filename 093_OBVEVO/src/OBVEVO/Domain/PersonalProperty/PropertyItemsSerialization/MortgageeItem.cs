/*
 * Holds one mortgagee: name, INN, pledge agreement details, an address and the id of the claim
 * decision, bound to JSON keys through Newtonsoft attributes. ClaimId keeps the id as text, and
 * ClaimId_Val exposes the same backing field as a Guid. GetMortgageeReport joins the name, the
 * agreement and the address's full-address text into one comma-separated line. MortgageeAddress
 * holds the address parts, and its constructor blanks every field.
 */
using System;
using System.Linq;
using System.Text;

namespace OBVEVO.Domain.PersonalProperty.PropertyItemsSerialization
{
    /// <summary>
    /// Сведения о залогодержателе
    /// </summary>
    public class MortgageeItem
    {

        #region Поле "Наименование организации (Ф.И.О физического лица)"
        private string name;
        /// <summary>
        /// Наименование организации (Ф.И.О физического лица)
        /// </summary>
        [Newtonsoft.Json.JsonProperty(PropertyName = "name")]
        public string Name
        {
            get
            {
                return name;
            }
            set
            {
                name = value;
            }
        }
        #endregion


        #region Поле "ИНН"
        private string inn;
        /// <summary>
        /// ИНН
        /// </summary>
        [Newtonsoft.Json.JsonProperty(PropertyName = "inn")]
        public string Inn
        {
            get
            {
                return inn;
            }
            set
            {
                inn = value;
            }
        }
        #endregion


        #region Поле "Договор залога, реквизиты"
        private string agreement;
        /// <summary>
        /// Договор залога, реквизиты
        /// </summary>
        [Newtonsoft.Json.JsonProperty(PropertyName = "agreement")]
        public string Agreement
        {
            get
            {
                return agreement;
            }
            set
            {
                agreement =
                    value;
            }
        }
        #endregion


        #region Поле "Address"
        /// <summary>
        /// The constructor creates this object, and GetMortgageeReport reads it without a null
        /// check, so assigning null here makes the report call throw.
        /// </summary>
        private MortgageeAddress address;
        /// <summary>
        /// Address
        /// </summary>
        [Newtonsoft.Json.JsonProperty(PropertyName = "address")]
        public MortgageeAddress Address
        {
            get
            {
                return address;
            }
            set
            {
                address =
                    value;
            }
        }
        #endregion


        #region Поле "ID решения о признании обоснованным требования залогодержателя"
        /// <summary>
        /// The claim id is stored and serialized only as this string; ClaimId_Val below is a typed
        /// view over the same field.
        /// </summary>
        private string claimId;
        /// <summary>
        /// ID решения о признании обоснованным требования залогодержателя
        /// </summary>
        [Newtonsoft.Json.JsonProperty(PropertyName = "claimId")]
        public string ClaimId
        {
            get
            {
                return claimId;
            }
            set
            {
                claimId =
                    value;
            }
        }

        /// <summary>
        /// Excluded from JSON so the id is not written twice. The getter parses on every read:
        /// empty or null text gives Guid.Empty, and text that is not a GUID makes new Guid throw
        /// FormatException.
        /// </summary>
        [Newtonsoft.Json.JsonIgnore]
        public Guid ClaimId_Val
        {
            get
            {
                if (!string.IsNullOrEmpty(ClaimId))
                {
                    return new Guid(ClaimId);
                }
                else
                {
                    return Guid.Empty;
                }
            }
            // The setter stores the Guid's default text form, so reading ClaimId_Val back returns
            // the same value.
            set
            {
                ClaimId =
                    value.ToString();
            }
        }
        #endregion


        /// <summary>
        /// Конструктор
        /// </summary>
        public MortgageeItem()
        {
            this.Name = String.Empty;
            this.Inn = String.Empty;
            this.Agreement = String.Empty;
            this.Address = new MortgageeAddress();
            // Set through ClaimId_Val, so ClaimId starts as the text of Guid.Empty rather than an
            // empty string, and the getter parses it back to Guid.Empty.
            ClaimId_Val = Guid.Empty;
        }



        public string GetMortgageeReport()
        {
            StringBuilder resultString = new StringBuilder();
            if (!String.IsNullOrEmpty(Name))
            {
                resultString.Append(Name);
            }
            if (!String.IsNullOrEmpty(Agreement))
            {
                // A separator is added only when something is already written. For example, Name
                // "A", an empty Agreement and address "B" give "A, B", and all three empty give
                // "".
                if (!String.IsNullOrEmpty(resultString.ToString()))
                {
                    resultString.Append(", ");
                }
                resultString.Append(Agreement);
            }
            // Only the full-address text is used; the separate parts of MortgageeAddress are not
            // read here.
            if (!String.IsNullOrEmpty(Address.полныйАдрес))
            {
                if (!String.IsNullOrEmpty(resultString.ToString()))
                {
                    resultString.Append(", ");
                }
                resultString.Append(Address.полныйАдрес);
            }

            return resultString.ToString();
        }
    }

    /// <summary>
    /// Holds an address as separate parts plus a full-address string. Its properties carry no
    /// JsonProperty attributes, unlike MortgageeItem.
    /// </summary>
    public class MortgageeAddress
    {


        #region Поле "Регион"
        private string регион;
        /// <summary>
        /// Регион
        /// </summary>
        public string Регион
        {
            get
            {
                return регион;
            }
            set
            {
                регион =
                    value;
            }
        }
        #endregion


        #region Поле "Район"
        private string район;
        /// <summary>
        /// Район
        /// </summary>
        public string Район
        {
            get
            {
                return район;
            }
            set
            {
                район =
                    value;
            }
        }
        #endregion


        #region Поле "Город"
        private string город;
        /// <summary>
        /// Город
        /// </summary>
        public string Город
        {
            get
            {
                return город;
            }
            set
            {
                город =
                    value;
            }
        }
        #endregion


        #region Поле "Улица"
        private string улица;
        /// <summary>
        /// Улица
        /// </summary>
        public string Улица
        {
            get
            {
                return улица;
            }
            set
            {
                улица =
                    value;
            }
        }
        #endregion


        #region Поле "Дом"
        private string дом;
        /// <summary>
        /// Дом
        /// </summary>
        public string Дом
        {
            get
            {
                return дом;
            }
            set
            {
                дом =
                    value;
            }
        }
        #endregion


        #region Поле "Корпус"
        private string корпус;
        /// <summary>
        /// Корпус
        /// </summary>
        public string Корпус
        {
            get
            {
                return корпус;
            }
            set
            {
                корпус =
                    value;
            }
        }
        #endregion


        #region Поле "Квартира"
        private string квартира;
        /// <summary>
        /// Квартира
        /// </summary>
        public string Квартира
        {
            get
            {
                return квартира;
            }
            set
            {
                квартира =
                    value;
            }
        }
        #endregion


        #region Поле "Индекс"
        private string индекс;
        /// <summary>
        /// Индекс
        /// </summary>
        public string Индекс
        {
            get
            {
                return индекс;
            }
            set
            {
                индекс =
                    value;
            }
        }
        #endregion

        #region Поле "Полный адрес"
        /// <summary>
        /// The backing field's name differs from its property; the property is the only address
        /// member that GetMortgageeReport reads.
        /// </summary>
        private string полныйАдрес1;
        /// <summary>
        /// Полный адрес
        /// </summary>
        public string полныйАдрес
        {
            get
            {
                return полныйАдрес1;
            }
            set
            {
                полныйАдрес1 =
                    value;
            }
        }

       
        #endregion
        /// <summary>
        /// Конструктор
        /// </summary>
        public MortgageeAddress()
        {
            // Every part is set to empty so that polnyyAdres-style checks with IsNullOrEmpty see
            // "" rather than null on a new object.
            this.Регион = String.Empty;
            this.Район = String.Empty;
            this.Город = String.Empty;
            this.Улица = String.Empty;
            this.Дом = String.Empty;
            this.Корпус = String.Empty;
            this.Квартира = String.Empty;
            this.Индекс = String.Empty;
            this.полныйАдрес = String.Empty;
        }
    }
}
