using System;
using Newtonsoft.Json;

namespace OBVEVO.Domain.Appointments {
    public enum TaskStatuses {
        Unknown = 0,
        Todo = 1,
        InProgress = 2,
        Done = 3,
    }
}

namespace OBVEVO.Domain.BackgroundTasks {
    /// <summary>
    /// Events sent over the background-task pipe; Shutdown is 0, so a default-valued event reads as
    /// shutdown.
    /// </summary>
    public enum BackgroundTasksPipeEventType {
        Shutdown = 0,
        RunTasksWorker = 1,
        StopTasksWorker = 2,
        UpdateViewForNewData = 3,
        ErrorOccurred = 4,
    }

    /// <summary>
    /// None is 0 for a task that has not started; Completed, Error and Canceled are the end states.
    /// </summary>
    public enum TaskCurrentStatusType {
        None = 0,
        Executing = 1,
        Waiting = 2,
        Pause = 3,
        Completed = 4,
        Error = 5,
        Canceled = 6,
    }

    /// <summary>
    /// Names the two background jobs: generating the report and e-mailing it to creditors.
    /// </summary>
    public enum TaskOperationType {
        None = 0,
        GenerationReportAU = 1,
        SendingReportToCreditorsViaEmail = 2,
    }
}

namespace OBVEVO.Domain.BackgroundTasks.Operation {
    /// <summary>
    /// Missed and Skipped are separate values, apart from both Completed and Error.
    /// </summary>
    public enum GenerationReportStatusType {
        None = 0,
        Completed = 1,
        Missed = 2,
        Error = 3,
        Skipped = 4,
    }
}

namespace OBVEVO.Domain.CreditorClaim {
    public enum ClaimReviewSent {
        None = 0,
        FeedbackSent = 1,
        AnObjectionHasBeenSent = 2,
    }
}

namespace OBVEVO.Domain.CreditorMeetings.Agenda {
    public enum AgendaItemType {
        Unknown = 0,
        MainQuestion = 1,
        AdditionalQuestions = 2,
        RequestQuestion = 3,
    }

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
    /// <summary>
    /// Values start at 1, so 0 matches no named member.
    /// </summary>
    public enum DebtorLeaderType {
        Physical = 1,
        Juradical = 2,
    }
}
