/*
 * Holds an appointment id with a ref_id and an integer type, each mapped to its column through
 * MapToField.
 */
using GARTARO.DBHelpers;
using System;

namespace GARTARO.MoveProcedure.RItoUD.Models
{
    class AppointmentIds
    {
        [MapToField("appointment_id")]
        public Guid AppointmentId { get; set; }

        [MapToField("ref_id")]
        public Guid RefId { get; set; }

        [MapToField("type")]
        public int Type { get; set; }
    }
}
