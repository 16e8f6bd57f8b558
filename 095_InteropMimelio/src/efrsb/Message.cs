using System;
using System.Xml.Serialization;

namespace Interop.Mimelio.efrsb
{
    /// <summary>
    /// Сведения о должнике - физическом лице.
    /// </summary>
    public class BankruptPerson
    {
        /// <summary>
        /// Идентификатор. 
        /// </summary>
        [XmlAttribute]
        public String Id { get; set; }

        /// <summary>
        /// Категория.
        /// </summary>
        [XmlAttribute]
        public String InsolventCategoryName { get; set; }

        /// <summary>
        /// Имя.
        /// </summary>
        [XmlAttribute]
        public String FirstName { get; set; }

        /// <summary>
        /// Отчество.
        /// </summary>
        [XmlAttribute]
        public String MiddleName { get; set; }

        /// <summary>
        /// Фамилия.
        /// </summary>
        [XmlAttribute]
        public String LastName { get; set; }

        /// <summary>
        /// Адрес регистрации.
        /// </summary>
        [XmlAttribute]
        public String Address { get; set; }

        /// <summary>
        /// ИНН.
        /// </summary>
        public String INN { get; set; }

        /// <summary>
        /// Дата рождения.
        /// </summary>
        public String Birthdate { get; set; }

        /// <summary>
        /// Место рождения.
        /// </summary>
        public String Birthplace { get; set; }

        /// <summary>
        /// .ctor
        /// </summary>
        public BankruptPerson()
        {
        }
    }

    /// <summary>
    /// Сведения о должнике - юридическом лице.
    /// </summary>
    public class BankruptFirm
    {

        /// <summary>
        /// Идентификатор.
        /// </summary>
        [XmlAttribute]
        public String Id { get; set; }

        /// <summary>
        /// Категория.
        /// </summary>
        [XmlAttribute]
        public String InsolventCategoryName { get; set; }

        /// <summary>
        /// Полное наименование.
        /// </summary>
        [XmlAttribute]
        public String FullName { get; set; }

        /// <summary>
        /// Краткое наименование.
        /// </summary>
        [XmlAttribute]
        public String ShortName { get; set; }

        /// <summary>
        /// Почтовый адрес.
        /// </summary>
        [XmlAttribute]
        public String PostAddress { get; set; }

        /// <summary>
        /// ОКПО.
        /// </summary>
        [XmlAttribute]
        public String OKPO { get; set; }

        /// <summary>
        /// ОГРН.
        /// </summary>
        [XmlAttribute]
        public String OGRN { get; set; }

        /// <summary>
        /// Юридический адрес.
        /// </summary>
        [XmlAttribute]
        public String LegalAddress { get; set; }

        /// <summary>
        /// ИНН.
        /// </summary>
        public String INN { get; set; }

        /// <summary>
        /// .ctor
        /// </summary>
        public BankruptFirm()
        {
        }
    }

    /// <summary>
    /// Информация о должнике.
    /// </summary>
    public class BankruptInfo
    {
        /// <summary>
        /// Тип должника:
        /// Firm - Юридическое лицо. 
        /// Person - Физическое лицо.
        /// </summary>
        [XmlAttribute]
        public String BankruptType { get; set; }

        /// <summary>
        /// Категория должника:
        /// Ordinary - Обычный. 
        /// Controversial - Спорный.
        /// </summary>
        [XmlAttribute]
        public String BankruptCategory { get; set; }

        /// <summary>
        /// Сведения о должнике - юридическом лице.
        /// </summary>
        public BankruptFirm BankruptFirm { get; set; }

        /// <summary>
        /// Сведения о должнике - физическом лице.
        /// </summary>
        public BankruptPerson BankruptPerson { get; set; }

        /// <summary>
        /// .ctor
        /// </summary>
        public BankruptInfo()
        {
        }
    }

    /// <summary>
    /// Сведения о саморегулируемой организации арбитражных управляющих.
    /// </summary>
    public class Sro
    {
        /// <summary>
        /// Идентификатор.
        /// </summary>
        [XmlAttribute]
        public String SroId { get; set; }

        /// <summary>
        /// Наименование.
        /// </summary>
        public String SroName { get; set; }

        /// <summary>
        /// Регистрационный номер.
        /// </summary>
        public String SroRegistryNumber { get; set; }

        /// <summary>
        /// ОГРН.
        /// </summary>
        public String OGRN { get; set; }

        /// <summary>
        /// ИНН.
        /// </summary>
        public String INN { get; set; }

        /// <summary>
        /// Юридический адрес.
        /// </summary>
        public String LegalAddress { get; set; }

        /// <summary>
        /// .ctor
        /// </summary>
        public Sro()
        {
        }
    }

    /// <summary>
    /// Сведения об арбитражном управляющем.
    /// </summary>
    public  class ArbitrManager
    {
        /// <summary>
        /// Идентификатор.
        /// </summary>
        [XmlAttribute]
        public String Id { get; set; }

        /// <summary>
        /// Имя.
        /// </summary>
        [XmlAttribute]
        public String FirstName { get; set; }

        /// <summary>
        /// Отчество.
        /// </summary>
        [XmlAttribute]
        public String MiddleName { get; set; }

        /// <summary>
        /// Фамилия.
        /// </summary>
        [XmlAttribute]
        public String LastName { get; set; }

        /// <summary>
        /// ИНН.
        /// </summary>
        [XmlAttribute]
        public String INN { get; set; }

        /// <summary>
        /// СНИЛС.
        /// </summary>
        [XmlAttribute]
        public String SNILS { get; set; }

        /// <summary>
        /// Регистрационный номер.
        /// </summary>
        [XmlAttribute]
        public String RegistryNumber { get; set; }

        /// <summary>
        /// ОГРН.
        /// </summary>
        public String OGRN { get; set; }

        /// <summary>
        /// Сведения о саморегулируемой организации арбитражных управляющих.
        /// </summary>
        public Sro Sro { get; set; }

        /// <summary>
        /// Почтовый адрес, на который направляется корреспонденция арбитражного управляющего.
        /// </summary>
        public String CorrespondenceAddress { get; set; }

        /// <summary>
        /// .ctor
        /// </summary>
        public ArbitrManager()
        {
        }
    }

    /// <summary>
    /// Информация о лице, опубликовавшего сообщение.
    /// </summary>
    public class PublisherInfo
    {
        /// <summary>
        /// Тип сообщения:
        /// ArbitrManager - Арбитражный управляющий. 
        /// </summary>
        [XmlAttribute]
        public String PublisherType { get; set; }

        /// <summary>
        /// Информация о лице, опубликовавшего сообщение.
        /// </summary>
        public ArbitrManager ArbitrManager { get; set; }

        /// <summary>
        /// .ctor
        /// </summary>
        public PublisherInfo()
        {
        }
    }


    /// <summary>
    /// Publisher details in the v2 layout. Each property maps to a child element of the same name
    /// (Fio, Inn, Snils, CorrespondenceAddress, Sro). ReadFromXmlText is the only code shown that
    /// fills it.
    /// </summary>
    public class ArbitrManagerV2
    {

        private ArbitrManagerV2FIO fioField;

        private string innField;

        private string snilsField;

        private string correspondenceAddressField;

        private ArbitrManagerV2Sro sroField;

        /// <remarks/>
        public ArbitrManagerV2FIO Fio
        {
            get
            {
                return this.fioField;
            }
            set
            {
                this.fioField = value;
            }
        }

        /// <remarks/>
        public string Inn
        {
            get
            {
                return this.innField;
            }
            set
            {
                this.innField = value;
            }
        }

        /// <remarks/>
        public string Snils
        {
            get
            {
                return this.snilsField;
            }
            set
            {
                this.snilsField = value;
            }
        }


        /// <remarks/>
        public string CorrespondenceAddress
        {
            get
            {
                return this.correspondenceAddressField;
            }
            set
            {
                this.correspondenceAddressField = value;
            }
        }

        /// <remarks/>
        public ArbitrManagerV2Sro Sro
        {
            get
            {
                return this.sroField;
            }
            set
            {
                this.sroField = value;
            }
        }
    }

    /// <remarks/>
    public class ArbitrManagerV2FIO
    {

        /// <summary>
        /// Properties map to child elements LastName, FirstName and MiddleName of the Fio element.
        /// </summary>
        private string lastNameField;

        private string firstNameField;

        private string middleNameField;

        /// <remarks/>
        public string LastName
        {
            get
            {
                return this.lastNameField;
            }
            set
            {
                this.lastNameField = value;
            }
        }

        /// <remarks/>
        public string FirstName
        {
            get
            {
                return this.firstNameField;
            }
            set
            {
                this.firstNameField = value;
            }
        }

        /// <remarks/>
        public string MiddleName
        {
            get
            {
                return this.middleNameField;
            }
            set
            {
                this.middleNameField = value;
            }
        }
    }

    /// <remarks/>
    public class ArbitrManagerV2Sro
    {

        /// <summary>
        /// Properties map to child elements Name, Ogrn, Inn and Address of the Sro element.
        /// </summary>
        private string nameField;

        private string ogrnField;

        private string innField;

        private string addressField;

        /// <remarks/>
        public string Name
        {
            get
            {
                return this.nameField;
            }
            set
            {
                this.nameField = value;
            }
        }

        /// <remarks/>
        public string Ogrn
        {
            get
            {
                return this.ogrnField;
            }
            set
            {
                this.ogrnField = value;
            }
        }

        /// <remarks/>
        public string Inn
        {
            get
            {
                return this.innField;
            }
            set
            {
                this.innField = value;
            }
        }

        /// <remarks/>
        public string Address
        {
            get
            {
                return this.addressField;
            }
            set
            {
                this.addressField = value;
            }
        }
    }


    /// <summary>
    /// Сообщение.
    /// </summary>
    public class MessageData
    {
        /// <summary>
        /// Идентификатор записи.
        /// </summary>
        public String Id { get; set; }


        /// <summary>
        /// Регистрационный номер сообщения в ЕФРСБ.
        /// </summary>
        public String Number { get; set; }


        /// <summary>
        /// Номер судебного дела. Указывается в случае, если сообщение публикуется арбитражным управляющим.
        /// ЕФРСБ или приравненное к нему лицо может заполнить этот атрибут только в том случае, если для создаваемого 
        /// из веб-сервисов сообщения заранее был указан номер судебного дела (например, с помощью раздела Мои сообщения в 
        /// веб-интерфейсе ЕФРСБ). Если номер судебного дела был указан в моделе сообщения при вызове веб-сервиса, то этот 
        /// номер будет заменен на указанный в сообщении. Если номер судебного дела в моделе сообщения при вызове веб-сервиса
        /// указан не был, а в этом атрибуте значение указано, номер дела будет присвоен опубликовываемому сообщению.
        /// </summary>
        public String CaseNumber { get; set; }


        /// <summary>
        /// Информация о лице, опубликовавшем сообщение.
        /// </summary>
        public PublisherInfo PublisherInfo { get; set; }


        /// <summary>
        /// Информация о содержимом сообщения.
        /// </summary>
        public  MessageInfo MessageInfo { get; set; }


        /// <summary>
        /// Информация о должнике.
        /// </summary>
        public  BankruptInfo BankruptInfo { get; set; }



        /// <summary>
        /// Excluded from the shared serializer, so this value is never read from or written to XML
        /// by it. ReadFromXmlText fills it separately, and ToXmlString leaves it out.
        /// </summary>
        [XmlIgnore]
        //Information about message publisher
        public ArbitrManagerV2 ManagerPublisher  {
             get;  set;
        }


        /// <summary>
        /// Дата и время публикации.
        /// </summary>
        public DateTime PublishDate  { get; set; }



        /// <summary>
        /// Идентификатор дела.
        /// </summary>
        public String BankruptId  { get; set; }


        /// <summary>
        /// Serialized as a child element named MessageGUID; an empty element reads back as an empty
        /// string.
        /// </summary>
        public String MessageGUID {
            get;  set;
        }

        /// <summary>
        /// Built once per type and shared by ReadFromXmlText and ToXmlString, because constructing
        /// an XmlSerializer is expensive.
        /// </summary>
        private static System.Xml.Serialization.XmlSerializer serializer = new System.Xml.Serialization.XmlSerializer(typeof(MessageData));


        /// <summary>
        /// Returns null for null or empty text. The Publisher.ArbitrManager.v2 block is read from
        /// the raw text before the main deserialization, because the MessageData serializer never
        /// fills ManagerPublisher. Text whose root element does not match MessageData makes
        /// Deserialize throw instead of returning null.
        /// </summary>
        public static MessageData ReadFromXmlText(string xml_text)
        {
            if (String.IsNullOrEmpty(xml_text)) { return null; }

            // A parse error inside the extracted publisher block throws here, before the message
            // itself is read, so one bad publisher fails the whole call.
            var arbitrManagerPublisher = GetManagerPublusher(xml_text);

            using (var reader = new System.IO.StringReader(xml_text))
            {
                using (var xmlReader = System.Xml.XmlReader.Create(reader))
                {
                    var data = serializer.Deserialize(xmlReader) as MessageData;
                    // ManagerPublisher is set only when a v2 publisher block was found; otherwise
                    // it stays null.
                    if (arbitrManagerPublisher != null)
                    {
                        data.ManagerPublisher = arbitrManagerPublisher;
                    }
                    return data;
                }
            }
        }

        /// <summary>
        /// Returns null when the text has no opening tag written exactly as &lt;Publisher
        /// xsi:type="Publisher.ArbitrManager.v2"&gt;. A different prefix, different quotes, extra
        /// spacing or extra attributes do not match.
        /// </summary>
        private static ArbitrManagerV2 GetManagerPublusher(string xmlStr)
        {
            //<Publisher xsi:type="Publisher.ArbitrManager.v2">

            System.Text.RegularExpressions.Match m = System.Text.RegularExpressions.Regex.Match(xmlStr, "<Publisher xsi:type=\"Publisher.ArbitrManager.v2\">[\\S\\s]*<\\/Publisher>");

            // Match.Value is an empty string when the pattern fails, so this test means "no
            // match".
            if (!string.IsNullOrEmpty(m.Value))
            {
                // XmlSerializer expects the root element to be named after the type,
                // ArbitrManagerV2. Only the exact opening tag is renamed. Every closing
                // </Publisher> inside the captured text is renamed too.
                var     publisherAsStr = m.Value.Replace("<Publisher xsi:type=\"Publisher.ArbitrManager.v2\">", $"<{typeof(ArbitrManagerV2).Name}>")
                    .Replace("</Publisher>", $"</{typeof(ArbitrManagerV2).Name}>");

                // A new serializer is built on each call that finds a publisher. The shared one
                // cannot be reused because it is bound to MessageData.
                System.Xml.Serialization.XmlSerializer ser = new System.Xml.Serialization.XmlSerializer(typeof(ArbitrManagerV2));
                using (var reader = new System.IO.StringReader(publisherAsStr))
                {
                    using (var xmlReader = System.Xml.XmlReader.Create(reader))
                    {
                        var arbitrManagerPublisher = ser.Deserialize(xmlReader) as
                            ArbitrManagerV2;
                        return arbitrManagerPublisher;
                    }
                }
            }

            // Null here tells ReadFromXmlText to leave ManagerPublisher unset.
            return null;
        }


        /// <summary>
        /// StringWriter reports UTF-16, so the XML declaration written here says encoding="utf-16"
        /// whatever encoding the text is later saved in. ManagerPublisher is not written.
        /// </summary>
        public string ToXmlString()
        {
            using (var writer = new System.IO.StringWriter())
            {
                serializer.Serialize(writer, this);
                return writer.ToString();
            }
        }
    }
}
