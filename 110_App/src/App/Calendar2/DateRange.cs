/*
 * Optional start and end dates; either may be null, order unchecked.
 */
using System;

namespace App.Calendar2
{
    public class DateRange
    {
        public DateRange()
        {
        }

        public DateTime? StartDate;

        public DateTime? EndDate;
    }
}
