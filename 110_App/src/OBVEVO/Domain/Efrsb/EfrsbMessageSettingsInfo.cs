using Newtonsoft.Json;
using System;

namespace OBVEVO.Domain.Efrsb
{
    /// <summary>
    /// Настройки сообщений ЕФРСБ которые необходимо показывать/включать/отделять/выделять
    /// </summary>
    public class EfrsbMessageSettingsInfo : ICloneable
    {
        /// <summary>
        /// Отображать телефон ответственного лица при публикации
        /// </summary>
        [JsonProperty("showTelephoneAU")]
        public bool ShowTelephoneAU { get; set; }

        /// <summary>
        /// Отображать факс ответственного лица при публикации
        /// </summary>
        [JsonProperty("showFaxAU")]
        public bool ShowFaxAU { get; set; }

        /// <summary>
        /// Отображать мобильный телефон ответственного лица при публикации
        /// </summary>
        [JsonProperty("showMobilePhoneAU")]
        public bool ShowMobilePhoneAU { get; set; }

        /// <summary>
        /// Отображать Email ответственного лица при публикации
        /// </summary>
        [JsonProperty("showEMailAU")]
        public bool ShowEMailAU { get; set; }

        /// <summary>
        /// Отображать дату следующего судебного заседания при публикации ответа арбитражного управляющего
        /// </summary>
        [JsonProperty("showDateNextCourtHearing")]
        public bool ShowDateNextCourtHearing { get; set; }

        /// <summary>
        /// Uses the JsonProperty names, for example "showTelephoneAU", not the C# property names.
        /// </summary>
        public string GetJson()
        {
            return JsonConvert.SerializeObject(this);
        }

        /// <summary>
        /// A shallow copy is enough because every member is a bool.
        /// </summary>
        public object Clone()
        {
            return this.MemberwiseClone();
        }

        /// <summary>
        /// Compares the five flags one by one; a new flag must also be added here, or two objects
        /// that differ will compare equal.
        /// </summary>
        public bool Equals(EfrsbMessageSettingsInfo data)
        {
            // A null argument throws on the first access, and the catch turns that into false.
            try
            {
                if (this.ShowTelephoneAU != data.ShowTelephoneAU) return false;
                if (this.ShowFaxAU != data.ShowFaxAU) return false;
                if (this.ShowMobilePhoneAU != data.ShowMobilePhoneAU) return false;
                if (this.ShowEMailAU != data.ShowEMailAU) return false;
                if (this.ShowDateNextCourtHearing != data.ShowDateNextCourtHearing) return false;

                return true;
            }
            catch
            {
                return false;
            }
        }
    }
}
