/*
 * Groups message text accessors, a string hash and a key-value extractor for the creditor demand
 * code. The nested message classes hold only static properties, and each property calls its
 * StringTable method on every read, so nothing is cached here. FnvHasher turns a string into a
 * 32-bit value by folding in one UTF-16 char at a time. ValueExtractor pulls the value that
 * follows a key out of a delimited string. The three parts share no state and can be called in any
 * order.
 */
namespace App.CreditorDemands
{
    using System;
    using App.Resources;

    internal static class FnvHasher
    {
        /// <summary>
        /// Returns 0 for null. For an empty string it returns the fixed start value, because the
        /// loop never runs. Each step takes one UTF-16 code unit, so a char above 0xFF contributes
        /// all 16 bits at once rather than byte by byte.
        /// </summary>
        internal static UInt32 ComputeHash(String s)
        {
            UInt32 hash = 0;

            // unchecked lets the multiplication wrap modulo 2^32 instead of throwing
            // OverflowException in a checked build, and the result depends on that wrap.
            unchecked
            {
                if (s != null)
                {
                    hash = (UInt32)2166136261;
                    for (Int32 i = 0; i < s.Length; i++)
                    {
                        // The char is XORed into the hash before the multiply; swapping the two
                        // steps would change every result.
                        hash = ((UInt32)(s[i])
                            ^ hash) * 16777619;
                    }
                }
            }

            return hash;
        }
    }

    /// <summary>
    /// Holds no members of its own; each nested class is a named group that exposes only static
    /// properties.
    /// </summary>
    public sealed class MessageGroups
    {
        public sealed class ControlPersonMessages
        {
            /// <summary>
            /// Expression-bodied, so the text is fetched from StringTable anew on each access
            /// rather than captured once.
            /// </summary>
            public static string Caption => StringTable.ControlPersonCaption();
            public static string Prompt => StringTable.ControlPersonPrompt();
            public static string Footer => StringTable.ControlPersonFooter();
        }

        public sealed class TaskStatusMessages
        {
            public static string Heading => StringTable.TaskStatusHeading();
            public static string Notice => StringTable.TaskStatusNotice();
            public static string Warning => StringTable.TaskStatusWarning();
        }

        public sealed class ProcessingMessages
        {
            public static string ProcessingNote => StringTable.ProcessingNote();
        }

        public sealed class ValidationMessages
        {
            public static string ValidationFailure => StringTable.ValidationFailure();
            public static string ValidationSuccess => StringTable.ValidationSuccess();
        }

        public sealed class SubscriptionMessages
        {
            public static string SubscriptionTitle => StringTable.SubscriptionTitle();
            public static string SubscriptionDetail => StringTable.SubscriptionDetail();
            public static string SubscriptionHint => StringTable.SubscriptionHint();
            public static string SubscriptionFooter => StringTable.SubscriptionFooter();
        }

        public sealed class ErrorMessages
        {
            public static string ErrorTitle => StringTable.ErrorTitle();
            public static string ErrorDetail => StringTable.ErrorDetail();
            public static string ErrorHint => StringTable.ErrorHint();
        }

        public sealed class ConnectionMessages
        {
            public static string ConnectionTitle => StringTable.ConnectionTitle();
            public static string ConnectionDetail => StringTable.ConnectionDetail();
        }

        public sealed class RetryMessages
        {
            public static string RetryTitle => StringTable.RetryTitle();
            public static string RetryDetail => StringTable.RetryDetail();
        }

        public sealed class CompletionMessages
        {
            public static string CompletionNote => StringTable.CompletionNote();
        }

        public sealed class ProcedureMessages
        {
            public static string ProcedureTitle => StringTable.ProcedureTitle();
            public static string ProcedureDetail => StringTable.ProcedureDetail();
            public static string ProcedureHint => StringTable.ProcedureHint();
        }

        public sealed class ImportMessages
        {
            public static string ImportTitle => StringTable.ImportTitle();
            public static string ImportDetail => StringTable.ImportDetail();
        }

        public sealed class CertificateMessages
        {
            public static string CertificateTitle => StringTable.CertificateTitle();
            public static string CertificateDetail => StringTable.CertificateDetail();
        }
    }

    public sealed class ReportingMessages
    {
        public sealed class ReportHeaderMessages
        {
            public static string Title => StringTable.ReportTitle();
            public static string Subtitle => StringTable.ReportSubtitle();
            public static string Note => StringTable.ReportNote();
            public static string Footer => StringTable.ReportFooter();
        }

        public sealed class ReportSectionMessages
        {
            public static string SectionTitle => StringTable.ReportSectionTitle();

            /// <summary>
            /// Nested two levels deep, so callers reach these as
            /// ReportingMessages.ReportSectionMessages.ReportStatusMessages.Pending.
            /// </summary>
            public sealed class ReportStatusMessages
            {
                public static string Pending => StringTable.ReportStatusPending();
                public static string Running => StringTable.ReportStatusRunning();
                public static string Completed => StringTable.ReportStatusCompleted();
                public static string Failed => StringTable.ReportStatusFailed();
                public static string Skipped => StringTable.ReportStatusSkipped();
                public static string Cancelled => StringTable.ReportStatusCancelled();
            }

            public sealed class ReportFileMessages
            {
                public static string FileName => StringTable.ReportFileName();
                public static string FileSummary => StringTable.ReportFileSummary();
            }
        }
    }

    public static class ValueExtractor
    {
        /// <summary>
        /// Returns the text that follows the first occurrence of MimelioId, up to the next ',' or
        /// ';'. For example, key "id=" in "a=1,id=42;b=3" gives "42". It returns empty when either
        /// input is empty or the key is not found.
        /// </summary>
        public static string ExtractValue(string xml, string MimelioId)
        {
            // Null is treated like empty for both arguments, so missing input gives an empty
            // result instead of an exception.
            if (string.IsNullOrEmpty(xml) || string.IsNullOrEmpty(MimelioId))
            {
                return String.Empty;
            }
            // String.IndexOf(string) compares using the current culture. The key is matched as a
            // plain substring, with no check of the text that comes before it.
            var startIndex = xml.IndexOf(MimelioId);
            if (-1 == startIndex)
            {
                return String.Empty;
            }
            // When the key ends the string, cutPosition equals its length, and Substring returns
            // empty rather than throwing.
            var cutPosition = startIndex + MimelioId.Length;
            string MimelioCode = xml.Substring(cutPosition);
            var CodeEndIndex = MimelioCode.IndexOfAny(new[] { ',', ';' });
            if (-1 != CodeEndIndex)
            {
                return MimelioCode.Substring(0, CodeEndIndex);
            }
            // With no ',' or ';' after the key, the rest of the string is the value: "a=1,id=42"
            // with key "id=" gives "42".
            return MimelioCode;
        }
    }
}
