/*
 * Implements IClock by returning the machine's current local time, unadjusted.
 */
using System;

namespace App.Views3 {
    public class SystemTimeSource : App.CreditorDemands.IClock {
        public DateTime Now()
        {
            return System.DateTime.Now;
        }

    } 

}
