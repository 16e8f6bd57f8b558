/*
 * Declares a module that also lists, obtains and disposes named modules.
 */
using System.Collections.Generic;

namespace valvinia.mod {
	public interface IModules : IModule {
		IEnumerable<string> Names {
			get;
		}
		IModule SafeCreateOrGetModule(string name);
		void Dispose(IModule module);
	}
}
