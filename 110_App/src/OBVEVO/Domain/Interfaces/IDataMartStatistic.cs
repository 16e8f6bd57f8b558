/*
 * Sends statistic data, passed as a JSON string, through one method.
 */
namespace OBVEVO.Domain.Interfaces
{
	public interface IDataMartStatistic
	{
		void DoSendStatistic(string json);
	}

}
