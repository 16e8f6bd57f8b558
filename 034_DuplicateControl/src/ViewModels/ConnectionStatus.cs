namespace DuplicateControl.ViewModels
{
    /// <summary>
    /// State of the database connection shown on the start window.
    /// </summary>
    public enum ConnectionStatus
    {
        Closed,
        DbError,
        DbNewVersion,
        DbOldVersion,
        Ok
    }
}
