using System;
using Newtonsoft.Json;

namespace OBVEVO.Domain.CreditorMeetings.Agenda {
    /// <summary>
    /// Numbering starts at 1, so 0 matches no named member; BulletinUser (6) and BulletinBuilder
    /// (7) sit between the numbered bulletins.
    /// </summary>
    public enum BulletinTypes {
        Bulletin1 = 1,
        Bulletin2 = 2,
        Bulletin3 = 3,
        Bulletin4 = 4,
        Bulletin5 = 5,
        BulletinUser = 6,
        BulletinBuilder = 7,
        Bulletin8 = 8,
        Bulletin9 = 9,
    }
}

namespace OBVEVO.Domain.CreditorMeetings.Converters {
    /// <summary>
    /// The default object is left out of JSON output, and implementers must also be IComparable.
    /// </summary>
    public interface IDefaultSerializable : IComparable {
        [JsonIgnore]
        object DefaultWriteObject { get; }
    }
}

namespace OBVEVO.Domain.CreditorMeetings.Delivery {
    public enum MailCategory {
        Standard = 0,
        Registered = 1,
    }

    public enum RecipientType {
        Individual = 0,
        LegalEntity = 1,
    }
}

namespace OBVEVO.Domain.CreditorMeetings.Info {
    public enum MeetingAddressType {
        MeetingAddress = 0,
        AcquaintanceAddress = 1,
        ViewResultAddress = 2,
    }
}

namespace OBVEVO.Domain.CreditorMeetings.Initiator {
    public enum InitiatorType {
        Manager = 0,
        CommCreditors = 1,
        CreditorPerson = 2,
        CreditorCompany = 3,
    }
}

namespace OBVEVO.Domain.Debtor {
    public enum DebtorLeaderType {
        Physical = 1,
        Juradical = 2,
        NotDefined = 0,
    }
}
