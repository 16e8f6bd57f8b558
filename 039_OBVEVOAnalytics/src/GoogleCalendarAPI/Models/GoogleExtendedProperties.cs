/*
 * Converts event extended properties between a loose string-keyed dictionary and a typed object.
 * GetExtendedProperties reads the dictionary through a JSON round trip into
 * GoogleExtendedProperties, whose DataMember names supply the keys; SetExtendedProperties writes
 * the typed values back into the same dictionary in place, adding, overwriting or removing one key
 * per property. The Guid and date are kept parsed behind string properties whose getters return
 * null when unset, which the writer turns into key removals.
 */
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Runtime.Serialization;
using Newtonsoft.Json;

namespace OBVEVO.Analytics.GoogleCalendarAPI.Models {
    public class GoogleExtendedPropertiesContainer {
        private Dictionary<string, object> privateDict;
        private Dictionary<string, object> sharedDict;
        public Dictionary<string, object> @private {
            get { return privateDict; }
            set { privateDict = value; }
        }

        public Dictionary<string, object> shared {
            get { return this.sharedDict; }
            set { this.sharedDict = value; }
        }

        /// <summary>
        /// Json.NET honours the DataContract and DataMember names, so keys such as debtor_inn fill
        /// matching properties, unknown keys are ignored, and ManProcId and EfrsbPublishDate run
        /// their parsing setters on the way in.
        /// </summary>
        public GoogleExtendedProperties GetExtendedProperties(Dictionary<string, object> existExProps) {
            if (existExProps == null) return null;
            return JsonConvert.DeserializeObject<GoogleExtendedProperties>(JsonConvert.SerializeObject(existExProps));
        }

        /// <summary>
        /// Null for either argument returns with no change; keys not listed below are left
        /// untouched, and the caller's dictionary is modified in place.
        /// </summary>
        public void SetExtendedProperties(Dictionary<string, object> existExProps, GoogleExtendedProperties amaExProps) {
            if (existExProps == null) return;
            if (amaExProps == null) return;
            SetDictValue(amaExProps.ManProcId, existExProps, "manprocId");
            SetDictValue(amaExProps.ProcedureName, existExProps, "procedureName");
            SetDictValue(amaExProps.DebtorInn, existExProps, "debtor_inn");
            SetDictValue(amaExProps.DebtorOgrn, existExProps, "debtor_ogrn");
            SetDictValue(amaExProps.DebtorSnils, existExProps, "debtor_snils");
            SetDictValue(amaExProps.DebtorName, existExProps, "debtor_name");
            SetDictValue(amaExProps.EventKind, existExProps, "event_kind");
            SetDictValue(amaExProps.EventSource, existExProps, "event_source");
            SetDictValue(amaExProps.CreatedBy, existExProps, "createdby");
            // This writes the formatted dd.MM.yyyy HH:mm text, or null for an unset date, which
            // removes the key.
            SetDictValue(amaExProps.EfrsbPublishDate, existExProps, "efrsb_publish_date");
            SetDictValue(amaExProps.EfrsbMessageNumber, existExProps, "efrsb_message_number");
            SetDictValue(amaExProps.KadCaseNumber, existExProps, "kad_case_number");
            SetDictValue(amaExProps.TradeType, existExProps, "tradetype");
            SetDictValue(amaExProps.Url, existExProps, "url");
        }

        /// <summary>
        /// Upserts a non-empty value and removes the key for null or empty, so the dictionary never
        /// gets an empty string from here; for example a fresh object's empty DebtorInn deletes
        /// debtor_inn.
        /// </summary>
        private void SetDictValue(string val, Dictionary<string, object> dic, string key) {
            if (!string.IsNullOrEmpty(val)) {
                if (!dic.ContainsKey(key))
                    dic.Add(key, val);
                else
                    dic[key] = val;
            } else {
                if (dic.ContainsKey(key))
                    dic.Remove(key);
            }
        }
    }

    [DataContract]
    public class GoogleExtendedProperties {
        private Guid? manProcIdVal;
        /// <summary>
        /// DateTime.MinValue marks an unset date; once set through either setter the value is held
        /// in UTC.
        /// </summary>
        private DateTime efrsbPublishDateVal;
        private string dName;
        private string dInn;
        private string dOgrn;
        private string dSnils;
        private string eventKind;
        private string eventSource;
        private string createdBy;
        private string efrsbMessageNumber;
        private string kadCaseNumber;
        private string tradeType;
        private string url;
        /// <summary>
        /// Has no DataMember, so under the DataContract opt-in it is neither serialized nor filled
        /// from the dictionary.
        /// </summary>
        public Guid? ManProcIdVal {
            get { return this.manProcIdVal; }
            set { this.manProcIdVal = value; }
        }

        [DataMember(Name = "manprocId", EmitDefaultValue = false)]
        public string ManProcId {
            get {
                return this.manProcIdVal.HasValue ? this.manProcIdVal.Value.ToString() : null;
            }
            set {
                // Null or empty input keeps the previous Guid, while text that is not a valid Guid
                // clears it to null instead of throwing.
                if (!string.IsNullOrEmpty(value)) {
                    try { this.manProcIdVal = new Guid(value); }
                    catch { this.manProcIdVal = null; }
                }
            }
        }

        [DataMember(Name = "procedureName", EmitDefaultValue = false)]
        public string ProcedureName { get; set; }

        /// <summary>
        /// Without EmitDefaultValue = false these debtor and event members are written even when
        /// null.
        /// </summary>
        [DataMember(Name = "debtor_inn")]
        public string DebtorInn { get { return this.dInn; } set { this.dInn = value; } }

        [DataMember(Name = "debtor_ogrn")]
        public string DebtorOgrn { get { return this.dOgrn; } set { this.dOgrn = value; } }

        [DataMember(Name = "debtor_snils")]
        public string DebtorSnils { get { return this.dSnils; } set { this.dSnils = value; } }

        [DataMember(Name = "debtor_name")]
        public string DebtorName { get { return this.dName; } set { this.dName = value; } }

        [DataMember(Name = "event_kind")]
        public string EventKind { get { return this.eventKind; } set { this.eventKind = value; } }

        [DataMember(Name = "event_source")]
        public string EventSource { get { return this.eventSource; } set { this.eventSource = value; } }

        [DataMember(Name = "createdby")]
        public string CreatedBy { get { return this.createdBy; } set { this.createdBy = value; } }

        [DataMember(Name = "efrsb_publish_date", EmitDefaultValue = false)]
        public string EfrsbPublishDate {
            get {
                // An unset date returns null, which EmitDefaultValue = false leaves out of the
                // output.
                if (efrsbPublishDateVal != DateTime.MinValue) {
                    // Minute precision only: seconds are dropped, so a string round trip truncates
                    // to the minute.
                    return efrsbPublishDateVal.ToString("dd.MM.yyyy HH:mm");
                }
                return null;
            }
            set {
                // TryParse uses the current culture, and a result without an offset is treated as
                // UTC, matching the getter's output. Null or unparsable input resets to MinValue.
                DateTime efrsbPublishDate = DateTime.MinValue;
                if (DateTime.TryParse(value, CultureInfo.CurrentCulture, DateTimeStyles.AssumeUniversal | DateTimeStyles.AdjustToUniversal, out efrsbPublishDate)) {
                    this.efrsbPublishDateVal = efrsbPublishDate.ToUniversalTime();
                } else {
                    this.efrsbPublishDateVal = DateTime.MinValue;
                }
            }
        }

        /// <summary>
        /// ToUniversalTime treats an Unspecified value as local, so a value without a kind is
        /// shifted by the machine's offset before storage.
        /// </summary>
        public DateTime EfrsbPublishDateRaw {
            get { return this.efrsbPublishDateVal; }
            set { this.efrsbPublishDateVal = value.ToUniversalTime(); }
        }

        [DataMember(Name = "efrsb_message_number", EmitDefaultValue = false)]
        public string EfrsbMessageNumber {
            get { return this.efrsbMessageNumber; }
            set { this.efrsbMessageNumber = value; }
        }

        [DataMember(Name = "kad_case_number", EmitDefaultValue = false)]
        public string KadCaseNumber {
            get { return this.kadCaseNumber; }
            set { this.kadCaseNumber = value; }
        }

        [DataMember(Name = "tradetype", EmitDefaultValue = false)]
        public string TradeType {
            get { return this.tradeType; }
            set { this.tradeType = value; }
        }

        [DataMember(Name = "url", EmitDefaultValue = false)]
        public string Url {
            get { return this.url; }
            set { this.url = value; }
        }

        /// <summary>
        /// The debtor strings start empty rather than null, which SetExtendedProperties treats as
        /// absent and removes from the dictionary.
        /// </summary>
        public GoogleExtendedProperties() {

            DebtorInn = String.Empty;
            DebtorOgrn = String.Empty;
            DebtorSnils = String.Empty;
            DebtorName = String.Empty;
        }
    }
}
