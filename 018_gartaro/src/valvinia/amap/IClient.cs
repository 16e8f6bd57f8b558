/*
 * Abstraction over the client that loads a fresh LORDATEC profile.
 */
namespace gartaro.valvinia.amap
{
	public interface IClient
	{
		Профиль_LORDATEC Загрузить_свежий_профиль(int RevisionGreaterThan = 0, string ContractNumber = null);
	}
}
