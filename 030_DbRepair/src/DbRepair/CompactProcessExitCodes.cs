namespace DbRepair
{
    /// <summary>
    /// Exit codes of the repair tool, read by the main program's MaintenanceController (0 is success).
    /// </summary>
    public enum CompactProcessExitCodes
    {
        Unknown = -1,
        OK = 0,
        FailByUser,
        FailByCompactError,
        FailByError,
        ClosedByLock,
        FailDbFileNotFound,
        FailDbFileIsUsing,
        FailNotEnoughDiskSpace,
        FailSupportOnlyJet4,
        FailSchemaVersionNotSupported,
        FailSchemaNotEqualToEtalon,
        FailBackupCreation
    }
}
