/*
 * Adds a separately settable address type, and its read-only address, to use for notifications.
 */
namespace GALRIRIX.Economic.Subjects
{
	public interface IFullDefNotifyAddressed : IFullDefAddressed
	{
		AddressType AddressTypeForNotify {get;set;}
		IAddress AddressForNotify { get; }
	}	
}
