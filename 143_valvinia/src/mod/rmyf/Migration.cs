/*
 * Runs the shared migration routine for this module, with scripts under the
 * "rmyf.qualavik.migrations." resource prefix and applied numbers read from the rmyf_migration
 * table.
 */
using valvinia.db;
using valvinia.mod;

namespace valvinia.mod.rmyf
{
    public static class Migration
    {
        public static readonly string migration_resource_prefix = "rmyf.qualavik.migrations.";

        public static void актуализировать_схему_базы_данных(string connection_string)
        {
            valvinia.mod.Migration.актуализировать_схему_данных(connection_string, "rmyf_migration", migration_resource_prefix);
        }
    }
}
