/*
 * A single warning-logging call that takes a message string.
 */
namespace OBVEVO.WebForms.Interfaces
{
    public interface IOptimizationLog
    {
        void OptWarn(string message);
    }
}
