/*
 * Abstraction that loads court changes newer than a revision, in portions.
 */
namespace gartaro.valvinia.rras
{
	public interface IClient
	{
		Арбитражный_суд[] Загрузить_изменения_арбитражных_судов(int RevisionGreaterThan = 0, int PortionSize = 200);
	}
}
