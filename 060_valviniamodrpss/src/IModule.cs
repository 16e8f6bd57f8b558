/*
 * Combines the IRpssClient operations with a settable связь_с_LORDATEC binding.
 */
namespace valvinia.mod.rpss {
    public interface IModule : IRpssClient {
        bind_ama.IМетоды связь_с_LORDATEC { get; set; }
    }
}
