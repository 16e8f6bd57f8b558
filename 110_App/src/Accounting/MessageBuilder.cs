/*
 * Turns a Transaction2 into a StyledMessage, which pairs a background colour, a text colour and a
 * text. Build picks a builder from the transaction's Kind, and each builder then picks a message
 * from its State. Message text is put together from StringTable format strings plus the
 * transaction's Source, Tag and Label. Several builders hand off to each other: North goes to
 * Central, West, Timeout or Cancelled; SouthTimeout falls back to Timeout; SouthCancelled falls
 * back to Cancelled. Every method is static and keeps no state, and a State that a builder does
 * not list ends in a null result.
 */
using System.Linq;
using System.Text;
using App.Resources;

namespace Accounting
{
    internal class MessageBuilder
    {
        /// <summary>
        /// Only dispatches on Kind; the State is examined inside each builder.
        /// </summary>
        public static StyledMessage Build(Transaction2 transaction)
        {
            switch (transaction.Kind)
            {
                case Region.West:
                    return BuildWest(transaction);

                case Region.Central:
                    return BuildCentral(transaction);

                case Region.East:
                    return BuildEast(transaction);

                case Region.South:
                    return BuildSouth(transaction);

                // Region.North and every Kind value not listed above share BuildNorth, so a new
                // Region value that is not given a case here gets North's handling.
                case Region.North:
                default:
                    return BuildNorth(transaction);
            }
        }

        /// <summary>
        /// The header, Source and Tag text built first is used only for Ok and Warning. Every other
        /// state either returns a fixed StringTable text at High or delegates to another builder,
        /// and the built text is dropped.
        /// </summary>
        private static StyledMessage BuildNorth(Transaction2 transaction)
        {
            System.Text.StringBuilder sb = new System.Text.StringBuilder();

            sb.Append(StringTable.CSh());

            if (!string.IsNullOrEmpty(transaction.Source))
            {
                sb.AppendFormat(StringTable.CSI(), transaction.Source);
            }

            if (!string.IsNullOrEmpty(transaction.Tag))
            {
                sb.AppendFormat(StringTable.CSi(), transaction.Tag);
            }

            // States not listed here, if StatusCode has any, reach the return null at the end.
            switch (transaction.State)
            {
                case StatusCode.Ok:
                case StatusCode.Warning:
                    {
                        return new StyledMessage(ShellLevel.Low, sb.ToString());
                    }

                // Pending is shown as a Central-region message, and Error below as a West-region
                // message, whatever the transaction's own Kind is.
                case StatusCode.Pending:
                    {
                        return BuildCentral(transaction);
                    }

                case StatusCode.Unknown:
                    {
                        return new StyledMessage(ShellLevel.High, StringTable.CSJ());
                    }

                case StatusCode.Error:
                    {
                        return BuildWest(transaction);
                    }

                case StatusCode.Fatal:
                    {
                        return new StyledMessage(ShellLevel.High, StringTable.CSj());
                    }

                case StatusCode.Timeout:
                    {
                        return BuildTimeout(transaction);
                    }

                case StatusCode.Cancelled:
                    {
                        return BuildCancelled(transaction);
                    }

                case StatusCode.Retry:
                    {
                        return new StyledMessage(ShellLevel.High, StringTable.CSK());
                    }

                case StatusCode.Skipped:
                    {
                        return new StyledMessage(ShellLevel.High, StringTable.CSk());
                    }
            }
            return null;
        }

        /// <summary>
        /// Builds a Medium-level message: a header, an optional amount line, then an optional Tag
        /// and Label. The two-argument StyledMessage constructor derives its text colour from the
        /// level.
        /// </summary>
        private static StyledMessage BuildWest(Transaction2 transaction)
        {
            System.Text.StringBuilder sb = new System.Text.StringBuilder();

            sb.Append(StringTable.CSL());

            // This builder adds the amount line only when a BudgetId is set. BuildCentral uses the
            // opposite test, so for any one transaction at most one of the two adds it.
            if (transaction.BudgetId != System.Guid.Empty)
            {
                if (transaction.PlannedAmount.HasValue)
                {
                    // The line appears only when the plan is strictly higher: PlannedAmount 120
                    // with Amount 100 formats CSl with 120 and 100, but 100 against 100, or a
                    // missing PlannedAmount, adds nothing.
                    if (transaction.PlannedAmount.Value > transaction.Amount)
                    {
                        sb.AppendFormat(StringTable.CSl(), transaction.PlannedAmount.Value, transaction.Amount);
                    }
                }
            }

            if (!string.IsNullOrEmpty(transaction.Tag))
            {
                sb.AppendFormat(StringTable.CSM(), transaction.Tag);
            }

            if (!string.IsNullOrEmpty(transaction.Label))
            {
                sb.AppendFormat(StringTable.CSm(), transaction.Label);
            }

            // Trim strips whitespace left at either end by the StringTable parts, for example when
            // Tag and Label are both empty.
            return new StyledMessage(ShellLevel.Medium, sb.ToString().Trim());
        }

        /// <summary>
        /// Same layout as BuildWest with a different header, CSN instead of CSL. The amount
        /// comparison runs only when BudgetId is Guid.Empty.
        /// </summary>
        private static StyledMessage BuildCentral(Transaction2 transaction)
        {
            System.Text.StringBuilder sb = new System.Text.StringBuilder();

            sb.Append(StringTable.CSN());

            if (transaction.BudgetId == System.Guid.Empty)
            {
                if (transaction.PlannedAmount.HasValue)
                {
                    if (transaction.PlannedAmount.Value > transaction.Amount)
                    {
                        sb.AppendFormat(StringTable.CSl(), transaction.PlannedAmount.Value, transaction.Amount);
                    }
                }
            }

            if (!string.IsNullOrEmpty(transaction.Tag))
            {
                sb.AppendFormat(StringTable.CSM(), transaction.Tag);
            }

            if (!string.IsNullOrEmpty(transaction.Label))
            {
                sb.AppendFormat(StringTable.CSm(), transaction.Label);
            }

            return new StyledMessage(ShellLevel.Medium, sb.ToString().Trim());
        }

        /// <summary>
        /// Ok and Warning get the built header-plus-Tag text at Low. Every other listed state
        /// returns a fixed text with a Critical background and Normal priority, and the built text
        /// is ignored.
        /// </summary>
        private static StyledMessage BuildEast(Transaction2 transaction)
        {
            System.Text.StringBuilder sb = new System.Text.StringBuilder();

            sb.Append(StringTable.CSh());

            if (!string.IsNullOrEmpty(transaction.Tag))
            {
                sb.AppendFormat(StringTable.CSi(), transaction.Tag);
            }

            switch (transaction.State)
            {
                case StatusCode.Error:
                case StatusCode.Fatal:
                    {
                        return new StyledMessage(ShellLevel.Critical, Priority.Normal, StringTable.CSn());
                    }

                case StatusCode.Pending:
                case StatusCode.Unknown:
                    {
                        return new StyledMessage(ShellLevel.Critical, Priority.Normal, StringTable.CSO());
                    }

                case StatusCode.Timeout:
                    {
                        return new StyledMessage(ShellLevel.Critical, Priority.Normal, StringTable.CSo());
                    }

                case StatusCode.Retry:
                    {
                        return new StyledMessage(ShellLevel.Critical, Priority.Normal, StringTable.CSP());
                    }

                case StatusCode.Cancelled:
                    {
                        return new StyledMessage(ShellLevel.Critical, Priority.Normal, StringTable.CSp());
                    }

                case StatusCode.Skipped:
                    {
                        return new StyledMessage(ShellLevel.Critical, Priority.Normal, StringTable.CSQ());
                    }

                case StatusCode.Ok:
                case StatusCode.Warning:
                    {
                        return new StyledMessage(ShellLevel.Low, sb.ToString());
                    }
            }
            return null;
        }

        /// <summary>
        /// No header is built here. Error, Fatal, Retry, Pending and Unknown share one formatted
        /// message, and Ok and Warning are not listed, so they reach the final return null.
        /// </summary>
        private static StyledMessage BuildSouth(Transaction2 transaction)
        {
            StatusCode state = transaction.State;

            switch (state)
            {
                case StatusCode.Error:
                case StatusCode.Fatal:
                case StatusCode.Retry:
                case StatusCode.Pending:
                case StatusCode.Unknown:
                {
                    StringBuilder sb2 = new StringBuilder();

                    // Retry fills the first format slot with CSR, and the other four states fill
                    // it with ao.
                    sb2.AppendFormat(StringTable.CSq(), transaction.State == StatusCode.Retry ? StringTable.CSR() : StringTable.ao());

                    // Tag is formatted in even when it is null or empty; string.Format renders a
                    // null argument as empty text.
                    sb2.AppendFormat(StringTable.Rw(), transaction.Tag);

                    if (!string.IsNullOrEmpty(transaction.Label))
                    {
                        sb2.AppendFormat(StringTable.CSm(), transaction.Label);
                    }

                    return new StyledMessage(ShellLevel.Critical, Priority.High, sb2.ToString());
                }

                // Timeout and Cancelled get South-specific texts only when enough data is present;
                // otherwise their helpers fall back to the shared Urgent messages.
                case StatusCode.Timeout:
                    {
                        return BuildSouthTimeout(transaction);
                    }

                case StatusCode.Cancelled:
                    {
                        return BuildSouthCancelled(transaction);
                    }

                case StatusCode.Skipped:
                    {
                        return new StyledMessage(ShellLevel.Critical, Priority.High, string.Format(StringTable.CSr(), transaction.Tag));
                    }
            }
            return null;
        }

        /// <summary>
        /// Builds the detailed Critical/High timeout message only when Tag and Label are both
        /// non-empty. If either is missing, the shared BuildTimeout result is used instead.
        /// </summary>
        private static StyledMessage BuildSouthTimeout(Transaction2 transaction)
        {
            if (!string.IsNullOrEmpty(transaction.Tag) && !string.IsNullOrEmpty(transaction.Label))
            {
                StringBuilder sb = new StringBuilder();

                sb.Append(StringTable.CSS());

                sb.AppendFormat(StringTable.Rw(), transaction.Tag);

                if (!string.IsNullOrEmpty(transaction.Label))
                {
                    sb.AppendFormat(StringTable.CSm(), transaction.Label);
                }

                return new StyledMessage(ShellLevel.Critical, Priority.High, sb.ToString());
            }
            else
            {
                return BuildTimeout(transaction);
            }
        }

        /// <summary>
        /// Picks one of three fixed Urgent texts from which fields are present. Tag and Label only
        /// steer the choice and never appear in the text. Both empty gives CSs, only Tag empty
        /// gives CST, and a non-empty Tag gives CSt whatever Label holds.
        /// </summary>
        private static StyledMessage BuildTimeout(Transaction2 transaction)
        {
            if (string.IsNullOrEmpty(transaction.Tag) && string.IsNullOrEmpty(transaction.Label))
            {
                return new StyledMessage(ShellLevel.Urgent, StringTable.CSs());
            }
            else if (string.IsNullOrEmpty(transaction.Tag))
            {
                return new StyledMessage(ShellLevel.Urgent, StringTable.CST());
            }
            else
            {
                return new StyledMessage(ShellLevel.Urgent, StringTable.CSt());
            }
        }

        /// <summary>
        /// A non-empty Tag yields a Critical/High text that includes the Tag. Without one, this
        /// falls back to the generic Urgent cancellation text.
        /// </summary>
        private static StyledMessage BuildSouthCancelled(Transaction2 transaction)
        {
            if (!string.IsNullOrEmpty(transaction.Tag))
            {
                string message = string.Format(StringTable.CSU(), transaction.Tag);
                return new StyledMessage(ShellLevel.Critical, Priority.High, message);
            }
            else
            {
                return BuildCancelled(transaction);
            }
        }

        /// <summary>
        /// Ignores the transaction entirely: every call returns the same Urgent message.
        /// </summary>
        private static StyledMessage BuildCancelled(Transaction2 transaction)
        {
            return new StyledMessage(ShellLevel.Urgent, StringTable.CSu());
        }
    }
}
