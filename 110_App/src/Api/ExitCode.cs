namespace Api
{
    /// <summary>
    /// Exit code of the console: 0 when the exchange ran, 1 when startup or the exchange failed.
    /// </summary>
    internal enum ExitCode
    {
        Ok = 0,
        Error = 1
    }
}
