/*
 * Adapts an item list row to the metrics interface. After the base defaults it places the row in
 * the cash assets group and maps speed onto Score, unit onto Caption and level onto Level.
 * SetContext copies a SettingsStore item's primary Guid into ContextId.
 */
using App.Commit;
using App.Data4;
using App.Import2;
using CreditorRegistry;
using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace App.Rendering
{
	[ComVisible(true)]
	public class ProfileRecordAdapter : RecordBase, IMetricsRecord
	{
		public ProfileRecordAdapter(DebtAccount.ItemListRow record, Guid recordId)
			: base(record, recordId)
		{
			Record.GroupId = RecordHelper.GetEnumGuid(RecordHelper.AssetGroup.CashAssets);
		}

		[SpecialName]
		public double GetSpeed()
		{
			return Record.Score;
		}

		[SpecialName]
		public void SetSpeed(double value)
		{
			Record.Score = value;
		}

		[SpecialName]
		public string GetUnit()
		{
			return Record.Caption;
		}

		[SpecialName]
		public void SetUnit(string value)
		{
			Record.Caption = value;
		}

		[SpecialName]
		public int GetLevel()
		{
			return Record.Level;
		}

		[SpecialName]
		public void SetLevel(int value)
		{
			Record.Level = value;
		}

		[SpecialName]
		public object GetContext()
		{
			return null;
		}

		[SpecialName]
		public void SetContext(object value)
		{
			if (value != null && value.GetType() == typeof(SettingsStore))
			{
				object id = ((SettingsStore)value).ReadPrimary();
				// A null primary value stores Guid.Empty; GetContext always returns null.
				Record.ContextId = id == null ? default(Guid) : (Guid)id;
			}
		}
	}
}
