using GALRIRIX.Interop.Application1C.Interfaces;

namespace GALRIRIX.Interop.Application1C.Objects
{
	/// <summary>
	/// Wraps one subconto value returned by the platform.
	/// </summary>
	internal class Subconto: BaseObject, ISubconto
	{
		public Subconto(object parent): base(parent)
		{
		}
		/// <summary>
		/// Description property
		/// </summary>
		public string Description
		{
			get{ return (string)GetProperty("Description");}
		}

		/// <summary>
		/// Code property
		/// </summary>
		public string Code
		{
			get{ return (string)GetProperty("Code");}
		}

		/// <summary>
		/// Указывает, является ли субконто группой
		/// </summary>
		public bool IsGroup()
		{
			// The platform returns the flag as a number, which is converted to bool.
			return TypesUtils.DoubleToBool(InvokeMethod("IsGroup"));
		}
	}
}
