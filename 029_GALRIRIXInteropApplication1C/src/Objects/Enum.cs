/*
 * Wraps an enumeration object and forwards each member to InvokeMethod under its English name.
 * Count, Number and Selected unbox a double, so a value of any other type throws
 * InvalidCastException.
 */
using GALRIRIX.Interop.Application1C.Interfaces;

namespace GALRIRIX.Interop.Application1C.Objects
{
	public class Enum:BaseObject,IEnum
	{
		public Enum(object parent):base(parent){}
		#region IEnum Members
		public object GetAttrib(string name)
		{
			return InvokeMethod("GetAttrib",name);
		}
		public double Count()
		{
			return (double)InvokeMethod("Count");
		}
		/// <summary>
		/// Virtual so Enum80 can read items through a different method name.
		/// </summary>
		public virtual object ValueByIndex(int index)
		{
			return InvokeMethod("ValueByIndex",index);
		}
		public string Kind()
		{
			return (string) InvokeMethod("Kind");
		}
		public string KindPresent()
		{
			return (string) InvokeMethod("KindPresent");
		}
		public double Number()
		{
			return (double) InvokeMethod("Number");
		}
		public string Identifier()
		{
			return (string) InvokeMethod("Identifier");
		}
		public double Selected()
		{
			return (double) InvokeMethod("Selected");
		}
		#endregion

	}
}
