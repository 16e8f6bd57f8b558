namespace Reporting
{
    using System;
    using System.Collections;
    using System.Collections.Generic;
    using System.Runtime.InteropServices;

    [System.Runtime.InteropServices.ComVisible(true)]
    public class Label2
    {
        private byte kind;

        private byte level;

        private string text;

        [System.Runtime.CompilerServices.SpecialName()]
        public byte Kind()
        {
            return this.kind;
        }

        [System.Runtime.CompilerServices.SpecialName()]
        public byte Level()
        {
            return this.level;
        }

        [System.Runtime.CompilerServices.SpecialName()]
        public string Text()
        {
            return this.text;
        }

        public Label2(byte kind, byte level, string text)
        {
            this.kind = kind;
            this.level = level;
            this.text = text;
        }
    }

    [System.Runtime.InteropServices.ComVisible(true)]
    public class RecordRow
    {
        public System.Data.DataRow Source;

        public long Sequence;

        public long Position;

        public System.DateTime Date;

        public System.Guid ParentId;

        public System.Guid GroupId;

        public System.Guid ItemId;

        public string Reference;

        public System.Guid ObjectId;

        public long StartValue;

        public long EndValue;

        public string StartText;

        public string EndText;

        public System.Guid TargetId;

        public System.Guid SourceId;

        public bool IsHidden;

        public ushort Priority;

        /// <summary>
        /// Unset numbers start at -1 and unset ids at Guid.Empty. Those defaults stay for any row
        /// type not matched below. ReadCommonFields then reads position, date and ids from every
        /// row.
        /// </summary>
        public RecordRow(System.Data.DataRow row)
        {
            this.Source = null;
            this.Sequence = -1;
            this.Position = -1;
            this.Date = System.DateTime.MinValue;
            this.ParentId = System.Guid.Empty;
            this.GroupId = System.Guid.Empty;
            this.ItemId = System.Guid.Empty;
            this.Reference = ((string)(null));
            this.ObjectId = System.Guid.Empty;
            this.EndText = string.Empty;
            this.TargetId = System.Guid.Empty;
            this.SourceId = System.Guid.Empty;
            this.IsHidden = false;
            this.Priority = 0;
            this.Source = row;
            if ((row is global::OBVEVO.Data.CreditorRegistryDS.CreditorRegistryRow))
            {
                this.ObjectId = ((global::OBVEVO.Data.CreditorRegistryDS.CreditorRegistryRow)(row)).registry_id;
                this.StartValue = global::App.Data4.RecordHelper.GetRowLong(row, global::App.Resources.StringTable.CachedString708(), 0);
                this.EndValue = global::App.Data4.RecordHelper.GetRowLong(row, global::App.Resources.StringTable.azL(), 0);
                this.StartText = global::App.Data4.RecordHelper.GetRowString(row, global::App.Resources.StringTable.azl(), global::App.Data4.RecordHelper.ValueKind.Text);
                this.EndText = global::App.Data4.RecordHelper.GetRowString(row, global::App.Resources.StringTable.azM(), global::App.Data4.RecordHelper.ValueKind.Text);
                this.Sequence = global::App.Data4.RecordHelper.GetRowLong(row, global::App.Resources.StringTable.azm(), 0);
            }

            if ((row is global::OBVEVO.Data.CreditorRegistryDS.CreditorClaimRow))
            {
                global::OBVEVO.Data.CreditorRegistryDS.CreditorClaimRow entry = ((global::OBVEVO.Data.CreditorRegistryDS.CreditorClaimRow)(row));
                this.ObjectId = entry.claim_id;
                this.StartValue = global::App.Data4.RecordHelper.GetRowLong(row, global::App.Resources.StringTable.azN(), 0);
                this.EndValue = global::App.Data4.RecordHelper.GetRowLong(row, global::App.Resources.StringTable.azn(), 0);
                this.StartText = global::App.Data4.RecordHelper.GetRowString(row, global::App.Resources.StringTable.azl(), global::App.Data4.RecordHelper.ValueKind.Text);
                this.EndText = global::App.Data4.RecordHelper.GetRowString(row, global::App.Resources.StringTable.aFI(), global::App.Data4.RecordHelper.ValueKind.Text);
                this.Sequence = global::App.Data4.RecordHelper.GetRowLong(row, global::App.Resources.StringTable.azO(), 0);
                // Each optional column is read only when it is not null, because a typed row's
                // property throws on a null value.
                if ((entry.Isclaim_group_idNull() == false))
                {
                    this.TargetId = entry.claim_group_id;
                }

                if ((entry.IsstatusNull() == false))
                {
                    this.Priority = (ushort)entry.status;
                }

                if ((entry.Isclaim_kdl_idNull() == false))
                {
                    this.SourceId = entry.claim_kdl_id;
                }

                if ((entry.Isis_archiveNull() == false))
                {
                    this.IsHidden = entry.is_archive;
                }

            }

            this.ReadCommonFields(row);
        }

        /// <summary>
        /// The values come from the registry entry, while the id and the common fields come from
        /// the row. If the row matches neither type, ObjectId stays empty.
        /// </summary>
        public RecordRow(System.Data.DataRow row, global::OBVEVO.Data.CreditorRegistryDS.CreditorClaimRow entry)
        {
            this.Source = null;
            this.Sequence = -1;
            this.Position = -1;
            this.Date = System.DateTime.MinValue;
            this.ParentId = System.Guid.Empty;
            this.GroupId = System.Guid.Empty;
            this.ItemId = System.Guid.Empty;
            this.Reference = ((string)(null));
            this.ObjectId = System.Guid.Empty;
            this.EndText = string.Empty;
            this.TargetId = System.Guid.Empty;
            this.SourceId = System.Guid.Empty;
            this.IsHidden = false;
            this.Priority = 0;
            this.Source = row;
            if ((row is global::OBVEVO.Data.CreditorRegistryDS.CreditorClaimHistoryRow))
            {
                this.ObjectId = ((global::OBVEVO.Data.CreditorRegistryDS.CreditorClaimHistoryRow)(row)).hist_id;
            }

            if ((row is global::OBVEVO.Data.CreditorRegistryDS.CreditorClaimPawnRow))
            {
                this.ObjectId = ((global::OBVEVO.Data.CreditorRegistryDS.CreditorClaimPawnRow)(row)).pawn_id;
            }

            this.StartValue = global::App.Data4.RecordHelper.GetRowLong(((System.Data.DataRow)(entry)), global::App.Resources.StringTable.azN(), 0);
            this.EndValue = global::App.Data4.RecordHelper.GetRowLong(((System.Data.DataRow)(entry)), global::App.Resources.StringTable.azn(), 0);
            this.StartText = global::App.Data4.RecordHelper.GetRowString(((System.Data.DataRow)(entry)), global::App.Resources.StringTable.azl(), global::App.Data4.RecordHelper.ValueKind.Text);
            // The formatted amount comes first when a category is set. The entry's text is then
            // appended to it, or to the empty default.
            if ((entry.Isclaim_sumNull() == false))
            {
                this.EndText = string.Format(global::App.Resources.StringTable.azo(), entry.claim_sum);
            }

            // Appended rather than assigned, so the amount prefix above is kept.
            this.EndText = (this.EndText + global::App.Data4.RecordHelper.GetRowString(((System.Data.DataRow)(entry)), global::App.Resources.StringTable.aFI(), global::App.Data4.RecordHelper.ValueKind.Text));
            this.ReadCommonFields(row);
        }

        private void ReadCommonFields(System.Data.DataRow row)
        {
            // Position keeps -1, Date keeps MinValue and Reference keeps null when the column is
            // null.
            if ((row.IsNull(global::App.Resources.StringTable.azP()) == false))
            {
                this.Position = global::App.Data4.RecordHelper.GetRowLong(row, global::App.Resources.StringTable.azP(), 0);
            }

            if ((row.IsNull(global::App.Resources.StringTable.LocalText700()) == false))
            {
                this.Date = global::App.Data4.RecordHelper.GetRowDate(row, global::App.Resources.StringTable.LocalText700());
            }

            if ((row.IsNull(global::App.Resources.StringTable.azp()) == false))
            {
                this.ItemId = global::App.Data4.RecordHelper.GetRowGuid(row, global::App.Resources.StringTable.azp());
            }

            if ((row.IsNull(global::App.Resources.StringTable.azQ()) == false))
            {
                this.ParentId = global::App.Data4.RecordHelper.GetRowGuid(row, global::App.Resources.StringTable.azQ());
            }

            if ((row.IsNull(global::App.Resources.StringTable.aHX()) == false))
            {
                this.GroupId = global::App.Data4.RecordHelper.GetRowGuid(row, global::App.Resources.StringTable.aHX());
            }

            if ((row.IsNull(global::App.Resources.StringTable.azq()) == false))
            {
                this.Reference = global::App.Data4.RecordHelper.GetRowString(row, global::App.Resources.StringTable.azq(), global::App.Data4.RecordHelper.ValueKind.Text);
            }

        }
    }

}
