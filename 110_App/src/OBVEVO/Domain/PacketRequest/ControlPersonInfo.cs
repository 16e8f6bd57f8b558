using Newtonsoft.Json;
using OBVEVO.Domain.CustomManager;
using OBVEVO.Domain.Declension;
using OBVEVO.Domain.FZ;

namespace OBVEVO.Domain.PacketRequest
{
	/// <summary>
	/// Лица, в силу полномочий контролирующие действия Должника
	/// </summary>
	public class ControlPersonInfo
	{
	}
}
