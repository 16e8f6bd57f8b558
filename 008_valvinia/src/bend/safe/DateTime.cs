/*
 * Returns the current time from the static Provider when one is set, and from the system clock
 * otherwise.
 */
using System;

namespace valvinia.bend.safe
{
    public static class DateTime
    {
        public static ITimeProvider Provider;

        public static System.DateTime Now
        {
            get 
            {
                if (null == Provider)
                {
                    return System.DateTime.Now;    // A default provider
                }
                return Provider.Now();
            }
        }
    }
}
