/*
 * Wrapper for one subconto kind; each method calls the host method of the same name.
 */
using System;
using GALRIRIX.Interop.Application1C.Interfaces;
namespace GALRIRIX.Interop.Application1C.Objects
{
	/// <summary>
	/// Summary description for SubcontoKind.
	/// </summary>
	internal class SubcontoKind : BaseObject, GALRIRIX.Interop.Application1C.Interfaces.ISubcontoKind
	{
		public SubcontoKind(object parent):base(parent)
		{}

		public bool Selected()
		{
			// The result goes through TypesUtils.DoubleToBool rather than a cast.
			return TypesUtils.DoubleToBool(InvokeMethod("Selected"));
		}

		public int Number()
		{
			// The result is unboxed directly as int, so a boxed value of any other type throws
			// InvalidCastException.
			return (int)InvokeMethod("Number");
		}

		public String SubcontoType()
		{
			return (String)InvokeMethod("SubcontoType");
		}

		public string Identifier()
		{
			return (string)InvokeMethod("Identifier");
		}
	}
}
