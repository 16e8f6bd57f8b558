/*
 * Contract for one subconto kind; SubcontoKinds returns SubcontoKind wrappers of it.
 */
namespace GALRIRIX.Interop.Application1C.Interfaces
{
	public interface ISubcontoKind : IBaseObject
	{
		bool Selected();
		int Number();
		string SubcontoType();
		string Identifier();
	}
}
