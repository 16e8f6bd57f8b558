/*
 * Holds a postal address as separate parts plus one full address string, filled field by field or
 * from JSON whose keys match the field names. GetAAddress rebuilds the street, house, building and
 * flat part. When the full address is present, it copies for each of the last three the text
 * between that value and the nearest filled part before it, so labels written there survive;
 * otherwise it joins the bare values with commas.
 */
using System;
using System.Linq;
using System.Text;
using System.Web.Script.Serialization;
using OBVEVO.Data;

namespace OBVEVO.Model.Base
{
	public class AddressModel
	{
		public string индекс = "";
		public AddressField субъект = new AddressField();
		public AddressField район = new AddressField();
		public AddressField город = new AddressField();
		public AddressField улица = new AddressField();
		public string дом = "";
		public string корпус = "";
		public string квартира = "";
		public string полныйАдрес = "";

		public AddressModel()
		{
		}
		/// <summary>
		/// Deserializes into a throwaway instance and copies each field across. Keys absent from
		/// the JSON keep the parameterless constructor's defaults, and null or empty input leaves
		/// every field at its default.
		/// </summary>
		public AddressModel(string addressJSONString)
		{
			if (!string.IsNullOrEmpty(addressJSONString))
			{
				JavaScriptSerializer serializer = new JavaScriptSerializer();
				AddressModel addressJsonObj = new AddressModel();
				try
				{
					addressJsonObj = serializer.Deserialize<AddressModel>(addressJSONString);

					индекс = addressJsonObj.индекс;
					субъект = addressJsonObj.субъект;
					район = addressJsonObj.район;
					город = addressJsonObj.город;
					улица = addressJsonObj.улица;
					дом = addressJsonObj.дом;
					корпус = addressJsonObj.корпус;
					квартира = addressJsonObj.квартира;
					полныйАдрес = addressJsonObj.полныйАдрес;
				}
				catch (Exception exc)
				{
					// Any failure while parsing or copying reaches the caller as BOException.
					throw new BOException("Ошибка при получении адреса", exc.InnerException);
				}
			}
		}

		/// <summary>
		/// Index, region, district and city are not appended as fields; they sit in addrArr only as
		/// possible anchors for slices taken from the full address.
		/// </summary>
		public string GetAAddress()
		{
			StringBuilder resultAddr = new StringBuilder();
			// Compose array
			string[] addrArr = new[] {
				индекс,
				субъект.text,
				город.text,
				район.text,
				улица.text,
				дом,
				корпус,
				квартира
			};
			char[] charsToTrim = new[] { ' ', ',' };
			// Формируем адрес
			if (!string.IsNullOrEmpty(улица.text))
			{
				resultAddr.Append(улица.text);
			}
			// дом
			if (!string.IsNullOrEmpty(дом))
			{
				int ind1 = this.IndexOf(addrArr, дом);

				// Walks back past empty parts to the nearest filled one; with a street set, that
				// is the street.
				int i1 = ind1 - 1;
				while (i1 >= 0 && string.IsNullOrEmpty(addrArr[i1]))
					i1--;
				// Example: full address "ул. Садовая, д. 5", anchor "Садовая" and house "5" give
				// the slice ", д. 5", so the builder holds "Садовая, д. 5".
				if (i1 >= 0 && !string.IsNullOrEmpty(полныйАдрес))
				{
					string lastString = addrArr[i1];
					string street = GetStreetHouse(полныйАдрес, lastString, дом);
					// No separator is added because the slice already carries the text, comma
					// included, that stands in front of the value.
					resultAddr.Append(street); ;
				}
				else
				{
					if (resultAddr.Length > 0)
						resultAddr.Append(", ");
					resultAddr.Append(дом.Trim(charsToTrim));
				}
			}
			// корпус
			if (!string.IsNullOrEmpty(корпус))
			{
				// The building's anchor is normally the house value, so the slice is what lies
				// between them in the full address, such as ", корп. 2".
				int ind1 = this.IndexOf(addrArr, корпус);

				int i1 = ind1 - 1;
				while (i1 >= 0 && string.IsNullOrEmpty(addrArr[i1]))
					i1--;
				if (i1 >= 0 && !string.IsNullOrEmpty(полныйАдрес))
				{
					string lastString = addrArr[i1];
					string street = GetStreetHouse(полныйАдрес, lastString, корпус);
					resultAddr.Append(street); ;
				}
				else
				{
					if (resultAddr.Length > 0)
						resultAddr.Append(", ");
					resultAddr.Append(корпус.Trim(charsToTrim));
				}
			}
			// квартира
			if (!string.IsNullOrEmpty(квартира))
			{
				int ind1 = this.IndexOf(addrArr, квартира);

				int i1 = ind1 - 1;
				while (i1 >= 0 && string.IsNullOrEmpty(addrArr[i1]))
					i1--;
				if (i1 >= 0 && !string.IsNullOrEmpty(полныйАдрес))
				{
					string lastString = addrArr[i1];
					string street = GetStreetHouse(полныйАдрес, lastString, квартира);
					resultAddr.Append(street); ;
				}
				else
				{
					if (resultAddr.Length > 0)
						resultAddr.Append(", ");
					resultAddr.Append(квартира.Trim(charsToTrim));
				}
			}
			// Trimming drops a leading ", " left when no street was written and the first slice
			// began with one.
			return resultAddr.ToString().Trim(charsToTrim);
		}

		/// <summary>
		/// Получаем улицу какое-нибудь число и возвращаем последнюю улицу и со след числом
		/// </summary>
		/// <param name="address"></param>
		/// <param name="str1"></param>
		/// <param name="str2"></param>
		/// <returns></returns>
		private string GetStreetHouse(string address, string str1, string str2)
		{
			if (string.IsNullOrEmpty(address))
				return str2;
			if (string.IsNullOrEmpty(str1))
				return str2;
			int index2 = address.LastIndexOf(str2);
			if (index2 < 0)
				return ", " + str2;
			index2 += str2.Length;
			// находим индекс на последнем числе
			int num = address.LastIndexOf(str1, index2);
			// The anchor is searched backward from the value's end; if it is missing or would run
			// past that end, the result is a comma and the bare value.
			if (num < 0 || num + str1.Length > index2)
				return ", " + str2;
			num += str1.Length;
			// Takes the text from just after the anchor through the end of the value.
			return address.Substring(num, index2 - num);
		}
		/// <summary>
		/// Возвращает индекс элемента
		/// </summary>
		/// Не работает если в адресе по 2 улицы подряд
		/// <param name="array"></param>
		/// <param name="str"></param>
		/// <returns></returns>
		private int IndexOf(string[] array, string str)
		{
			for (int i = 0; i < array.Length; i++)
			{
				if (array[i] == str)
				{
					return i;
				}
			}
			return -1;
		}
	} // end of class AddressModel
} // end of namespace OBVEVO.Model.Base
