Partial Module DBCommon

    ''' <summary>The state of a task (Appointment.TaskStatus); a new task is open.</summary>
    Public Enum AppointmentTaskStatusEnum
        Open = 1
    End Enum

End Module
