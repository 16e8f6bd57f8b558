/*
 * Combines post, legal and real addresses with a settable DefaultAddressType and a read-only
 * DefaultAddress.
 */
namespace GALRIRIX.Economic.Subjects
{
	public interface IFullDefAddressed : IFullAddressed, IPostAddressed, ILegalAddressed, IRealAddressed
	{
		AddressType DefaultAddressType {get;set;}
		IAddress DefaultAddress { get; }
	}	
}
