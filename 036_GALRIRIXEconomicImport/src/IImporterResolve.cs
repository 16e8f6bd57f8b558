/*
 * Registers duplicate-item conflicts and, inside a transaction, updates merges for a new conflict
 * through a resolver.
 */
using OBVEVO.Common.CS.BLL;

namespace GALRIRIX.Economic.Import
{
	public interface IImporterResolve
	{
		IHomeBase Home {get; set;}

		void SafeRegisterConflict(DuplicatedEconomicItemException de);
		void SafeUpdateMergeBasedOnNewConflict(ITransaction t, DuplicatedEconomicItemException de, IResolver resolver);
	}
}
