/*
 * Describes one grid row by a title, a tooltip header and a member name, and reads and writes that
 * member on any object through reflection. Its default host control is a plain TextBox.
 */
using System;
using System.Windows.Forms;
using System.Reflection;

using App.Access;

namespace App.Forms3
{
	public class PropertyColumn : IControlHost
	{
		public PropertyColumn(string title, string header, string propertyName)
		{
			Title = title;
			Header = header;
			PropertyName = propertyName;
		}

		#region PropertyGridRowTextBox Members

		public string GetCaption()
		{
			return Title;
		}

		public string GetTooltip()
		{
			return Header;
		}

		public string GetPropertyName()
		{
			return PropertyName;
		}

		public string ReadValue(object item)
		{
			// A public property of that name is used first, otherwise a public field. If neither
			// exists, the null FieldInfo makes the call throw, and a non-string value fails the
			// cast.
			Type type = item.GetType();
			PropertyInfo prop = type.GetProperty(PropertyName);
			if (prop != null)
			{
				return (string)prop.GetValue(item, null);
			}
			else
			{
				FieldInfo field = type.GetField(PropertyName);
				return (string)field.GetValue(item);
			}
		}

		public void WriteValue(object item, string value)
		{
			Type type = item.GetType();
			PropertyInfo property = type.GetProperty(PropertyName);
			if (property != null)
			{
				property.SetValue(item, value, null);
			}
			else
			{
				FieldInfo field = type.GetField(PropertyName);
				field.SetValue(item, value);
			}
		}

		public virtual System.Windows.Forms.Control GetHostControl()
		{
			return new TextBox();
		}

		public virtual bool AllowsEditing()
		{
			return true;
		}

		public bool IsRequired()
		{
			return RequiredFlag;
		}

		/// <summary>
		/// False by default; RequiredPropertyColumn sets it to true.
		/// </summary>
		public bool RequiredFlag;

		#endregion

		public string Title;
		public string Header;
		public string PropertyName;

	}
}
