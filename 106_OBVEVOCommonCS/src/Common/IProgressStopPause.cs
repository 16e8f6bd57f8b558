/*
 * Progress event arguments that carry an item count, the current item and an optional message
 * builder; Percent and MessageText derive display values from them, and the empty subclasses only
 * tell start, finish, error, warning and info events apart by their type.
 */
namespace OBVEVO.Common.CS.Common
{
    public class ProgressEventArgs : ProgressStopPauseEventArgs
    {
        public long m_CountItems = 0;
        public long m_CurrentItem = 0;
        public IMessageBuilder m_MessageBuilder = null;

        public ProgressEventArgs()
        {
        }

        public int Percent
        {
            get
            {
                // A zero count returns 0 rather than dividing by zero. The product is taken in
                // long before the cast, so 37 of 200 gives 3700 / 200 = 18, truncated.
                if (m_CountItems != 0)
                    return (int)((m_CurrentItem*100) / m_CountItems);
                return 0;
            }
        }

        public string MessageText
        {
            get
            {
                // With no builder the text is an empty string, never null.
                if (m_MessageBuilder != null)
                    return m_MessageBuilder.MessageText;
                return "";
            }
        }
    }

    public class StartProgressEventArgs : ProgressEventArgs
    {
        public StartProgressEventArgs()
        {
        }
    }

    public class FinishProgressEventArgs : ProgressEventArgs
    {
        public FinishProgressEventArgs()
        {
        }
    }

    public class ErrorProgressEventArgs : ProgressEventArgs
    {
        public ErrorProgressEventArgs()
        {
        }
    }

    public class WarningProgressEventArgs : ProgressEventArgs
    {
        public WarningProgressEventArgs()
        {
        }
    }

    public class InfoProgressEventArgs : ProgressEventArgs
    {
        public InfoProgressEventArgs()
        {
        }
    }
}
