/*
 * Reads an address from a JSON string into public fields named in Russian, each starting empty or
 * as an empty AddressField.
 */
using System;
using System.Web.Script.Serialization;

namespace OBVEVO.Domain.Address
{
    public class AddressModel
    {
        public AddressModel()
        {
        }

        /// <summary>
        /// Для разбора строки содержащей данные в формате JSON
        /// </summary>
        /// <param name="addressJSONString">строка в формате JSON, содержащая данные об адресе</param>
        public AddressModel(string addressJSONString)
        {
            // A null or empty string leaves every field at its default.
            if (!string.IsNullOrEmpty(addressJSONString))
            {
                System.Web.Script.Serialization.JavaScriptSerializer serializer = new System.Web.Script.Serialization.JavaScriptSerializer();
                AddressModel result = new AddressModel();
                try
                {
                    // Deserialize builds the object through the parameterless constructor, so this
                    // constructor is not re-entered; JSON "null" yields null and the next line
                    // throws, which the catch turns into the Exception below.
                    result = serializer.Deserialize<AddressModel>(addressJSONString);

                    индекс = result.индекс;
                    субъект = result.субъект;
                    район = result.район;
                    город = result.город;
                    улица = result.улица;
                    дом = result.дом;
                    корпус = result.корпус;
                    квартира = result.квартира;
                    полныйАдрес = result.полныйАдрес;
                }
                catch (Exception exp)
                {
                    // Any parse or copy failure surfaces as a plain Exception with a fixed
                    // message.
                    throw new Exception("Ошибка при получении адреса", exp.InnerException);
                }
            }
        }

        public string индекс = "";
        public AddressField субъект = new AddressField();
        public AddressField район = new AddressField();
        public AddressField город = new AddressField();
        public AddressField улица = new AddressField();
        public string дом = "";
        public string корпус = "";
        public string квартира = "";

        public string полныйАдрес = "";
    }
}
