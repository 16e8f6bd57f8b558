/*
 * Packet request kinds None, KO and Bank, numbered zero, one and two.
 */
namespace OBVEVO.Domain.PacketRequest
{
	public enum PacketRequestKind
	{
		None,
		KO,
		Bank
	}
}
