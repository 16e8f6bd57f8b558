using System;

namespace GALRIRIX.Interop.Application1C.Interfaces
{
	/// <summary>
	/// Summary description for IBase.
	/// </summary>
	public interface IBaseObject:IDisposable
	{
		/// <summary>
		/// The COM type and the wrapped object.
		/// </summary>
		Type Type
		{
			get;
		}
		object Value
		{
			get;
		}
	}
}
