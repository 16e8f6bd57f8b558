/*
 * Holds the values of one mailing: names, addresses, postal indexes, phones, notes, bank, tax and
 * passport details. The ToPrint properties format these for printing and fall back to defaults
 * from the Settings singleton. Nine of the fields can be saved to a name=value text file, escaped
 * so that each value stays on one line, and read back. After reading, FixNotifyParams copies the
 * sender address into the notification fields unless OtherAddrNotify is set.
 */
using System;
using System.Windows.Forms;
using System.IO;
using System.Text;
using System.Collections;
using System.Reflection;

namespace GALRIRIX.PrintEnvelope
{
    /// <summary>
    /// Класс хранит непосредственно данные, указые в конверте-
    /// адреса отправителя и получателя
    /// 
    /// </summary>

    public class Data
	{
        #region вспомогательные поля без привязки к шаблону
        public string ToStreet = string.Empty;
        public string ToCorps = string.Empty;
        public string ToBuilding = string.Empty;
        public string ToFlat = string.Empty;
        public string ToCity = string.Empty;
        public string ToHouseNo = string.Empty;
        public string ToState = string.Empty;
        #endregion

        #region поля-строки привязанные к шаблону
		public string ToName = string.Empty;
        public string ToAddr = string.Empty;
        public string ToIndex = string.Empty;
        public string ToTypeAddr = string.Empty;
		public string ToPhone = string.Empty;

        public string FromName = string.Empty;
        public string FromNameDative = string.Empty;
        public string FromNameGenitive = string.Empty;
        public string FromAddr = string.Empty;
        public string FromIndex = string.Empty;
        public string FromTypeAddr = string.Empty;
		public string FromPhone = string.Empty;
        public string Note = string.Empty; 
        public string Number = string.Empty; 
        public string PostOfficeName = string.Empty;
        /// <summary>
        /// Filled from the From fields by FixNotifyParams unless OtherAddrNotify is true.
        /// </summary>
        public string NotifyTypeFrom = string.Empty;
        public string NotifyAddrFrom = string.Empty;
        public string NotifyIndexFrom = string.Empty;
        public string NotifyTypeTo = string.Empty;
        public string NotifyAddrTo = string.Empty;
        public string NotifyIndexTo = string.Empty;
        public Form ToSubjectForm;
        public Form FromSubjectForm;
        /// <summary>
        /// False by default, so FixNotifyParams overwrites the Notify From fields.
        /// </summary>
        public bool OtherAddrNotify; 

        /// <summary>
        /// The AddressFrom and AddressTo properties expose these lists directly, so callers'
        /// changes affect this object.
        /// </summary>
        private ArrayList addrFrom = new ArrayList();
		private ArrayList addrTo = new ArrayList();
		public IList AddressFrom { get { return addrFrom; } }
		public IList AddressTo { get { return addrTo; } }

        /// <summary>
        /// Printed with a kilogram suffix by WeightToPrint; zero means not set.
        /// </summary>
        public double Weight;
		
		/// <summary>
		/// Example: an empty FromPhone with default phone 123 gives "тел. 123"; with both empty the
		/// result is "".
		/// </summary>
		public string FromPhoneToPrint
		{
			get
			{
				if (FromPhone != null && FromPhone != "")
				{
					return "тел. " + FromPhone;
				}
				else
				{
					Settings settings = Settings.GetInstance();
					if (settings.ADefaultPhone != null && settings.ADefaultPhone != "")
					{
						return "тел. " + settings.ADefaultPhone;
					}
				}
				return "";
			}
		}
		/// <summary>
		/// Unlike the sender phone, there is no default from Settings.
		/// </summary>
		public string ToPhoneToPrint 
		{ 
			get 
			{
				if (ToPhone != null && ToPhone != "")
				{
					return "тел. " + ToPhone;
				}
					return "";
			} 
		}
		/// <summary>
		/// Falls back to Settings.ADefaultPostOffice without checking it.
		/// </summary>
		public string PostOfficeNameToPrint 
		{
			get
			{
				if (PostOfficeName != null && PostOfficeName != "")
				{
					return PostOfficeName;
				}
				else
				{
					Settings settings = Settings.GetInstance();
					return settings.ADefaultPostOffice;
				}
			}
		}
		/// <summary>
		/// With AAddNumberToNote on, Number "12" and Note "fragile" give "12,fragile". If either is
		/// blank the other is returned alone; if both are blank, Number is returned.
		/// </summary>
		public string NoteToPrint 
		{
			get
			{
				Settings settings = Settings.GetInstance();
				if (settings.AAddNumberToNote)
				{
					if (Note==null || Note.Trim() == "")
					{
                        return Number;
                    }
					if (Number==null || Number.Trim() == "")
					{
                        return Note;
                    }
					return String.Format("{0},{1}", Number, Note);
				}
				else
				{
					return Note;
				}								
			}
		}
		
		/// <summary>
		/// " x " gives "(x)"; a blank note gives "".
		/// </summary>
		public string NotePostfixForAddress
		{
			get
			{
				string NoteForAddress1 = NoteForAddress.Trim();
				if (NoteForAddress1 == "")
				{
					return "";
				}
				return string.Format("({0})", NoteForAddress1);
			}										
		}
		public string NoteForAddress
		{
			get
			{
				Settings settings = Settings.GetInstance();
				if (settings.AAddNoteToAddress)
				{
					return NoteToPrint;				
				}
				return "";
			}
		}
        /// <summary>
        /// Weight 1.5 gives "1.5кг."; the decimal separator follows the current culture.
        /// </summary>
        public string WeightToPrint
        {
            get
            {
                if(Weight == 0)
                {
                    return "";
                }
                return String.Format("{0}кг.", Weight.ToString());
            }
        }

        #endregion

        #region Функционал заполнения данных  и адресов

        public void AddAddressFrom(string type, string address, string index)
        {
            addrFrom.Add(new AddressContact(type, address, index));
        }
        public void AddAddressTo(string type, string address, string index)
        {
            addrTo.Add(new AddressContact(type, address, index));
        }
		#endregion

        #region Печатаем данные в формате файла формата filename.LogEnvelope.txt

        /// <summary>
        /// Sets only the nine fields that the text file carries; all others keep their values.
        /// </summary>
        public void FillSampleData()
        {
            ToName = "Его имя";
            ToAddr = "Его адрес";
            ToIndex =  "000000";
            FromName =  "Мое имя";
            FromAddr =  "Мой адрес";
            FromIndex =  "888888";
            Note = "Примечание";
            Number =  "Исх. номер";
            PostOfficeName =  "Почтампт";
        }

        /// <summary>
        /// Replaces doubled backslashes, then \n, then \r escapes with the characters they stand
        /// for.
        /// </summary>
        private static string DecodeString(string s)
        {
            return s.Replace("\\\\","\\").Replace("\\n","\n").Replace("\\r","\r");
        }
        /// <summary>
        /// Escaping newlines keeps each value on one line for ReadFromFile. A null field is written
        /// as the text null.
        /// </summary>
        private static string EncodeString(string s)
        {
			if (s!=null)
			{
				return s.Replace("\\", "\\\\").Replace("\n", "\\n").Replace("\r", "\\r");
			}
			return "null";
        }
        /// <summary>
        /// Unknown names are ignored; the accepted names are the nine that WriteToText writes.
        /// </summary>
        private void SetEnvelopePar(string par_name, string par_value)
        {
            switch (par_name)
            {
                case "FromName": FromName = DecodeString(par_value);  break;
                case "FromAddr": FromAddr = DecodeString( par_value); break;
                case "FromIndex": FromIndex = DecodeString(par_value); break;
                case "ToName": ToName = DecodeString(par_value); break;
                case "ToAddr": ToAddr = DecodeString(par_value); break;
                case "ToIndex": ToIndex = DecodeString(par_value); break;
                case "Note": Note = DecodeString(par_value); break;
                case "Number": Number = DecodeString(par_value); break;
                case "PostOfficeName": PostOfficeName = DecodeString(par_value); break;
            }
        }

        public void WriteToText(TextWriter writer)
        {
            writer.WriteLine("FromName={0}", EncodeString(FromName));
            writer.WriteLine("FromAddr={0}", EncodeString(FromAddr));
            writer.WriteLine("FromIndex={0}", EncodeString(FromIndex));
            writer.WriteLine("ToName={0}", EncodeString(ToName));
            writer.WriteLine("ToAddr={0}", EncodeString(ToAddr));
            writer.WriteLine("ToIndex={0}", EncodeString(ToIndex));
            writer.WriteLine("Note={0}", EncodeString(Note));
            writer.WriteLine("Number={0}", EncodeString(Number));
            writer.WriteLine("PostOfficeName={0}", EncodeString(PostOfficeName));
        }

        /// <summary>
        /// Splits at the first '=', so "Note=a=b" gives name "Note" and value "a=b". A line without
        /// '=' returns false and is skipped.
        /// </summary>
        internal static bool SplitNameValue(string line, ref string par_name, ref string par_value)
        {
            int k = line.IndexOf("=");
            if (k == -1) return false;
            par_name = line.Substring(0, k);
            par_value = line.Substring(k + 1);
            return true;
        }

        public static Data ReadFromFile(string fname)
        {
            Data new_data = new Data();
            // Encoding.Default is the system ANSI code page, the same one WriteToFile uses.
            using (StreamReader reader = new StreamReader(fname, Encoding.Default))
            {
                string line;
                while ((line = reader.ReadLine()) != null)
                {
                    string par_name="", par_value="";
                    if (SplitNameValue(line, ref par_name, ref par_value))
                    {
                        new_data.SetEnvelopePar(par_name, par_value);
                    }
                }
            }
            // Runs after all lines are read, so the notification fields copy the loaded sender
            // address.
            new_data.FixNotifyParams();
            return new_data;    
        }

        public void FixNotifyParams()
        {
            if( ! OtherAddrNotify )
            {
                NotifyAddrFrom = FromAddr;
                NotifyIndexFrom = FromIndex;
                NotifyTypeFrom = this.FromTypeAddr;
            }
        }

        internal static void FixNotifyParams(Data[] dataarr)
        {
            foreach( Data data in dataarr)
                data.FixNotifyParams();
        }

        public void WriteToFile(string fname)
        {
            // Passing false overwrites any existing file instead of appending.
            using (StreamWriter writer = new StreamWriter(fname, false, Encoding.Default))
            {
               WriteToText(writer);
            }

        }

        public void SaveLog()
        {
            // Foo.dll gives Foo.dll.ed.txt next to the executing assembly.
            System.Uri uri = new System.Uri(System.Reflection.Assembly.GetExecutingAssembly().CodeBase);
            string path = uri.LocalPath;
            WriteToFile(path + ".ed.txt");
        }
        #endregion

        #region for forms

        /// <summary>
        /// Chooses between the ruble and hryvnia formats in PriceToPrint.
        /// </summary>
        public bool isRussianVersion = true;
        public string PostalNumber = string.Empty;
        public string SpecialNote = string.Empty;
        public string DocNumbers = string.Empty;
        public string SenderRS = string.Empty;
        public string SenderNameBank = string.Empty;
        public string SenderBIK = string.Empty;
        public string SenderKS = string.Empty;
        public string SenderNameRKC = string.Empty;

        public string RecipientRS = string.Empty;
        public string RecipientNameBank = string.Empty;
        public string RecipientBIK = string.Empty;
        public string RecipientKS = string.Empty;
        public string RecipientNameRKC = string.Empty;

        public string SenderPassportSeries = string.Empty;
        public string SenderPassportNumber = string.Empty;
        public string SenderPassportDateOfIssues = string.Empty;
        public string SenderPassportWhoIssued = string.Empty;

        public string RecipientPassportSeries = string.Empty;
        public string RecipientPassportNumber = string.Empty;
        public string RecipientPassportDateOfIssues = string.Empty;
        public string RecipientPassportWhoIssued = string.Empty;

        public string SenderINN = string.Empty;
        public string RecipientINN = string.Empty;

        public string SenderOGRN = string.Empty;
        public string RecipientOGRN = string.Empty;

        public double FeeForShipping;
        public double AmountOfCOD;
        /// <summary>
        /// Zero prints as an empty string; any other value goes through FormatCurrency.
        /// </summary>
        public string FeeForShippingToPrint
        {
            get
            {
                if (FeeForShipping != 0)
                {
                    return OBVEVO.Common.CS.StringUtil.FormatCurrency(FeeForShipping);
                }
                else
                {
                    return ("");
                }
            }
        }
        public string AmountOfCODToPrint
        {
            get
            {
                if (AmountOfCOD != 0)
                {
                    return OBVEVO.Common.CS.StringUtil.FormatCurrency(AmountOfCOD);
                }
                else
                {
                    return ("");
                }

            }
        }
        /// <summary>
        /// Оценочная стоимость пересылаемых в бланке вложений.
        /// </summary>
        public double Price;
        /// <summary>
        /// Оценочная стоимость пересылаемых в бланке вложений, формат: Ценность 305,45 грн (Триста пять гривен45 копеек)
        /// </summary>
        public string PriceToPrint
        {
            get
            {
                if (Price == 0)
                {
                    return ("");
                }

                // The ruble branch spells the whole amount in one call.
                if (isRussianVersion)
                {
                    Slepov.Russian.СуммаПрописью.ЕдиницаИзмерения рубль;
                    string прописьРублей;
                    рубль = Slepov.Russian.СуммаПрописью.Валюта.Рубли;
                    прописьРублей = Slepov.Russian.СуммаПрописью.Сумма.Пропись(Price, рубль);

                    return "Ценность " + Price + "руб." + "(" + прописьРублей + ")";
                }
                else
                {
                    // The cast truncates, so 305.45 splits into 305 and about 45 kopecks, and each
                    // part is spelled separately.
                    double целаяЧастьCуммы = (int)Price;
                    double дробнаяЧастьCуммы = (Price - целаяЧастьCуммы) * 100;

                    // Both units are built with feminine gender and their one, few and many forms.
                    Slepov.Russian.СуммаПрописью.ЕдиницаИзмерения гривны = new Slepov.Russian.СуммаПрописью.ЕдиницаИзмерения
                        (Slepov.Russian.СуммаПрописью.РодЧисло.Женский, "гривна", "гривны", "гривен");
                    Slepov.Russian.СуммаПрописью.ЕдиницаИзмерения копейки = new Slepov.Russian.СуммаПрописью.ЕдиницаИзмерения
                        (Slepov.Russian.СуммаПрописью.РодЧисло.Женский, "копейка", "копейки", "копеек");

                    string прописьЦелойЧасти, прописьДробнойЧасти;
                    прописьЦелойЧасти = Slepov.Russian.СуммаПрописью.Число.Пропись(целаяЧастьCуммы, гривны);
                    прописьДробнойЧасти = Slepov.Russian.СуммаПрописью.Число.Пропись(дробнаяЧастьCуммы, копейки);
                    return "Цінність " + Price + "(" + прописьЦелойЧасти + " " + прописьДробнойЧасти + ") грн.";
                }   
            }
        }

        #endregion
    }
}
