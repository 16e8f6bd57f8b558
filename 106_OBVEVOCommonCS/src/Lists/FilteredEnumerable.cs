/*
 * Non-generic adapters that wrap another sequence without copying it. FilteredEnumerable skips
 * items an IObjectFilter rejects, PagedEnumerable skips a starting count of items and stops after
 * a maximum, and WrappedEnumerable and WrappedList pass each item through an IWrapper.
 * ListOverEnumerable and WrappedList expose IList over such sources; their mutators do nothing,
 * and indexing, IndexOf and Count either re-enumerate or delegate to the source. Each enumerator
 * drives the source enumerator it was given.
 */
using System;
using System.Collections;
using System.Collections.Generic;

namespace OBVEVO.Common.CS.Lists
{
    public class FilteredEnumerator : System.Collections.IEnumerator
    {
		internal System.Collections.IEnumerator _e;
		internal IObjectFilter _filter;

        public FilteredEnumerator(System.Collections.IEnumerator e, IObjectFilter filter)
		{
            _e = e;
            _filter = filter;
		}

        public object Current 
        {
			get { 
				return _e.Current;
			}
		}

		public bool MoveNext()
		{
			// Advances once, then FindNext moves on until the filter accepts. For 1, 2, 3 with an
			// odd-only filter: the first call stops at 1, the second skips 2 and stops at 3, and
			// the third returns false.
			return _e.MoveNext() && FindNext();
		}

		public void Reset()
		{
			// After Reset the enumerator already sits on the first accepted item, so the next
			// MoveNext moves past it.
			_e.Reset();
			if(_e.MoveNext())
				FindNext();
		}

        internal bool FindNext()
		{
            // A null item ends the sequence, even when items follow it.
            object o = Current;
            if (o != null)
                do
                {
                    if (_filter.IsOkFor(o))
                        return true;
                    if (!_e.MoveNext())
                        break;
                    o = _e.Current;
                } while (o != null);
			return false;
		}

    }

    public class FilteredEnumerable : System.Collections.IEnumerable
    {
		internal System.Collections.IEnumerable _e;
		internal IObjectFilter _filter;

        public FilteredEnumerable(System.Collections.IEnumerable e, IObjectFilter filter)
        {
            _e = e;
            _filter = filter;
        }

		public System.Collections.IEnumerator GetEnumerator()
        {
            return new FilteredEnumerator(_e.GetEnumerator(), _filter);
        }
    }

    public class TypeFilter : IObjectFilter
	{
		internal System.Type _type;

		public TypeFilter(System.Type type)
		{
			_type = type;
		}

		public bool IsOkFor(object cur)
		{
			// IsAssignableFrom accepts the type itself, subclasses and implementers of an
			// interface type. A null item throws at GetType.
			System.Type t = cur.GetType();
            return 
                t.IsSubclassOf(_type) || 
                t.IsInstanceOfType(_type) || 
                _type.IsAssignableFrom(t) || 
                _type==t;
		}
	}

    public class ListOverEnumerable : System.Collections.IList
    {
        internal System.Collections.IEnumerable _e;

        public ListOverEnumerable(System.Collections.IEnumerable e)
        {
            _e = e;
        }

        public bool IsFixedSize { get { return false; } }
        public bool IsReadOnly { get { return true; } }

        public System.Collections.IEnumerator GetEnumerator()
        {
            return _e.GetEnumerator();
        }

        public object this [int index] { get 
        {
            // Each read re-enumerates from the start, so access costs time linear in the index. An
            // index past the end throws ArgumentOutOfRangeException, and the setter ignores its
            // value.
            int i = 0;
            foreach (object p in this)
                if (i++ == index)
                    return p;
            throw new ArgumentOutOfRangeException();
        } set { } }

        public int IndexOf(object v) { 
            int i = 0;
            foreach (object p in this)
            {
                // Compares by reference, not by Equals.
                if (p == v)
                    return i;
                i++;
            }
            return -1;
        }

        public bool Contains(object v) { return IndexOf(v)!=-1; }

        public int Add(object v) { return -1; }

        public void Clear() { }

        public void Insert(int index, object value) { }

        public void Remove(object v) { }

        public void RemoveAt(int index) { }

        /// <summary>
        /// Enumerates the whole source on every read.
        /// </summary>
        public int Count { get { int i = 0; foreach (object p in this) i++; return i; } }

        public bool IsSynchronized { get { return false; } }
        public object SyncRoot { get { return this; } }

		public void CopyTo(System.Array array,int index)
		{
            int i = index;
            foreach (object p in this)
                array.SetValue(p, i++);
        }
    }

    public class PagedEnumerator : System.Collections.IEnumerator
    {
        protected System.Collections.IEnumerator _e;
        protected int _pos;
        protected int _max;
        protected int _i;

        public PagedEnumerator(System.Collections.IEnumerator e, int pos, int max)
        {
            _e = e;
            _pos = pos;
            _max = max;
            // The skip runs here, when GetEnumerator is called. With pos 20 and max 10, items 21
            // to 30 are yielded.
            ResetPosition();
        }

        public object Current { get { return _e.Current; } }

        public void Reset()
        {
            _e.Reset();
            ResetPosition();
        }

        private void ResetPosition()
        {
            for (int i = 0; i < _pos; i++)
                if (!_e.MoveNext())
                    break;
            _i = 0;
        }

        public bool MoveNext()
        {
            // pos -1 yields nothing, since ResetPosition's loop does not run for it. max -1 means
            // no limit.
            if (_pos == -1)
                return false;
            if (_max != -1 && _i >= _max)
                return false;
            _i++;
            return _e.MoveNext();
        }
    }

    public class PagedEnumerable : System.Collections.IEnumerable
    {
        protected System.Collections.IEnumerable _e;
        protected int _pos;
        protected int _max;

        public PagedEnumerable(System.Collections.IEnumerable e, int pos, int max)
        {
            _e = e;
            _pos = pos;
            _max = max;
        }

        public System.Collections.IEnumerator GetEnumerator()
        {
            return new PagedEnumerator(_e.GetEnumerator(), _pos, _max);
        }

        public int Count // Неэффективная, но существующая!
        {
            get
            {
                // Counts the non-null items of the whole source, ignoring this instance's _pos and
                // _max: pos 20 and max 10 over 100 non-null items gives 100.
                PagedEnumerable vall = new PagedEnumerable(_e, 0, -1);
                int n = 0;
                foreach (System.Object o in vall)
                    if (o != null)
                        n++;
                return n;
            }
        }
    }


    public class WrappedEnumerator : System.Collections.IEnumerator
    {
        protected System.Collections.IEnumerator _e;
        protected IWrapper _wrapper;
        /// <summary>
        /// Holds the wrapper's result from the last MoveNext; Reset does not clear it.
        /// </summary>
        protected System.Object WrappedCurrent;

        /// <summary>
        /// Returning itself lets foreach run over the enumerator directly, sharing its position.
        /// </summary>
        public System.Collections.IEnumerator GetEnumerator()
        {
            return this;
        }

        public WrappedEnumerator(System.Collections.IEnumerator e, IWrapper w)
        {
            _e = e;
            _wrapper = w;
        }

        public object Current { get { return WrappedCurrent; } }

        public void Reset()
        {
            _e.Reset();
        }

        public bool MoveNext()
        {
            if (!_e.MoveNext())
                return false;
            // Wrap runs once per step, and Current returns the cached result, so repeated reads do
            // not wrap again.
            WrappedCurrent = _wrapper.Wrap(_e.Current);
            return true;
        }
    }

    public class WrappedEnumerable : System.Collections.IEnumerable
    {
        protected System.Collections.IEnumerable _e;
        protected IWrapper _wrapper;

        public System.Collections.IEnumerator GetEnumerator()
        {
            return new WrappedEnumerator(_e.GetEnumerator(), _wrapper);
        }

        public WrappedEnumerable(System.Collections.IEnumerable e, IWrapper w)
        {
            _e = e;
            _wrapper = w;
        }

        static public System.Collections.IEnumerable SafeCreate(System.Collections.IEnumerable e, IWrapper w)
        {
            // A null wrapper returns the source unchanged.
            if (w != null)
            {
                return new WrappedEnumerable(e, w);
            }
            else
            {
                return e;
            }
        }
    }

    public class WrappedList : System.Collections.IList
    {
        protected IWrapper _w;
        protected System.Collections.IList _l;

        public WrappedList(System.Collections.IList l, IWrapper w)
        {
            _l = l;
            _w = w;
        }

        public bool IsFixedSize {
            get { return _l.IsFixedSize; }
        }
        public bool IsReadOnly
        {
            get { return _l.IsReadOnly; }
        }

        public System.Collections.IEnumerator GetEnumerator()
        {
            return new WrappedEnumerator(_l.GetEnumerator(),_w);
        }

        public object this [int index] { get 
        {
            // Wraps again on every read; the setter ignores its value.
            return _w.Wrap(_l[index]);
        } set { } 
        }

        /// <summary>
        /// Items from this list are already wrapped and are compared with the value as they are,
        /// by Equals.
        /// </summary>
        public int IndexOf(object v)
        { 
            int i = 0;
            foreach (object p in this)
            {
                if (object.Equals(p, v))
                    return i;
                i++;
            }
            return -1;
        }

        public bool Contains(object v) { return IndexOf(v)!=-1; }

        public int Add(object v) { return -1; }

        public void Clear() { }

        public void Insert(int index, object value) { }

        public void Remove(object v) { }

        public void RemoveAt(int index) { }

        public int Count 
        { 
            get 
            {
                // Taken from the underlying list without enumerating it.
                return _l.Count;
            } 
        }

        public bool IsSynchronized { get { return _l.IsSynchronized; } }
        public object SyncRoot { get { return _l.SyncRoot; } }

        public void CopyTo(System.Array array, int index)
        {
            int i = index;
            // Reads the underlying list and wraps each item, the same way enumeration does.
            foreach (object p in _l)
                array.SetValue(_w.Wrap(p), i++);
        }
    }
}
