/*
 * Row shape pairing an appointment id with another record's id, plus an integer kind column,
 * mapped by attribute.
 */
using System;


namespace DataAccess2
{
    class AppointmentReference
    {
        [GARTARO.DBHelpers.MapToFieldAttribute("appointment_id")]
public System.Guid AppointmentId { get; set; }
[GARTARO.DBHelpers.MapToFieldAttribute("ref_id")]
public System.Guid RefId { get; set; }
[GARTARO.DBHelpers.MapToFieldAttribute("type")]
public int Kind { get; set; }
    }
}
