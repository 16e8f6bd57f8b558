/*
 * Wraps a late-bound COM object. Update stores the object and its runtime type, and InvokeMethod,
 * GetProperty and SetProperty then call members by name through Type.InvokeMember. Wrappers form a
 * tree: a constructor given a parent registers the new node in the parent's objects list.
 * Disposing a node disposes its children first, then releases its COM object, removes itself from
 * its parent and raises Disposed.
 */
using System;
using System.Collections;
using System.Reflection;
using System.Runtime.InteropServices;

namespace GALRIRIX.Interop.Application1C.Objects
{
	
	public class BaseObject : Interfaces.IBaseObject, IDisposable, Interfaces.IUpdate
	{
		#region Members
		protected string _localName = string.Empty;
		/// <summary>
		/// Child wrappers registered through AddObject; they are disposed together with this node.
		/// </summary>
		protected ArrayList objects = new ArrayList();
		protected BaseObject m_Parent = null;	
		protected Type m_Type = null;
		protected object m_Value = null;
		private bool _disposed;
		#endregion Members

		#region Constructor
		public BaseObject(object parent)
		{
			// A null parent makes a root. Any other parent must be a BaseObject, or the cast
			// throws InvalidCastException.
			if (parent == null) return;
			m_Parent = (BaseObject)parent;
			m_Parent.AddObject(this);
		}

		public BaseObject(string localName, object parent) : this(parent)
		{
			_localName = localName; 
		}
		#endregion Constructor

		#region Properties
		public string LocalName
		{
			get 
			{
				return _localName; 
			}
		}
		#endregion Properties

		#region Distructors
		void System.IDisposable.Dispose()
		{
			// Passing !_disposed means a second Dispose call gets false and returns at once.
			Dispose(!_disposed);
		}

		public virtual void Dispose()
		{
			Dispose(!_disposed);
		}

		public void Dispose(bool disposing)
		{
			if (!disposing) return;
			InternalDispose();
			// Only COM objects are released; a plain .NET value is simply dropped.
			if (m_Value != null && Marshal.IsComObject(m_Value)) 
			{
				Marshal.ReleaseComObject(m_Value);
				GC.Collect();
				GC.SuppressFinalize(this);
			}
			// Detaching from the parent stops the parent's later InternalDispose from disposing
			// this node again.
			if (m_Parent != null) m_Parent.objects.Remove(this);
			_disposed = true;
			OnDisposed();
		}

		public void InternalDispose()
		{
			// The list is copied because each child's Dispose removes itself from objects, which
			// would change the list while it is being enumerated.
			ArrayList list = new ArrayList(objects);
			foreach (Interfaces.IBaseObject obj in list) obj.Dispose();
			objects.Clear();
		}

		public void DisposeObject(object obj)
		{
			objects.Remove(obj);
			(obj as BaseObject).Dispose();
		}

		public event System.EventHandler Disposed;
		#endregion Distructors

		#region Support methods
		/// <summary>
		/// obj must be non-null, since its runtime type is read. Returning this lets callers write
		/// new X(this).Update(value) and then cast the result.
		/// </summary>
		public object Update (object obj)
		{
			m_Value = obj;
			m_Value = obj;
			m_Type = obj.GetType();
			return this;
		}

		public object InvokeMethod (string key, params object [] args)
		{
			Check();
			return m_Type.InvokeMember(key, BindingFlags.InvokeMethod, null, m_Value, args);
		}

		public object GetProperty (string key)
		{
			Check();
			return m_Type.InvokeMember(key, BindingFlags.GetProperty, null, m_Value, new object[0]);
		} 

		protected void SetProperty (string key, object value)
		{
			Check();
			m_Type.InvokeMember(key, BindingFlags.SetProperty, null, m_Value, new object[] { value });
		}
		#endregion Support methods

		#region Other

		/// <summary>
		/// m_Type must already be set. Any failure becomes an ApplicationException with a fixed
		/// message, and the original exception is not kept.
		/// </summary>
		protected void CreateInstance()
		{
			try
			{
				m_Value = Activator.CreateInstance(m_Type);
			}
			catch
			{
				throw new ApplicationException("Не удалось создать объект 1C.Предприятие.\r\nПроверьте что программа 1С.Предприятие корректно установлена на данной машине.");
			}
		}

		/// <summary>
		/// Guards every late-bound call: the call throws until Update or CreateInstance has
		/// supplied both the type and the value.
		/// </summary>
		private void Check ()
		{
			if (m_Type == null || m_Value == null)
			{
				m_Log.Error("NullReferenceException", new NullReferenceException("NullReferenceException") );
				throw new NullReferenceException("NullReferenceException");
			}
		}

		public System.Type Type
		{
			get
			{
				return m_Type;
			}
		}

		public object Value
		{
			get
			{
				return m_Value;
			}
		}

		public void AddObject(object obj)
		{
			if (!objects.Contains(obj)) objects.Add(obj);
		}

		protected virtual void OnDisposed()
		{ 
			m_Log.Debug("1C App Disposed " + GetType().FullName);

			if (Disposed != null)
				Disposed(this, System.EventArgs.Empty);
		}

		/// <summary>
		/// Returns the first child whose LocalName matches, or null if there is none. Children that
		/// are not BaseObjects are skipped.
		/// </summary>
		public object GetChild(string childLocalName)
		{
			foreach (object obj in objects)
			{
				if (typeof(BaseObject).IsAssignableFrom(obj.GetType()) && 
					((BaseObject)obj).LocalName == childLocalName) return obj;
			}
			return null;
		}
		#endregion Other

		~BaseObject()
		{
			Dispose(!this._disposed);
		}

		/// <summary>
		/// Used by Check and OnDisposed to log errors and disposal.
		/// </summary>
		protected log4net.ILog m_Log = log4net.LogManager.GetLogger("Interop.1C");
	}
}
