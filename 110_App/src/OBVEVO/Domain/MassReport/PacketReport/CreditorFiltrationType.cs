/*
 * All is zero and therefore the default; Selected is one.
 */
namespace OBVEVO.Domain.MassReport.PacketReport
{
	public enum CreditorFiltrationType
	{		
		All,		
		Selected		
	}
}
