/*
 * Supplies the current local time as an ITimestamped source via DateTime.Now.
 */
using AmaCore;
using System;

namespace App.Schema
{
    [System.Runtime.InteropServices.ComVisible(true)]
    public class TimestampSource : ITimestamped
    {
        public DateTime GetTimestamp()
        {
            return DateTime.Now;
        }
    }
}
