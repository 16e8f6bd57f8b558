using System.Threading;
using OBVEVO.Common.CS.Sys;
using Xunit;

namespace OBVEVO.Common.CS.Tests
{
    public class ThreadProcTests
    {
        /// <summary>A job whose worker ends at once, as a short import pass does.</summary>
        private class ShortJob : ThreadProc
        {
            public void Run()
            {
                CurrentThread = new Thread(() => ProcArgs.State = State.EndProcess);
                Start();
                CurrentThread.Join();
            }
        }

        /// <summary>The progress dialogs close on the worker's end state; Start must not write over it.</summary>
        [Fact]
        public void AJobThatEndsAtOnceStaysEnded()
        {
            var job = new ShortJob();
            for (int i = 0; i < 500; i++)
            {
                job.Run();
                Assert.Equal(State.EndProcess, job.ProcArgs.State);
            }
        }
    }
}
