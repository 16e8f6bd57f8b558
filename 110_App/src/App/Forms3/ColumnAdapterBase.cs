/*
 * Wraps another IControlHost, keeping its own caption but delegating every other member to the
 * inner host. ReadValue and WriteValue first pass the item through the abstract GetRawValue, so
 * subclasses decide which object the inner host reads and writes.
 */
using App.Access;

namespace App.Forms3
{
	public abstract class ColumnAdapterBase : IControlHost
	{
		private string caption;
		private IControlHost inner;

		public static IControlHost DefaultHost;

		public ColumnAdapterBase(string caption, IControlHost inner)
		{
			this.caption = caption;
			this.inner = inner;
		}

		/// <summary>
		/// Subclasses return the object the inner host should act on for the given item.
		/// </summary>
		public abstract object GetRawValue(object item);

		public System.Windows.Forms.Control GetHostControl()
		{
			return inner.GetHostControl();
		}

		public string ReadValue(object item)
		{
			return inner.ReadValue(GetRawValue(item));
		}

		public void WriteValue(object item, string value)
		{
			inner.WriteValue(GetRawValue(item), value);
		}

		#region PropertyGridRow Members

		public string GetCaption()
		{
			return caption;
		}

		public string GetTooltip()
		{
			return inner.GetTooltip();
		}

		public string GetPropertyName()
		{
			return inner.GetPropertyName();
		}

		public bool AllowsEditing()
		{
			return inner.AllowsEditing();
		}

		public bool IsRequired()
		{
			return inner.IsRequired();
		}

		#endregion
	}
}
