/*
 * Pushes changes synchronously rather than polling: setting a value stores it and bumps the
 * version, then enumerates the event sink on the caller's thread. Each item it yields goes, with
 * the new version, to the subscriber. Both a sink and a subscriber must be set before any value is
 * set.
 */
using System;
using App.Adapters;
using App.Commit;
using App.Quarters;
using App.Search;

namespace App.Items
{
    public class ValueBroadcaster : VersionedValue, IOfficeEventSource, ValueSpec, IRankedEntity, IValueStore, IChangeNotifier
    {
        private Action<int, object> subscriber;
        private IRowEnumerator eventSink;

        public new Action<int, object> Value()
        {
            return subscriber;
        }

        public void Subscribe(Action<int, object> handler)
        {
            subscriber = handler;
        }

        public IRowEnumerator GetEventSink()
        {
            return eventSink;
        }

        public void SetEventSink(IRowEnumerator sink)
        {
            eventSink = sink;
        }

        public override void Value(object value)
        {
            base.Value(value);

            foreach (var item in GetEventSink().Enumerate(value))
            {
                Value()(GetRank(), item);
            }
        }
    }
}
