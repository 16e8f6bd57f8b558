/*
 * Walks an enumerable of rows, resolves each into a node and a name through the subclass's
 * Resolve, runs each resolved node and reports one message per row through the base class's
 * reporting methods. Execute sends a start message, then counts resolved and processed rows, and
 * sends a finish message with both counts unless a row's report result tells it to stop. Process
 * turns one node's run into a progress, list or header message. A RecoveryException from a node is
 * reported first, then the node is reset and the exception is handed to Context.Source.
 */
using System.Collections;
using App.Core2;
using App.Formats2;
using App.Import2;
using App.Processing;
using PersonalPropertyReports;

namespace App.Commit
{
    public abstract class CollectionProcessor : ProcessorBase
    {
        /// <summary>
        /// A null return makes Execute skip the row; otherwise the out values give the node to run
        /// and the name used in its messages.
        /// </summary>
        protected abstract ITypeProvider Resolve(ITypeProvider p0, out INode p1, out string p2);

        public CollectionProcessor(IAccessorSource context, System.Collections.IEnumerable items, int index) : base(context)
        {
            rows = items;
            startIndex = index;
        }

        protected int startIndex;
        protected System.Collections.IEnumerable rows;

        protected bool Process(string name, INode node, int index, ref int processed)
        {
            try
            {
                node.Run();
                // Counted before the children are checked, so rows later reported as errors still
                // count as processed.
                processed++;

                System.Collections.IEnumerable enumerable = node.GetChildren();
                if (enumerable == null)
                {
                    // No children after the run means success, reported as progress with the row
                    // message.
                    return ReportProgress(startIndex, index, CreateRowMessage(name, index));
                }

                // Any non-null children enumerable, even an empty one, is reported as an error
                // that lists its entries.
                return ReportError(startIndex, index, CreateListMessage(name, index, enumerable));
            }
            catch (RecoveryException ee)
            {
                bool result = ReportError(startIndex, index, CreateHeaderMessage(name, index));
                // The node is reset only after the error report, and before the exception goes to
                // Context.Source.
                node.Reset();
                Context.Source(ee);
                return result;
            }
        }

        public override void Execute()
        {
            ReportStart(startIndex, CreateNumberMessage(startIndex));
            int resolved = 0;
            int processed = 0;
            int index = 0;
            foreach (ITypeProvider row in rows)
            {
                INode node = null;
                string name = null;
                if (Resolve(row, out node, out name) != null)
                {
                    resolved++;
                    // A true result stops the walk at once, so the finish message with the counts
                    // is never sent for that run.
                    if (Process(name, node, index, ref processed))
                    {
                        return;
                    }
                }

                // The index advances for every row, resolved or not, so messages keep each row's
                // position in the source sequence.
                index++;
            }

            ReportFinish(startIndex, startIndex, CreatePairMessage(resolved, processed));
        }

        protected override INamedValue CreateNumberMessage(long id)
        {
            return new IndexMessage(id);
        }

        private INamedValue CreateRowMessage(string name, int index)
        {
            return new IndexedMessage(name, index);
        }

        private INamedValue CreateListMessage(string name, int index, System.Collections.IEnumerable items)
        {
            return new ListMessage(name, index, items);
        }

        private INamedValue CreateHeaderMessage(string name, int index)
        {
            return new HeaderMessage(name, index);
        }
    }
}
