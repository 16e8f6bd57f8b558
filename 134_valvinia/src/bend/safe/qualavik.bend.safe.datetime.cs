/*
 * Returns the current time from the settable Provider when one is assigned, and otherwise from the
 * system clock.
 */
namespace valvinia.bend.safe
{
    public static class DateTime
    {
        public static ITimeProvider Provider;

        public static System.DateTime Now
        {
            get
            {
                if (null != Provider)
                    return Provider.Now();
                else
                    return System.DateTime.Now;
            }
        }
    }
}
