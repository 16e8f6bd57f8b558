/*
 * Outcome of one action on a form. Instances are built through static factories that each fix an
 * EfrsbActionStatus, and Success is derived from that status's attribute flag rather than stored.
 * Details can be attached afterwards by chaining WithDetails, and ToLogString formats the result
 * for logs.
 */
using System.Collections.Generic;

namespace Interop.Elrolor.Controller.MessageActions
{
    /// <summary>
    /// Результат выполнения отдельного действия с формой ЕФРСБ.
    /// </summary>
    public class EfrsbActionResult
    {
        /// <summary>
        /// Per the enum attributes, only Success, AlreadyFilled and Skipped count as successful.
        /// </summary>
        public bool Success => Status.IsSuccess();
        public EfrsbActionStatus Status { get; private set; }
        public string Message { get; private set; }
        /// <summary>
        /// Starts as an empty list, so readers never see null even when WithDetails is not called.
        /// </summary>
        public IReadOnlyList<string> Details { get; private set; } = new List<string>();

        public static EfrsbActionResult Of(EfrsbActionStatus status, string message) =>
            new EfrsbActionResult { Status = status, Message = message };

        public static EfrsbActionResult Ok(string message) => Of(EfrsbActionStatus.Success, message);
        public static EfrsbActionResult Skipped(string message) => Of(EfrsbActionStatus.Skipped, message);
        public static EfrsbActionResult AlreadyFilled(string message) => Of(EfrsbActionStatus.AlreadyFilled, message);
        public static EfrsbActionResult NotFound(string message) => Of(EfrsbActionStatus.NotFound, message);
        public static EfrsbActionResult NotAppeared(string message) => Of(EfrsbActionStatus.NotAppeared, message);
        public static EfrsbActionResult Timeout(string message) => Of(EfrsbActionStatus.Timeout, message);
        public static EfrsbActionResult InvalidInput(string message) => Of(EfrsbActionStatus.InvalidInput, message);
        public static EfrsbActionResult Fail(string message) => Of(EfrsbActionStatus.Failed, message);

        /// <summary>
        /// For example, step "Publish" with status Success and message "done" gives "[Publish] OK —
        /// done".
        /// </summary>
        public string ToLogString(string step) =>
            $"[{step}] {Status.GetCode()} — {Message}";

        public EfrsbActionResult WithDetails(IEnumerable<string> details)
        {
            // Copies the sequence, so later changes to the caller's collection do not show here.
            // Null gives an empty list. It changes this instance and returns it for chaining.
            Details = details != null ? new List<string>(details) : new List<string>();
            return this;
        }
    }
}
