using Newtonsoft.Json;
using System;
using System.Linq;
using System.Text;
using System.Text.RegularExpressions;
namespace OBVEVO.Domain.Address
{
    /// <summary>
    /// Класс, представляющий адрес объекта(организации или физ. лица)
    /// </summary>
    public class Address
    {
        /// <summary>
        /// Индекс
        /// </summary>
        public string PostIndex { get; set; }
        /// <summary>
        /// Субъект(регион, город ФЗ, авт. округ)  Москва
        /// Если указан только этого атрибута, то адрес указывает на границы субъекта целиком
        /// </summary>
        public string Subject { get; set; }
        public string RegionCode { get; set; }
        public string Area { get; set; }
        public string City { get; set; }
        public string Street { get; set; }
        public string House { get; set; }
        public string Building { get; set; }
        public string Housing { get; set; }
        public string Office { get; set; }
        public string AddressString { get; set; }
        public string Country { get; set; } = string.Empty;

        /// <summary>
        /// Конструктор класса
        /// </summary>
        public Address()
        {
            PostIndex = string.Empty;
            Subject = string.Empty;
            Area = string.Empty;
            City = string.Empty;
            Street = string.Empty;
            House = string.Empty;
            Building = string.Empty;
            Housing = string.Empty;
            Office = string.Empty;
            RegionCode = string.Empty;
        }

        /// <summary>
        /// Joins the non-empty parts as "part, part, …" in a fixed order: index, country, subject,
        /// area, city, street, house, building, housing, office. AddressString is not used. An
        /// address with every part empty gives "".
        /// </summary>
        public string ToReadblestring()
        {
            var strBuilder = new StringBuilder();
            if (!string.IsNullOrEmpty(PostIndex))
                strBuilder.Append(PostIndex + ", ");
            if (!string.IsNullOrEmpty(Country))
                strBuilder.Append(Country + ", ");
            if (!string.IsNullOrEmpty(Subject))
                strBuilder.Append(Subject + ", ");
            if (!string.IsNullOrEmpty(Area))
                strBuilder.Append(Area + ", ");
            // The city is left out only when both subject and city are set, the subject names a
            // federal city, and the two match once a leading "г."-style prefix is removed.
            // Example: Subject "г. Москва", City "Москва" gives "Москва" on both sides, so only
            // the subject is written.
            if( !string.IsNullOrEmpty(City) && !string.IsNullOrEmpty(Subject)) {
                var subject = SubstringAfterPrefix(Subject);
                var city = SubstringAfterPrefix(City);
                // After the prefix is removed, the comparison is case-sensitive and uses the
                // original letters. "москва" and "Москва" therefore differ, and the city is kept.
                if(!IsFederalCity(Subject) || city != subject) strBuilder.Append(City + ", ");
            }
            else if (!string.IsNullOrEmpty(City))
                strBuilder.Append(City + ", ");
            if (!string.IsNullOrEmpty(Street))
                strBuilder.Append(Street + ", ");
            if (!string.IsNullOrEmpty(House))
                strBuilder.Append(House + ", ");
            if (!string.IsNullOrEmpty(Building))
                strBuilder.Append(Building + ", ");
            if (!string.IsNullOrEmpty(Housing))
                strBuilder.Append(Housing + ", ");
            if (!string.IsNullOrEmpty(Office))
                strBuilder.Append(Office);
            // Trims commas and spaces from both ends. This removes the trailing ", " left when
            // Office is empty, and any commas or spaces at the edges of the first or last value.
            return strBuilder.ToString().Trim(new char[] { ',', ' ' });
        }
        /// <summary>
        /// The pattern is not anchored and ignores case, so any name containing one of these words
        /// matches, for example "Новая Москва". A null argument reaches Regex.IsMatch, which
        /// throws; the method is only called here with a non-empty subject.
        /// </summary>
        public static bool IsFederalCity(string city) { 
            var paern = @"москва|санкт-петербург|севастополь|байконур";
            return Regex.IsMatch(city, paern, RegexOptions.IgnoreCase);
        }
        private string SubstringAfterPrefix(string _CourtHearingTime)
        {
            if(string.IsNullOrEmpty(_CourtHearingTime)) return _CourtHearingTime;
            // Order matters: longer forms come before their shorter stems, so "гор. " is tried
            // before "гор " and "г. " before "г ". Each prefix needs its trailing space, which
            // keeps a word that merely begins with "г" intact.
            var matches = "город ,гор. ,гор ,г. ,г ".Split(',');
            var CourtHearingTime = _CourtHearingTime.Trim();
            // ToLower uses the current culture, and is used only for prefix matching. The returned
            // text keeps its original case.
            var CourtHearingTimeString = CourtHearingTime.ToLower();
            var match = matches.FirstOrDefault(m => CourtHearingTimeString.StartsWith(m));
            if (match != null)
                return SubstringAfterPrefix(match, CourtHearingTime);
            else
                return CourtHearingTime;
        }
        private string SubstringAfterPrefix(string _CourtHearingTime, string CourtHearingTime)
        {
            // Returns the trimmed text after the matched prefix. The prefix length is measured on
            // the lowercased copy, which has the same length as the original.
            return CourtHearingTime.Substring(_CourtHearingTime.Length, CourtHearingTime.Length - _CourtHearingTime.Length);
        }
    }

    /// <summary>
    /// Наименование заголовка значения адресного поля
    /// </summary>
    public class AddressField
    {
        /// <summary>
        /// Текстовое значение поля
        /// </summary>
        public string text = "";
        /// <summary>
        /// Идентификатор
        /// </summary>
        public string id = "";
    }

    /// <summary>
    /// Адрес, возвращаемый java-скриптом из FMC
    /// </summary>
    public class AddressModel
    {
        /// <summary>
        /// Почтовый индекс
        /// </summary>
        public string индекс = "";
        /// <summary>
        /// Субъект
        /// </summary>
        public AddressField субъект = new AddressField();
        /// <summary>
        /// Регион
        /// </summary>
        public AddressField район = new AddressField();
        /// <summary>
        /// Город
        /// </summary>
        public AddressField город = new AddressField();
        /// <summary>
        /// Улица
        /// </summary>
        public AddressField улица = new AddressField();
        /// <summary>
        /// Номер дома
        /// </summary>
        public string дом = "";
        /// <summary>
        /// Номер корпуса
        /// </summary>
        public string корпус = "";
        /// <summary>
        /// Номер квартиры
        /// </summary>
        public string квартира = "";
        /// <summary>
        /// Текстовое значение всего адреса
        /// </summary>
        public string полныйАдрес = "";

        /// <summary>
        /// Конструктор без параметра
        /// </summary>
        public AddressModel() { }

        /// <summary>
        /// Конструктор с параметром
        /// </summary>
        /// <param name="addressJSONString">JSON-строка с адресом</param>
        public AddressModel(string addressJSONString)
        {
            // A null or empty string leaves every field at its initializer value ("" or a new
            // empty AddressField).
            if (!string.IsNullOrEmpty(addressJSONString))
            {
                System.Web.Script.Serialization.JavaScriptSerializer jss = new System.Web.Script.Serialization.JavaScriptSerializer();
                var model = new AddressModel();
                try
                {
                    // The JSON keys bind to the fields by their Cyrillic names, so the
                    // page script must send keys such as "индекс" and "город". Fields are copied
                    // one by one because a constructor cannot replace this.
                    model = JsonConvert.DeserializeObject<AddressModel>(addressJSONString);
                    this.индекс = model.индекс;
                    this.субъект = model.субъект;
                    this.район = model.район;
                    this.город = model.город;
                    this.улица = model.улица;
                    this.дом = model.дом;
                    this.корпус = model.корпус;
                    this.квартира = model.квартира;
                    this.полныйАдрес = model.полныйАдрес;
                }
                catch (Exception ex)
                {
                    throw new Exception("Ошибка при получении адреса", ex.InnerException);
                }
            }
        }
    }

    /// <summary>
    /// Опции отображения адреса на странице
    /// </summary>
    public class AddressOptions
    {
        /// <summary>
        /// Получает или задает признак отображения подробных полей ввода адреса контакта
        /// </summary>
        [JsonProperty("showDetailedStreetAddress")]
        public bool ShowDetailedStreetAddress { get; set; }

        /// <summary>
        /// Получает или задает признак отображения поля ввода для страны адреса контакта
        /// </summary>
        [JsonProperty("showCountrySection")]
        public bool ShowCountrySection { get; set; }

        /// <summary>
        /// Получает или задает признак необходимости проверки введенного адреса
        /// </summary>
        [JsonProperty("validateAddress")]
        public bool ValidateAddress { get; set; } = true;
    }
}
