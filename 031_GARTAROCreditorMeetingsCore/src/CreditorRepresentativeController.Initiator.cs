using OBVEVO.Data;
using OBVEVO.Domain.CreditorMeetings.Initiator;

namespace GARTARO.CreditorMeetings.Core
{
    public partial class CreditorRepresentativeController
    {
        /// <summary>
        /// A contact chosen as a meeting initiator, in the form AssemblyController.SelectCreditors
        /// builds: the contact id, the manager type, its name and its full address as the short name.
        /// </summary>
        public static MeetingInitiator ContactToInitiator(ContactDS.ContactRow row)
        {
            return new MeetingInitiator
            {
                Id = row.contact_id.ToString(),
                InitiatorType = InitiatorType.Manager,
                FullName = row.name,
                ShortName = row.fulladdress
            };
        }
    }
}
