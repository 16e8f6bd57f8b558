/*
 * Catalog reference for 8.x hosts that reads items through a selection object. The selection is
 * created on first need from the catalog's Select method and kept as a named child.
 */
using System;
using GALRIRIX.Interop.Application1C.Interfaces;
namespace GALRIRIX.Interop.Application1C.Objects
{
	/// <summary>
	/// Ссылка на объект в 1С.Предприятии. Для 1С.Предприятие 8.0
	/// </summary>
	public class Reference80 : Reference
	{
		public Reference80(string localName, object parent) : base(parent)
		{
			_localName = localName;
		}
		/// <summary>
		/// CreateSelect never returns null, so this returns true unless a host call throws.
		/// </summary>
		public override bool SelectItems(bool Flag)
		{
			return CreateSelect() != null;
		}

		public override bool GetItem(bool Flag)
		{
			return System.Convert.ToBoolean(CreateSelect().InvokeMethod("Next"));
		}

		public override object GetAttrib(string NameAttrib)
		{
			return CreateSelect().GetProperty(NameAttrib);
		}

		public virtual BaseObject CreateSelect()
		{
			// The child name joins the catalog name with Выборка, so each catalog gets its own
			// cached selection.
			string selectName = string.Format("{0}.Выборка", _localName);
			BaseObject select = GetChild(selectName) as BaseObject;
			if(select==null)
			{
				select = new BaseObject(selectName, this);
				select.Update(InvokeMethod("Select"));
			}
			return select;
		}
	}
}
