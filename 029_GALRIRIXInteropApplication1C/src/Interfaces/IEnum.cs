/*
 * Contract for an enumeration wrapper, refreshed through IUpdate; Server1CBase.Enum and
 * CreateEnum(string) return one.
 */
namespace GALRIRIX.Interop.Application1C.Interfaces
{
	public interface IEnum : IBaseObject, IUpdate
	{
		object	GetAttrib		(string name);
		double	Count			();
		object	ValueByIndex	(int index);
		string	Kind			();
		string	KindPresent		();
		double	Number			();
		string	Identifier		();
		double	Selected		();
	}
}
