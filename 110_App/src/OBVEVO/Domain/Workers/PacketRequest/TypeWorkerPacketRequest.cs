/*
 * Worker request kinds: Notification is zero, T8 one and T8a two.
 */
namespace OBVEVO.Domain.Workers.PacketRequest
{
	public enum TypeWorkerPacketRequest
	{
		Notification,
		T8,
		T8a
	}
}
