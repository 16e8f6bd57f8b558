/*
 * Numeric codes for document kinds in data exchange; Unknown is 0, so a default value reads as
 * unknown.
 */
namespace OBVEVO.DataExchange
{
  public enum DataExchangeDocType
  {
    Unknown = 0,
    Complaints = 1,
    Statement = 2,
    ClaimStatement = 3,
    CourtRuling = 4,
    Review = 5,
    Letter = 6,
    PlannedMeetings = 7,
    OtherJuridicalDocuments = 8,
    JudgementAndOrder = 9,
    Events = 10,
    Motions = 11,
    CourtRulingResoulte = 12,
    JudgementAndOrderResolute = 13,
  }
}
