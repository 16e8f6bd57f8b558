using System;
using System.Diagnostics;
using System.IO;
using OBVEVO.Data.CS.PGBackup;
using Xunit;

/// <summary>
/// A database backed up with pg_dump is restored with pg_restore also when the program's own environment already
/// holds a PGPASSWORD.
/// </summary>
public class PGUtilsAPIRestoreTests : IClassFixture<SchemaDatabase>
{
    readonly SchemaDatabase _db;

    public PGUtilsAPIRestoreTests(SchemaDatabase db) { _db = db; }

    [Fact]
    public void A_backup_is_restored_while_the_environment_has_a_pgpassword()
    {
        // The utilities are named as on Windows; here they are scripts that run the installed ones.
        string utils = Path.Combine(Path.GetTempPath(), "pgutils_" + Guid.NewGuid().ToString("N"));
        Directory.CreateDirectory(utils);
        foreach (var name in new[] { "pg_dump", "pg_restore" })
        {
            string script = Path.Combine(utils, name + ".exe");
            File.WriteAllText(script, $"#!/bin/sh\nexec {name} \"$@\"\n");
            Process.Start("chmod", "+x " + script).WaitForExit();
        }
        string file = Path.Combine(utils, "ama.backup");
        string before = Environment.GetEnvironmentVariable("PGPASSWORD");
        Environment.SetEnvironmentVariable("PGPASSWORD", SchemaDatabase.Password);
        try
        {
            var api = new PGUtilsAPI();
            api.Backup(file, SchemaDatabase.Host, SchemaDatabase.Port, _db.Name, SchemaDatabase.User, SchemaDatabase.Password, utils);

            api.Restore(file, SchemaDatabase.Host, SchemaDatabase.Port, _db.Name, SchemaDatabase.User, SchemaDatabase.Password, utils);
        }
        finally
        {
            Environment.SetEnvironmentVariable("PGPASSWORD", before);
            Directory.Delete(utils, true);
        }
    }
}
