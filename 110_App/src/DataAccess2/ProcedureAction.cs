/*
 * Attribute-mapped row describing one action within a procedure: its name, description, priority,
 * recommendations and a custom flag. Deadline data is spread over several columns: a day count, a
 * text description, day and month offsets, a start date held as text, a time preposition and a
 * work-days flag.
 */
using System;


namespace DataAccess2
{
    class ProcedureAction
    {
        [GARTARO.DBHelpers.MapToFieldAttribute("action_id")]
public System.Guid ActionId { get; set; }
[GARTARO.DBHelpers.MapToFieldAttribute("procedure_id")]
public System.Guid ProcedureId { get; set; }
[GARTARO.DBHelpers.MapToFieldAttribute("name")]
public string Name { get; set; }
[GARTARO.DBHelpers.MapToFieldAttribute("description")]
public string Description { get; set; }
[GARTARO.DBHelpers.MapToFieldAttribute("priority")]
public int Priority { get; set; }
/// <summary>
/// Held as a short, so a deadline above 32767 days cannot be stored here.
/// </summary>
[GARTARO.DBHelpers.MapToFieldAttribute("deadline")]
public short DeadlineDays { get; set; }
[GARTARO.DBHelpers.MapToFieldAttribute("recommendations")]
public string Recommendations { get; set; }
[GARTARO.DBHelpers.MapToFieldAttribute("custom")]
public bool IsCustom { get; set; }
[GARTARO.DBHelpers.MapToFieldAttribute("manproc_id")]
public System.Guid ManprocId { get; set; }
[GARTARO.DBHelpers.MapToFieldAttribute("deadline_desc")]
public string DeadlineDescription { get; set; }
[GARTARO.DBHelpers.MapToFieldAttribute("skip_days")]
public int SkipDays { get; set; }
[GARTARO.DBHelpers.MapToFieldAttribute("skip_months")]
public int SkipMonths { get; set; }
/// <summary>
/// Kept as a string rather than a DateTime, so no date parsing happens in this type.
/// </summary>
[GARTARO.DBHelpers.MapToFieldAttribute("from_date")]
public string FromDate { get; set; }
[GARTARO.DBHelpers.MapToFieldAttribute("preposition_of_time")]
public string PrepositionOfTime { get; set; }
[GARTARO.DBHelpers.MapToFieldAttribute("work_days")]
public bool WorkDays { get; set; }
    }
}
