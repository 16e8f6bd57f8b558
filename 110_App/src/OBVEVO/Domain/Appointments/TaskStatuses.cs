/*
 * Declares status and type enums for appointments, background tasks and their pipe events, report
 * generation, creditor claim reviews and meeting agenda items. Each enum names its 0 value, which
 * is what an unassigned field holds.
 */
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
    public enum BackgroundTasksPipeEventType {
        /// <summary>
        /// Shutdown is 0, so an unassigned event type reads as Shutdown.
        /// </summary>
        Shutdown = 0,
        RunTasksWorker = 1,
        StopTasksWorker = 2,
        UpdateViewForNewData = 3,
        ErrorOccurred = 4,
    }

    public enum TaskCurrentStatusType {
        None = 0,
        Executing = 1,
        Waiting = 2,
        Pause = 3,
        Completed = 4,
        Error = 5,
        Canceled = 6,
    }

    public enum TaskOperationType {
        None = 0,
        GenerationReportAU = 1,
        SendingReportToCreditorsViaEmail = 2,
    }
}

namespace OBVEVO.Domain.BackgroundTasks.Operation {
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
}
