using System.IO;
using valvinia.mod;
using Xunit;

namespace valvinia.Tests
{
    /// <summary>
    /// The host's module registry finds each built module under bin/modules/&lt;seed&gt;/ext through
    /// modules.json and creates it in its own AppDomain (paths with backslashes: run with
    /// MONO_IOMAP=all under Mono).
    /// </summary>
    public class ModulesRegistryTests
    {
        static ModulesRegistryTests()
        {
            var dir = Path.GetDirectoryName(new System.Uri(typeof(ModulesRegistryTests).Assembly.CodeBase).LocalPath);
            while (dir != null && !File.Exists(Path.Combine(dir, "bin", "modules", "modules.json")))
                dir = Path.GetDirectoryName(dir);
            Modules.set_path(Path.Combine(dir, "bin", "modules"));
        }

        [Theory]
        [InlineData("rsks", typeof(valvinia.mod.soldebex.IModule))]
        [InlineData("retp", typeof(valvinia.mod.alravio.IModule))]
        [InlineData("resk", typeof(valvinia.mod.welrinix.IModule))]
        [InlineData("rsem", typeof(valvinia.mod.rsem.IModule))]
        [InlineData("rpss", typeof(valvinia.mod.rpss.IModule))]
        public void Seed_loads_its_module_in_own_domain(string seed, System.Type contract)
        {
            using (var d = new Modules.disposable(seed))
            {
                Assert.True(System.Runtime.Remoting.RemotingServices.IsTransparentProxy(d.module));
                Assert.True(contract.IsInstanceOfType(d.module));
            }
        }

        [Fact]
        public void Module_page_url_is_built_in_the_module_domain_from_the_host_procedure()
        {
            using (var d = new Modules.disposable("rsks"))
            {
                var module = (valvinia.mod.soldebex.IModule)d.module;
                var url = module.раздел_для_процедуры.browser_window_URL(new Процедура { АУ = new АУ { ИНН = "770000000001" }, должник = new Должник() });
                Assert.EndsWith("ui.php?test-mode=true&manager=770000000001&isamascreen=1", url);
            }
        }

        [Fact]
        public void Module_handed_out_by_the_registry_stays_loaded_through_a_scoped_use()
        {
            var held = Modules.Instance.SafeCreateOrGetModule("rsks");
            try
            {
                using (new Modules.disposable("rsks")) { }
                using (var d = new Modules.disposable("rsks"))
                    Assert.Same(held, d.module);
            }
            finally
            {
                Modules.Instance.Dispose(held);
            }
        }

        [Fact]
        public void Unknown_seed_is_refused()
        {
            Assert.Throws<System.Collections.Generic.KeyNotFoundException>(() => new Modules.disposable("welrinix"));
        }
    }
}
