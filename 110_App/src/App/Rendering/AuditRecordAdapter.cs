/*
 * Item list row adapter that, after the base defaults, assigns the row to the value added tax
 * group and exposes the row's Score through GetScore and SetScore.
 */
using App.Commit;
using App.Data4;
using CreditorRegistry;
using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace App.Rendering
{
	[ComVisible(true)]
	public class AuditRecordAdapter : RecordBase, ChangeEventArgs
	{
		public AuditRecordAdapter(DebtAccount.ItemListRow record, Guid recordId)
			: base(record, recordId)
		{
			Record.GroupId = RecordHelper.GetEnumGuid(RecordHelper.AssetGroup.ValueAddedTax);
		}

		[SpecialName]
		public double GetScore()
		{
			return Record.Score;
		}

		[SpecialName]
		public void SetScore(double value)
		{
			Record.Score = value;
		}
	}
}
