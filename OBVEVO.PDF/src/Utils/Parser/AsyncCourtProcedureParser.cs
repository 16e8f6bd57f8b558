using System;
using System.Collections.Concurrent;
using System.Threading;
using System.Threading.Tasks;
using OBVEVO.Domain.Procedures;

namespace OBVEVO.PDF.Utils.Parser
{
    /// <summary>
    /// Runs CourtProcedureParser.ParseCourtDocument in the background, so the form can poll IsCompleted and
    /// let the user cancel. Each parse is known by the id BeginParse returns.
    /// </summary>
    public class AsyncCourtProcedureParser
    {
        private class Parse
        {
            public Task<CourtProcedureInfo> Task;
            public CancellationTokenSource Cancellation = new CancellationTokenSource();
        }

        private readonly ConcurrentDictionary<Guid, Parse> parses = new ConcurrentDictionary<Guid, Parse>();

        public Guid BeginParse(CourtProcedureParser parser, string debtorInn)
        {
            Guid id = Guid.NewGuid();
            Parse parse = new Parse();
            parse.Task = Task.Run(() => parser.ParseCourtDocument(debtorInn));
            parses[id] = parse;
            return id;
        }

        /// <summary>
        /// True once the parse has finished, failed or been cancelled; true too for an unknown id.
        /// </summary>
        public bool IsCompleted(Guid id)
        {
            Parse parse;
            return !parses.TryGetValue(id, out parse) || parse.Task.IsCompleted || parse.Cancellation.IsCancellationRequested;
        }

        /// <summary>
        /// The parsed decision; Nothing when the parse was cancelled or the id is unknown. A parse that failed
        /// throws its exception here. The id is forgotten afterwards.
        /// </summary>
        public CourtProcedureInfo GetResult(Guid id)
        {
            Parse parse;
            if (!parses.TryRemove(id, out parse) || parse.Cancellation.IsCancellationRequested)
                return null;
            try
            {
                return parse.Task.Result;
            }
            catch (AggregateException ex)
            {
                throw ex.InnerException;
            }
        }

        /// <summary>
        /// Cancels a running parse: IsCompleted turns true and GetResult gives Nothing. False when the id is
        /// unknown or the parse has already finished.
        /// </summary>
        public bool Cancel(Guid id)
        {
            Parse parse;
            if (!parses.TryGetValue(id, out parse) || parse.Task.IsCompleted)
                return false;
            parse.Cancellation.Cancel();
            return true;
        }
    }
}
