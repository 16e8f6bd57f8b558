/*
 * Contract for one subconto value: read-only Code and Description plus an IsGroup check.
 */
namespace GALRIRIX.Interop.Application1C.Interfaces
{
	public interface ISubconto : IBaseObject
	{
		string Description
		{
			get;
		}

		string Code
		{
			get;
		}
		bool IsGroup();
	}
}
