/*
 * Mail statuses with a gap: ErrorSending is three and ErrorProcessing jumps to eight.
 */
namespace OBVEVO.Domain.Mails
{
    public enum RpssMailStatus
    {
        Unknown = 0,

        WaitSendingApi = 1,
        SendedApi = 2,

        ErrorSending = 3,
        ErrorProcessing = 8,
    }
}
