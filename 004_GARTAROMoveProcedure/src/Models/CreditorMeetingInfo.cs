/*
 * Holds a creditor meeting's id, its ManProcId and raw JSON data.
 */
using System;

namespace GARTARO.MoveProcedure.Models {
  internal class CreditorMeetingInfo {
    public System.Guid Id { get; set; }
    public System.Guid ManProcId { get; set; }
    public string JsonData { get; set; }
  }
}
