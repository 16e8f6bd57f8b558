// Stand-in for Xceed.Utils (Xceed's shared utility assembly, commercial): the list base class the
// grid's collections derive from.
using System;
using System.Collections;
using System.Collections.Generic;

namespace Xceed.Utils.Collections
{
    /// <summary>Read-only view over an inner list; the grid's collections derive from it.</summary>
    public abstract class ListBase : IList
    {
        protected readonly ArrayList InnerList = new ArrayList();

        public int Count => InnerList.Count;

        public IEnumerator GetEnumerator() => InnerList.GetEnumerator();

        public bool Contains(object value) => InnerList.Contains(value);

        public int IndexOf(object value) => InnerList.IndexOf(value);

        public void CopyTo(Array array, int index) => InnerList.CopyTo(array, index);

        object IList.this[int index]
        {
            get => InnerList[index];
            set => throw new NotSupportedException();
        }

        bool IList.IsReadOnly => true;
        bool IList.IsFixedSize => false;
        bool ICollection.IsSynchronized => false;
        object ICollection.SyncRoot => InnerList.SyncRoot;
        int IList.Add(object value) => throw new NotSupportedException();
        void IList.Clear() => throw new NotSupportedException();
        void IList.Insert(int index, object value) => throw new NotSupportedException();
        void IList.Remove(object value) => throw new NotSupportedException();
        void IList.RemoveAt(int index) => throw new NotSupportedException();
    }
}
