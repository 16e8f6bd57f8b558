/*
 * Extends ФИО with a nullable Дата_рождения that is read and written through DateConverter in
 * JSON.
 */
using Newtonsoft.Json;
using OBVEVO.Domain.Converters.JsonConverters;
using System;

namespace GARTARO.ReportPreviewPersonal.Report.Models
{
    public class Ребёнок : ФИО
    {
        [JsonConverter(typeof(DateConverter))]
        public DateTime? Дата_рождения { get; set; }
    }
}
