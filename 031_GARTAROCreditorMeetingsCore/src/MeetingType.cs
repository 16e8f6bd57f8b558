/*
 * The kinds of meeting MeetingFactory switches on to choose a controller.
 */
namespace GARTARO.CreditorMeetings.Core
{
  public enum MeetingType
  {
    Creditors, 
    Builders,
    Committee,
    Worker,
    Developers
  }
}
