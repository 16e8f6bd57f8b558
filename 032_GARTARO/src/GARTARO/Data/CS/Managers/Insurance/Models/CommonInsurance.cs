using System;
using System.Collections.Generic;
using Newtonsoft.Json;

namespace GARTARO.Data.CS.Managers.Insurance.Models
{
    /// <summary>
    /// Статический класс страхового полиса
    /// </summary>
    public static class CommonInsurance
    {
        /// <summary>
        /// Страховой полис
        /// </summary>
        public static DataInsurance Insurance { get; set; }

        /// <summary>
        /// Список страховых полисов(принимает значение при десериализации)
        /// </summary>
        public static List<DataInsurance> InsurancesList { get; set; }

        /// <summary>
        /// Свойство проверки на null или empty страхования
        /// </summary>
        public static bool IsNullOrEmptyInsurance { get; set; }

        /// <summary>
        /// Метод установки списка страховых полисов
        /// </summary>
        /// <param name="json">Json список полисов</param>
        public static void SetListJson(string json)
        {
            // JsonConvert.DeserializeObject returns null for JSON "null", and that result is
            // replaced below so later code can use InsurancesList without a null check.
            InsurancesList = JsonConvert.DeserializeObject<List<DataInsurance>>(json);

            if (InsurancesList == null)
            {
                InsurancesList = new List<DataInsurance>();
            }
        }

        /// <summary>
        /// Сериализует список полисов страхования
        /// </summary>
        /// <returns>Json список полисов</returns>
        public static string GetJson()
        {
            // Only Name, Number, StartDate and EndDate are written, because every other public
            // member of DataInsurance is marked JsonIgnore.
            return JsonConvert.SerializeObject(InsurancesList);
        }



        /// <summary>
        /// Метод выбора актуального полиса страхования - срок действия которого не истёк
        /// Логика работы метода:
        /// 1) выбирается элемент(или последний элемент) - у которого вычисляемая дата (дата окончания срока действия + 1 день) > текущей даты
        /// 2) если пункт 1 не выполняется, проверяется: существуют ли внутри списка хоть 1 элемент, у которого задана дата окончания срока действия
        /// Если нет и список не пуст - выбирается первый элемент без даты окончания, иначе возвращается null
        /// </summary>
        /// <returns>Возвращает актуальный полис страхования</returns>
        public static DataInsurance GetFreshInsurance()
        {
            // Takes the last entry whose end date plus one day is later than now, so a policy
            // stays current through its whole end day; EndDate 10.03.2015 00:00 counts until
            // 11.03.2015 00:00. Requires SetListJson to have run, otherwise InsurancesList is
            // null.
            var maxIndex = InsurancesList.FindLastIndex(x => x.EndDate.AddDays(1) > DateTime.Now);
            if (maxIndex < 0)
            {
                // The fallback applies only when no entry has an end date at all; if some have
                // dates but all have expired, null is returned.
                if (InsurancesList.FindIndex(x => x.EndDate > DateTime.MinValue) < 0 && InsurancesList.Count != 0) 
                { 
                maxIndex = InsurancesList.FindIndex(x => x.EndDate == DateTime.MinValue);
                }           
            }
            if (maxIndex < 0)
            {
                return null;
            }
            return InsurancesList[maxIndex];
        }
    }
}
