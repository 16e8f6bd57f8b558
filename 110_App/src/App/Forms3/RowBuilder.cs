/*
 * Builds one report row from a data row. It creates an instance of the type in
 * ColumnFormat.SinkType, names it, and feeds each mapped cell to every parser in that column's
 * rule so the parsers fill the record. GetStateColor loads asset categories from BalanceRepository
 * and returns them as SettingsStore lookup items, each top-level category followed by its indented
 * children. GetLabel chooses a StringTable label from the record's interfaces, checking them in
 * the same order as FormatResolver.ForType.
 */
using System;
using System.Collections.Generic;
using System.Linq;

using App.Adapters2;
using App.Commit;
using App.Data4;
using App.Import2;
using App.Resources;
using CreditorRegistry;
using DataAccess;

namespace App.Forms3
{
    class RowBuilder : ReportRow
    {
        public override ITypeProvider GetStatus()
        {
            return this.data;
        }

        public override string GetNote()
        {
            return this.data.GetNotes();
        }

        public override string GetLabel()
        {
            Type[] aa = (this.data.GetType()).GetInterfaces();
            if (aa.Contains(typeof(IRecordFields)))
            {
                return StringTable.doF();
            }
            if (aa.Contains(typeof(IMetricsRecord)))
            {
                return StringTable.dof();
            }
            if (aa.Contains(typeof(ChangeEventArgs)))
            {
                return StringTable.dHN();
            }
            if (aa.Contains(typeof(ITextRecord)))
            {
                return StringTable.atJ();
            }
            return string.Empty;
        }

        private IAddressWriter data;
        private object[] items;

        public RowBuilder()
        {
        }

        public object[] GetStateColor()
        {
            List<SettingsStore> aa = new List<SettingsStore>();

            ItemGroup ab = BalanceRepository.LoadAll((System.Data.IDbConnection)null);
            string ac = string.Format(StringTable.doG(), StringTable.UH(), RecordHelper.GetEnumGuid(RecordHelper.AssetGroup.DebtorsDebt), RecordHelper.GetEnumGuid(RecordHelper.AssetGroup.CashAssets), RecordHelper.GetEnumGuid(RecordHelper.AssetGroup.ValueAddedTax));
            foreach (ItemGroup.AssetCategoryRow ad in ab.AssetCategory.Select(ac, StringTable.dog()))
            {
                SettingsStore ae = new SettingsStore(ad.Name);
                ae.WritePrimary(ad.Id);
                ae.WriteSecondary(ad);
                aa.Add(ae);
                foreach (ItemGroup.AssetCategoryRow m in ab.AssetCategory.Select(string.Format(StringTable.UJ(), ad.Id), StringTable.Uj()))
                {
                    // Five leading spaces mark each child, and it is added directly after its
                    // parent.
                    SettingsStore af = new SettingsStore(new string(' ', 5) + m.Name);
                    af.WritePrimary(m.Id);
                    af.WriteSecondary(m);
                    aa.Add(af);
                }
            }

            return (aa.ToArray());
        }

        public RowBuilder(Document2 aa, System.Data.DataRow ab, int[] ac, int ad, string ae, object[] af = null)
        {
            this.Row = ab;
            this.ColumnIndexes = ac;
            this.State = ReportRow.ResultState.Neutral;
            this.ValueType = ColumnFormat.SinkType;

            // SinkType must already be set, as ReportFactory does, and must name a type that
            // implements IAddressWriter; otherwise either creation or the Name4 call below throws.
            this.data = (Activator.CreateInstance(this.ValueType) as IAddressWriter);
            ((INameHolder)this.data).Name4(ae);
            this.items = af;

            foreach (int ah in this.ColumnIndexes)
            {
                Rule g = (Rule)aa.Groups[ah];
                string ai = this.Row[ah].ToString();

                foreach (ITextDocument aj in g.Elements)
                {
                    // For the parser whose text equals a StringTable marker, every lookup item
                    // whose primary text ends with the cell value becomes the record's notes, and
                    // with several matches the last one wins. An empty cell matches every item,
                    // because any string ends with an empty string. The items array must be
                    // supplied when such a parser is present.
                    if (aj.Text() == StringTable.BFQ())
                    {
                        for (int i = 0; i < items.Length; i++)
                        {
                            if ((items[i] as SettingsStore).ReadPrimaryText().EndsWith(ai))
                            {
                                ((IRecordFields)this.data).SetNotes(items[i]);
                            }
                        }
                    }
                    // Every parser receives the cell text, including the marker parser after the
                    // notes lookup.
                    aj.Append(ai, (ITypeProvider)this.data);
                }
            }
        }
    }
}
