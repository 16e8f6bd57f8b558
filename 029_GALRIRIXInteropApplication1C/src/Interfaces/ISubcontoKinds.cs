namespace GALRIRIX.Interop.Application1C.Interfaces
{
	/// <summary>
	/// Summary description for ISubcontoKinds.
	/// </summary>
	public interface ISubcontoKinds
	{
		/// <summary>
		/// Access by index or identifier.
		/// </summary>
		int Count();
		ISubcontoKind ValueByIndex(int index);
		ISubcontoKind ValueByIdentifier(string identifier);
	}
}
