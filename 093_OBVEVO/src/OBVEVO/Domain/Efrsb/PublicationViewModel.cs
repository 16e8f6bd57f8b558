/*
 * Holds EFRSB message data for the client and a set of five display flags.
 * EfrsbMessageRowClientInfo is a bare bag of public fields with no behavior.
 * EfrsbMessageSettingsInfo stores the flags, writes them as JSON with fixed camelCase keys, and
 * can copy and compare itself. Adding a flag means extending Equals by hand.
 */
using Newtonsoft.Json;
using System;

namespace OBVEVO.Domain.Efrsb
{
    public class EfrsbMessageRowClientInfo
    {
        /// <summary>
        /// Порядковый номер редакции сообщениия
        /// </summary>
        public int Revision;
        /// <summary>
        /// Тело сообщения
        /// </summary>
        public string Body;
        /// <summary>
        /// GUID сообщения
        /// </summary>
        public string Id;
        /// <summary>
        /// GUID банкрота
        /// </summary>
        public string BankruptID;
        /// <summary>
        /// GUID арбитражного управляющего, публиковавшего сообщение
        /// </summary>
        public string ArbitrManagerID;
        /// <summary>
        /// Дата публикации
        /// </summary>
        public string PublishDate;
        /// <summary>
        /// Тип сообщения
        /// </summary>
        public string MessageInfo_MessageType;
        /// <summary>
        /// Код судебного акта
        /// </summary>
        public string DecisionType;
        /// <summary>
        /// ФИР публикации
        /// </summary>
        public string Number;
        /// <summary>
        /// GUID публикации
        /// </summary>
        public string MessageGUID;
    }

    public class EfrsbMessageSettingsInfo : ICloneable
    {
        /// <summary>
        /// The JsonProperty name, not the C# name, sets the JSON key, so all flags false give
        /// {"showTelephoneAU":false,"showFaxAU":false,...}.
        /// </summary>
        [JsonProperty(PropertyName = "showTelephoneAU")]
        public bool ShowTelephoneAU { get; set; }
        [JsonProperty(PropertyName = "showFaxAU")]
        public bool ShowFaxAU { get; set; }
        [JsonProperty(PropertyName = "showMobilePhoneAU")]
        public bool ShowMobilePhoneAU { get; set; }
        [JsonProperty(PropertyName = "showEMailAU")]
        public bool ShowEMailAU { get; set; }
        [JsonProperty(PropertyName = "showDateNextCourtHearing")]
        public bool ShowDateNextCourtHearing { get; set; }

        public string GetJson()
        {
            return JsonConvert.SerializeObject(this);
        }

        /// <summary>
        /// MemberwiseClone makes a shallow copy, and since every member is a bool the copy shares
        /// no state with the original. The result is typed object, so callers must cast it.
        /// </summary>
        public object Clone()
        {
            return this.MemberwiseClone();
        }

        /// <summary>
        /// Compares the five flags in turn and returns false at the first difference. It takes the
        /// concrete type, so it does not replace object.Equals.
        /// </summary>
        public bool Equals(EfrsbMessageSettingsInfo data)
        {
            try
            {
                if (this.ShowTelephoneAU != data.ShowTelephoneAU)
                {
                    return false;
                }

                if (this.ShowFaxAU != data.ShowFaxAU)
                {
                    return false;
                }

                if (this.ShowMobilePhoneAU != data.ShowMobilePhoneAU)
                {
                    return false;
                }

                if (this.ShowEMailAU != data.ShowEMailAU)
                {
                    return false;
                }

                if (this.ShowDateNextCourtHearing != data.ShowDateNextCourtHearing)
                {
                    return false;
                }

                return true;
            }
            catch
            {
                // A null argument makes the first comparison throw, which lands here, so null
                // yields false.
                return false;
            }
        }
    }
}
