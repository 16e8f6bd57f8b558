/*
 * Result codes for Ralt API calls; Success is zero, so the default value equals Success.
 */
namespace GARTARO.ServerLicense.Ralt
{
    public enum RaltAPIErrors
    {
        Success = 0,
        OperationFailed = 1,
        NotValidClientRequest = 2,
        RaltServiceProblems = 3,
        ConnectionProblems = 4,
        Unexpected = 5,
    }
}
