/*
 * Abstraction that looks up passport-issuing police units matching a query string.
 */
using System.Collections.Generic;


namespace gartaro.valvinia.rvps
{
	public interface IClient
	{
		List<Подразделение_МВД_выдающее_паспорт> Запросить_список_подходящих_подразделений_по_строке(string query);
	}
}
