/*
 * Reports a stage that never advances: 0 percent, a fixed remaining time of 600000000, and any log
 * line ignored.
 */
using App.CreditorDemands;
using System.Collections.Concurrent;

namespace DataTransferSync
{
    class NoopTask : ICounter
    {
        public int Count() { return 0; }
        public long LongCount() { return _totalMilliseconds; }
        public void Increment(string step) { }        
        private const long _totalMilliseconds = 600000000L; 
    }
}
