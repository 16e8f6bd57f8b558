using System;
using System.Collections;
using System.Reflection;
using System.Windows.Forms;

using log4net;
using GALRIRIX.Interop.Application1C.Interfaces;

namespace GALRIRIX.Interop.Application1C.Objects {
	/// <summary>
	/// Base for the late-bound wrappers. It holds the wrapped object and its runtime type, and
	/// keeps a list of child wrappers that are disposed along with it.
	/// </summary>
	public class BaseObject :IBaseObject, IUpdate {
		#region fields
		protected string _localName = string.Empty;
		protected BaseObject m_Parent;
		protected System.Type m_Type;
		protected object m_Value;
		protected ArrayList objects = new ArrayList();
		private bool _disposed;
		protected ILog m_Log = LogManager.GetLogger("Interop.1C");
		#endregion
		//---
		#region IBaseObject Members
		public Type Type {
			get {
				return m_Type;
			}
		}

		public object Value {
			get {
				return m_Value;
			}
		}
		#endregion
		//---
		#region IDisposable Members
		public event EventHandler Disposed;
		#endregion
		//-------------------------
		#region ctor
		public BaseObject(object parent) {
			// With a null parent the object belongs to no list and is released only by its own
			// Dispose.
			if(parent == null) return;
			// The parent must be a BaseObject; any other type throws InvalidCastException.
			m_Parent = (BaseObject)parent;
			m_Parent.AddObject(this);
		}

		public BaseObject(string localName, object parent) : this(parent) {
			_localName = localName;
		}
		#endregion
		#region children
		public string LocalName {
			get {
				return _localName;
			}
		}
		#endregion
		#region IDisposable Members
		//explicit implementation of IDisposable interface
		void IDisposable.Dispose() {
			// Passing !_disposed makes a second Dispose call return at once.
			Dispose(!_disposed);
		}
		/// <summary>
		/// main Dispose implementation
		/// can be overriden in inheritors
		/// </summary>
		public virtual void Dispose() {
			Dispose(!_disposed);
		}
		/// <summary>
		/// main Dispose implementation
		/// disposes all children and parent objects references
		/// releases COMObject from the heap
		/// </summary>
		public void Dispose(bool disposing) {
			if (!disposing) {
				return;
			}
			// Children are disposed first, while this object's value is still held.
			InternalDispose();
			
			if (m_Value != null && System.Runtime.InteropServices.Marshal.IsComObject(m_Value)){
				System.Runtime.InteropServices.Marshal.ReleaseComObject(m_Value);
				GC.Collect();
				GC.SuppressFinalize(this);
			}
			
			if(m_Parent != null) {
				// Leaving the parent's list keeps the parent's InternalDispose from disposing this
				// object again.
				m_Parent.objects.Remove(this);
			}
			_disposed = true;
			OnDisposed();
		}
		#endregion
		#region disposed helpers
		/// <summary>
		/// Disposes all children of this object 
		/// </summary>
		public void InternalDispose() {
			// Iterates over a copy because each child's Dispose removes it from objects.
			foreach(object child in new System.Collections.ArrayList(objects))
				((IBaseObject)child).Dispose();
			objects.Clear();
		}

		public void DisposeObject(object obj) {
			objects.Remove(obj);
			(obj as BaseObject).Dispose();
		}
		#endregion
		//-------------------------
		#region IUpdate Members

		public object Update(object obj) {
			this.m_Value = obj;
			m_Value = obj;
			// obj must not be null. Later member calls are bound against this runtime type.
			m_Type = obj.GetType();
			return this;
		}

		#endregion
		//-------------------------
		#region protected helpers
		public object InvokeMethod(string key,params object[] args) {
			Check();
			return m_Type.InvokeMember(
				key, BindingFlags.InvokeMethod
				, null, m_Value, args);
		}
		public object GetProperty(string key) {
			Check();
			return m_Type.InvokeMember(
				key, BindingFlags.GetProperty
				, null, m_Value, new object[]{});
		}
		protected void SetProperty(string key,object value) {
			Check();
			m_Type.InvokeMember(
				key,BindingFlags.SetProperty,
				null,m_Value,new object[]{value});
		}
		/// <summary>
		/// creates an instance of system COM type member of this object
		/// with m_Value as a parent
		/// </summary>
		protected void CreateInstance() {
			try {
				m_Value = Activator.CreateInstance(m_Type);
			}
			catch {
				throw new System.ApplicationException(
					"Не удалось создать объект 1C.Предприятие.\r\n" +
					"Проверьте что программа 1С.Предприятие корректно установлена на данной машине.");
			}
		}
		/// <summary>
		/// Checks if the m_Value is valid
		/// i.e. neither type nor value members are empty
		/// </summary>
		private void Check() {
			// Update or CreateInstance must have set both the type and the value before any member
			// call.
			if (m_Type == null || m_Value == null){
				m_Log.Error("NullReferenceException", new System.NullReferenceException("NullReferenceException"));
				throw new System.NullReferenceException("NullReferenceException");
			}
		}
		#endregion
		//-------------------------
		/// <summary>
		/// adds new child to this instance
		/// so children could be released
		/// from memory when this object is disposed
		/// </summary>
		/// <param name="obj"></param>
		public void AddObject(object obj) {
			// A child already in the list is not added twice.
			if(!objects.Contains(obj))
				objects.Add(obj);
		}
		protected virtual void OnDisposed() {
			m_Log.Debug("1C App Disposed " + this.GetType().FullName);
			if(Disposed != null)
				Disposed(this, System.EventArgs.Empty);
		}
		//-------------------------
		// serching objects
		public object GetChild(string childLocalName) {
			// Returns the first child with that local name, or null when none matches.
			foreach(object obj in objects)
				if(typeof(BaseObject).IsAssignableFrom(obj.GetType()) &&
					((BaseObject)obj).LocalName == childLocalName)
					return obj;
			return null;
		}
		//-------------------------

		~BaseObject() {
			Dispose(!_disposed);
		}
	}
}
