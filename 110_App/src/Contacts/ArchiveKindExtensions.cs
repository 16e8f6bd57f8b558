/*
 * Maps each of the seven named ProcessStatus values to three parallel constants: a Guid parsed
 * from a string constant, a label string and a description string. The three switches list the
 * same cases in the same order, and every method throws NotSupportedException with the same
 * message for any other value. A status added to the enum needs a case in all three methods, or
 * only some conversions will work for it.
 */
using DataTransfer_Console.Infrastructure;
using System;

namespace Contacts
{
    static class ArchiveKindExtensions
    {
        /// <summary>
        /// Builds a new Guid from the constant string on every call. A constant that is not in a
        /// valid Guid format therefore fails with FormatException only when its status is
        /// converted, not when the class loads.
        /// </summary>
        public static Guid ToGuid(this ProcessStatus type)
        {
            switch (type)
            {
                case ProcessStatus.Queued:
                    return new Guid(Constants.DATA_TRANSFER_GUID);
                case ProcessStatus.Running:
                    return new Guid(Constants.TRANSPORT_USER_WRITER_GUID);
                case ProcessStatus.Paused:
                    return new Guid(Constants.TRANSPORT_USER_WRITER_GUID_10225);
                case ProcessStatus.Resumed:
                    return new Guid(Constants.RESUMED_USER_GUID);
                case ProcessStatus.Completed:
                    return new Guid(Constants.COMPLETED_USER_GUID);
                case ProcessStatus.Cancelled:
                    return new Guid(Constants.CANCELLED_USER_GUID);
                case ProcessStatus.Failed:
                    return new Guid(Constants.FAILED_USER_GUID);
                default:
                    // Reached by any value outside the seven named members, for example an integer
                    // cast to ProcessStatus. It is also reached by an enum member added later
                    // without a matching case here.
                    throw new NotSupportedException(Constants.TABLE_TYPE_NOT_SUPPORTED);
            }
        }

        /// <summary>
        /// Returns the matching constant string unchanged; nothing here checks whether it is null
        /// or empty.
        /// </summary>
        public static string ToLabel(this ProcessStatus type)
        {
            switch (type)
            {
                case ProcessStatus.Queued:
                    return Constants.DATA_TRANSFER_TABLE_VALUE;
                case ProcessStatus.Running:
                    return Constants.TRANSPORT_USER_NAME;
                case ProcessStatus.Paused:
                    return Constants.TRANSPORT_USER_NAME_10225;
                case ProcessStatus.Resumed:
                    return Constants.RESUMED_USER_NAME;
                case ProcessStatus.Completed:
                    return Constants.COMPLETED_USER_NAME;
                case ProcessStatus.Cancelled:
                    return Constants.CANCELLED_USER_NAME;
                case ProcessStatus.Failed:
                    return Constants.FAILED_USER_NAME;
                default:
                    throw new NotSupportedException(Constants.TABLE_TYPE_NOT_SUPPORTED);
            }
        }

        /// <summary>
        /// Uses the same case set as ToLabel but returns the login-named constants, so a label and
        /// a description for one status always come from the same row of cases.
        /// </summary>
        public static string ToDescription(this ProcessStatus type)
        {
            switch (type)
            {
                case ProcessStatus.Queued:
                    return Constants.DATA_TRANSFER_TABLE_LOGIN_VALUE;
                case ProcessStatus.Running:
                    return Constants.TRANSPORT_USER_LOGIN;
                case ProcessStatus.Paused:
                    return Constants.TRANSPORT_USER_LOGIN_10225;
                case ProcessStatus.Resumed:
                    return Constants.RESUMED_USER_LOGIN;
                case ProcessStatus.Completed:
                    return Constants.COMPLETED_USER_LOGIN;
                case ProcessStatus.Cancelled:
                    return Constants.CANCELLED_USER_LOGIN;
                case ProcessStatus.Failed:
                    return Constants.FAILED_USER_LOGIN;
                default:
                    throw new NotSupportedException(Constants.TABLE_TYPE_NOT_SUPPORTED);
            }
        }
    }
}
