/*
 * Upgrades the stored grid layout settings when the running product is newer than the version
 * recorded in the store. Execute applies every registered migration whose version lies above the
 * stored version and at or below the product version, in two passes. The first pass works on the
 * in-memory layouts, which are then committed. The second works on the settings file loaded as
 * XML, which is saved to a temporary file. That file then replaces the settings file, the old one
 * is kept as a backup, and the new version is recorded. On failure the store is committed again
 * and the exception rethrown.
 */
using System;
using System.Collections;
using System.IO;
using System.Text;
using System.Windows.Forms;
using System.Xml;
using AmaCore;
using App.Formats2;
using App.Grid;
using App.GridRules;
using App.Resources;

namespace Dialogs2
{
	[System.Runtime.InteropServices.ComVisible(true)]
	public class ConfigMigrator
	{
		private readonly string filePath;

		public ConfigMigrator(string filePath)
		{
			this.filePath = filePath;
		}

		private void Execute()
		{
			// Nothing runs unless the product is strictly newer; equal versions leave the settings
			// untouched.
			if (this.GetProductVersion().CompareTo(this.GetStoredVersion()) > 0)
			{
				LayoutVersion newVersion = new LayoutVersion(Application.ProductName, Application.ProductVersion);
				AppConfig config = AppConfig.k();
				this.ApplyMigrations(config);
				try
				{
					this.ReplaceSettingsFile();
					LayoutStore.Instance.Reset();
					config.SaveAll();
					this.SaveVersion(newVersion);
					AppConfig.k().LoadSettings();
				}
				catch (Exception)
				{
					this.ReloadAndSave();
					throw;
				}
			}
		}

		public IList CreateMigrations()
		{
			// List order is application order: both passes walk this list front to back, and each
			// entry is gated by its own version.
			return new ArrayList()
			{
				new MigrationV18(),
				new MigrationV19(),
				new UpgradeTo2218(),
				new UpgradeTo241(),
				new UpgradeTo2412(),
				new UpgradeTo2511(),
				new UpgradeTo2512(),
				new UpgradeTo260(),
				new UpgradeTo2616(),
				new UpgradeTo2619(),
				new UpgradeTo2711(),
				new UpgradeTo304(),
				new UpgradeTo3200(),
				new UpgradeTo32001(),
				new UpgradeTo3210(),
				new UpgradeTo3220(),
				new FilterColumnRule(),
				new SortColumnRule(),
				new GroupColumnRule(),
				new StatusColumnRule(),
				new ActionColumnRule(),
				new TotalsColumnRule(),
				new SummaryColumnRule(),
				new FieldStyleRule(),
				new FieldLabelRule(),
				new FieldWidthRule(),
				new ReadOnlyFieldRule(),
				new HiddenFieldRule()
			};
		}

		public static void Run()
		{
			RunAt(LayoutStore.Instance.FilePath);
		}

		public static void RunAt(string filePath)
		{
			ConfigMigrator migrator = new ConfigMigrator(filePath);
			migrator.Execute();
		}

		private Version GetStoredVersion()
		{
			LayoutVersion storedVersion = LayoutStore.Instance.GetVersion();
			if (storedVersion != null)
			{
				return storedVersion.Version;
			}

			Version initialVersion = new Version(1, 7, 4, 0);
			LayoutVersion initialLayoutVersion = new LayoutVersion(StringTable.aLY(), initialVersion);
			this.SaveVersion(initialLayoutVersion);
			return this.GetStoredVersion();
		}

		private Version GetProductVersion()
		{
			return new Version(Application.ProductVersion);
		}

		private void ApplyMigrations(AppConfig config)
		{
			Stream stream = null;
			StreamWriter writer = null;
			try
			{
				Version productVersion = this.GetProductVersion();
				Version storedVersion = this.GetStoredVersion();
				if (storedVersion < new Version(3, 0, 1, 0))
				{
					LayoutStore.Instance.ClearBindings();
				}

				XmlDocument document = new XmlDocument();
				IList migrations = this.CreateMigrations();
				foreach (XmlMigration migration in migrations)
				{
					this.ApplyRecordSettings(migration, productVersion, storedVersion);
				}

				CommonHelpers.ClearReadOnlyAttribute(LayoutStore.Instance.FilePath);
				// Committing here stores the first pass's changes before the XML is loaded, so the
				// second pass sees them; Run passes the store's own file path.
				LayoutStore.Instance.Commit();

				stream = new FileStream(this.GetFilePath(), FileMode.Open, FileAccess.ReadWrite, FileShare.Read);
				StreamReader reader = new StreamReader(stream, Encoding.Default);
				document.Load(reader);
				foreach (XmlMigration migration in migrations)
				{
					this.ApplyMigration(migration, productVersion, storedVersion, document);
				}

				// The result goes to the temporary path, not over the source, so a failure here
				// leaves the settings file as it was.
				writer = new StreamWriter(this.TempFilePath, false, Encoding.Default);
				document.Save(writer);
				writer.Close();
				reader.Close();
			}
			finally
			{
				if (stream != null)
				{
					stream.Dispose();
				}
				if (writer != null)
				{
					writer.Dispose();
				}
			}
		}

		public void ApplyMigration(XmlMigration migration, Version productVersion, Version storedVersion, XmlDocument document)
		{
			if (this.IsMigrationNeeded(migration, productVersion, storedVersion))
			{
				migration.AttachDocument(document);
				// Only the sections in this fixed list are ever passed to MigrateSection; a
				// migration's rules for any other section have no effect.
				migration.MigrateSection(StringTable.BOp());
				migration.MigrateSection(StringTable.BOQ());
				migration.MigrateSection(StringTable.BOq());
				migration.MigrateSection(StringTable.BOR());
				migration.MigrateSection(StringTable.BOr());
				migration.MigrateSection(StringTable.BOS());
				migration.MigrateSection(StringTable.BOs());
				migration.MigrateSection(StringTable.BOT());
				migration.MigrateSection(StringTable.BOt());
				migration.MigrateSection(StringTable.BOU());
				migration.MigrateSection(StringTable.BOu());
				migration.MigrateSection(StringTable.BOV());
				migration.MigrateSection(StringTable.BOv());
				migration.MigrateSection(StringTable.BOW());
				migration.MigrateSection(StringTable.BOw());
				migration.MigrateSection(StringTable.BOX());
				migration.MigrateSection(StringTable.BOx());
				migration.MigrateSection(StringTable.BOY());
				migration.MigrateSection(StringTable.BOy());
				migration.MigrateSection(StringTable.BOZ());
				migration.MigrateSection(StringTable.BOz());
				migration.MigrateSection(StringTable.BoA());
			}
		}

		public void ApplyRecordSettings(XmlMigration migration, Version productVersion, Version storedVersion)
		{
			if (this.IsMigrationNeeded(migration, productVersion, storedVersion))
			{
				migration.ApplyRecords(LayoutStore.Instance.GetAllLayouts());
			}
		}

		public bool IsMigrationNeeded(XmlMigration migration, Version productVersion, Version storedVersion)
		{
			return storedVersion.CompareTo(migration.GetExposureRecipients()) < 0 && !(productVersion.CompareTo(migration.GetExposureRecipients()) < 0);
		}

		private void SaveVersion(LayoutVersion layoutVersion)
		{
			LayoutStore.Instance.SetVersion(layoutVersion);
			// The read-only attribute is cleared first so Commit can write the file.
			CommonHelpers.ClearReadOnlyAttribute(LayoutStore.Instance.FilePath);
			LayoutStore.Instance.Commit();
		}

		public void ReloadAndSave()
		{
			CommonHelpers.ClearReadOnlyAttribute(LayoutStore.Instance.FilePath);
			LayoutStore.Instance.Commit();
		}

		private bool ReplaceSettingsFile()
		{
			string backupPath = LayoutStore.Instance.FilePath + StringTable.nW();
			string settingsPath = LayoutStore.Instance.FilePath;
			string tempPath = this.TempFilePath;
			// Any earlier backup is deleted first because File.Move fails when the destination
			// already exists.
			if (File.Exists(backupPath))
			{
				File.Delete(backupPath);
			}
			try
			{
				File.Move(settingsPath, backupPath);
				File.Move(tempPath, settingsPath);
				return true;
			}
			catch (Exception)
			{
				// Moving the backup back restores the original settings file before the exception
				// is rethrown.
				File.Move(backupPath, settingsPath);
				throw;
			}
		}

		private string TempFilePath
		{
			get { return string.Format(StringTable.cC(), LayoutStore.Instance.FilePath, StringTable.BLa()); }
		}

		public string GetFilePath()
		{
			return this.filePath;
		}
	}
}
