namespace Reporting
{
    using System;
    using System.Collections;
    using System.Collections.Generic;
    using System.Runtime.InteropServices;
    using App.Reporting;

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
            if ((row is global::CreditorRegistry.CreditorRegistryDataSet.CreditorRow))
            {
                this.ObjectId = ((global::CreditorRegistry.CreditorRegistryDataSet.CreditorRow)(row)).A;
                this.StartValue = global::App.Data4.RecordHelper.GetRowLong(row, global::App.Resources.StringTable.CachedString708(), 0);
                this.EndValue = global::App.Data4.RecordHelper.GetRowLong(row, global::App.Resources.StringTable.azL(), 0);
                this.StartText = global::App.Data4.RecordHelper.GetRowString(row, global::App.Resources.StringTable.azl(), global::App.Data4.RecordHelper.h.c);
                this.EndText = global::App.Data4.RecordHelper.GetRowString(row, global::App.Resources.StringTable.azM(), global::App.Data4.RecordHelper.h.c);
                this.Sequence = global::App.Data4.RecordHelper.GetRowLong(row, global::App.Resources.StringTable.azm(), 0);
            }

            if ((row is global::CreditorRegistry.CreditorRegistryDataSet.CreditorRegistryRow))
            {
                global::CreditorRegistry.CreditorRegistryDataSet.CreditorRegistryRow entry = ((global::CreditorRegistry.CreditorRegistryDataSet.CreditorRegistryRow)(row));
                this.ObjectId = entry.Identifier;
                this.StartValue = global::App.Data4.RecordHelper.GetRowLong(row, global::App.Resources.StringTable.azN(), 0);
                this.EndValue = global::App.Data4.RecordHelper.GetRowLong(row, global::App.Resources.StringTable.azn(), 0);
                this.StartText = global::App.Data4.RecordHelper.GetRowString(row, global::App.Resources.StringTable.azl(), global::App.Data4.RecordHelper.h.c);
                this.EndText = global::App.Data4.RecordHelper.GetRowString(row, global::App.Resources.StringTable.aFI(), global::App.Data4.RecordHelper.h.c);
                this.Sequence = global::App.Data4.RecordHelper.GetRowLong(row, global::App.Resources.StringTable.azO(), 0);
                // Each optional column is read only when it is not null, because a typed row's
                // property throws on a null value.
                if ((entry.IsColumn45Null() == false))
                {
                    this.TargetId = entry.SupplierId;
                }

                if ((entry.IsColumn41Null() == false))
                {
                    this.Priority = entry.Rank;
                }

                if ((entry.IsColumn47Null() == false))
                {
                    this.SourceId = entry.ClassId;
                }

                if ((entry.IsColumn46Null() == false))
                {
                    this.IsHidden = entry.IsVerified;
                }

            }

            this.ReadCommonFields(row);
        }

        /// <summary>
        /// The values come from the registry entry, while the id and the common fields come from
        /// the row. If the row matches neither type, ObjectId stays empty.
        /// </summary>
        public RecordRow(System.Data.DataRow row, global::CreditorRegistry.CreditorRegistryDataSet.CreditorRegistryRow entry)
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
            if ((row is global::CreditorRegistry.CreditorRegistryDataSet.CreditorRow2))
            {
                this.ObjectId = ((global::CreditorRegistry.CreditorRegistryDataSet.CreditorRow2)(row)).RegistryId;
            }

            if ((row is global::CreditorRegistry.CreditorRegistryDataSet.CreditorAccountRow))
            {
                this.ObjectId = ((global::CreditorRegistry.CreditorRegistryDataSet.CreditorAccountRow)(row)).Key;
            }

            this.StartValue = global::App.Data4.RecordHelper.GetRowLong(((System.Data.DataRow)(entry)), global::App.Resources.StringTable.azN(), 0);
            this.EndValue = global::App.Data4.RecordHelper.GetRowLong(((System.Data.DataRow)(entry)), global::App.Resources.StringTable.azn(), 0);
            this.StartText = global::App.Data4.RecordHelper.GetRowString(((System.Data.DataRow)(entry)), global::App.Resources.StringTable.azl(), global::App.Data4.RecordHelper.h.c);
            // The formatted amount comes first when a category is set. The entry's text is then
            // appended to it, or to the empty default.
            if ((entry.IsCategoryNull() == false))
            {
                this.EndText = string.Format(global::App.Resources.StringTable.azo(), entry.Amount);
            }

            // Appended rather than assigned, so the amount prefix above is kept.
            this.EndText = (this.EndText + global::App.Data4.RecordHelper.GetRowString(((System.Data.DataRow)(entry)), global::App.Resources.StringTable.aFI(), global::App.Data4.RecordHelper.h.c));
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
                this.Reference = global::App.Data4.RecordHelper.GetRowString(row, global::App.Resources.StringTable.azq(), global::App.Data4.RecordHelper.h.c);
            }

        }
    }

    [System.Runtime.InteropServices.ComVisible(true)]
    public class Slot
    {
        public byte Rank;

        public byte Weight;

        public int Depth;

        public System.Guid Owner;

        public Slot(byte rank, byte weight, int depth, System.Guid owner)
        {
            this.Rank = 0;
            this.Weight = 0;
            this.Depth = 0;
            this.Owner = System.Guid.Empty;
            this.Rank = rank;
            this.Weight = weight;
            this.Depth = depth;
            this.Owner = owner;
        }
    }

    [System.Runtime.InteropServices.ComVisible(true)]
    public class EventOrderComparer:System.Collections.Generic.IComparer<global::CreditorRegistry.CreditorRegistryDataSet.CreditorAccountRow>
    {

        public EventOrderComparer()
        {
        }

        /// <summary>
        /// Ordering is by number, then date, then sequence, all ascending. A null number or
        /// sequence counts as -1 and a null date as MinValue, so rows with missing values sort
        /// first. Example: numbers 2 and 2, same date, sequences 5 and 3 put the second row first.
        /// </summary>
        public int Compare(global::CreditorRegistry.CreditorRegistryDataSet.CreditorAccountRow first, global::CreditorRegistry.CreditorRegistryDataSet.CreditorAccountRow second)
        {
            long firstNumber = -1;
            if ((first.IsNumberNull() == false))
            {
                firstNumber = first.Number;
            }

            long secondNumber = -1;
            if ((second.IsNumberNull() == false))
            {
                secondNumber = second.Number;
            }

            int result;
            // Date and sequence are consulted only as tie-breakers when the numbers are equal.
            if ((firstNumber == secondNumber))
            {
                System.DateTime firstDate = System.DateTime.MinValue;
                if ((first.IsColumn2Null() == false))
                {
                    firstDate = first.Date;
                }

                System.DateTime secondDate = System.DateTime.MinValue;
                if ((second.IsColumn2Null() == false))
                {
                    secondDate = second.Date;
                }

                if ((System.DateTime.Compare(firstDate, secondDate) == 0))
                {
                    long firstSequence = -1;
                    if ((first.IsColumn13Null() == false))
                    {
                        firstSequence = first.Sequence;
                    }

                    long secondSequence = -1;
                    if ((second.IsColumn13Null() == false))
                    {
                        secondSequence = second.Sequence;
                    }

                    result = firstSequence.CompareTo(secondSequence);
                }
                else
                {
                    result = System.DateTime.Compare(firstDate, secondDate);
                }

            }
            else
            {
                result = firstNumber.CompareTo(secondNumber);
            }

            return result;
        }
    }

    [System.Runtime.InteropServices.ComVisible(true)]
    public class Summary
    {
        public global::CreditorRegistry.F.ItemRow Source;

        public string Title;

        public int Width;

        public int Height;

        public int Count;

        public string Description;

        public string Category;

        public long Amount;

        public Breakdown Details;

        public Summary(global::CreditorRegistry.F.ItemRow item)
        {
            this.Title = string.Empty;
            this.Source = item;
            // Title stays empty when the item's text equals the resource string. The comparison is
            // ordinal and case-sensitive.
            if ((Microsoft.VisualBasic.CompilerServices.Operators.CompareString(this.Source.B, global::App.Resources.StringTable.azR(), false) != 0))
            {
                this.Title = item.B;
            }

            // Description and Category stay null when their guards do not pass.
            if ((item.h() == false))
            {
                this.Description = item.b;
            }

            if ((item.i() == false))
            {
                this.Category = global::AppointmentSync.RecordService2.GetKindLabel(((global::AppointmentSync.CreditorRole)(item.C)), item.c);
            }

        }
    }

    [System.Runtime.InteropServices.ComVisible(true)]
    public class Breakdown
    {
        public global::CreditorRegistry.CreditorRegistryDataSet.CreditorRow Row;

        public global::CreditorRegistry.BankContactCollection.ContactRow Options;

        public string Name;

        public string Primary;

        public string Secondary;

        public double Ratio;

        public double Minimum;

        public double Threshold;

        public string Notes;
        
        private System.Data.DataRow[] rows;

        [System.Runtime.CompilerServices.SpecialName()]
        public System.Data.DataRow[] GetRows()
        {
            return this.rows;
        }

        [System.Runtime.CompilerServices.SpecialName()]
        public void SetRows(System.Data.DataRow[] value)
        {
            this.rows = value;
            this.Notes = string.Empty;
            System.Data.DataRow[] items = this.rows;
            for (int i = 0; (i < items.Length); i = (i + 1))
            {
                global::CreditorRegistry.F.ItemRow item = ((global::CreditorRegistry.F.ItemRow)(items[i]));
                if ((Microsoft.VisualBasic.CompilerServices.Operators.CompareString(item.B, global::App.Resources.StringTable.azR(), false) != 0))
                {
                    this.Notes = (this.Notes + (item.B + global::App.Resources.StringTable.LocalText487()));
                }

            }

            // Two characters are removed from the end, which assumes the separator is two
            // characters long.
            if (((this.Notes.Length > 0) 
                        && this.Notes.EndsWith(global::App.Resources.StringTable.LocalText487())))
            {
                this.Notes = this.Notes.Remove((this.Notes.Length - 2), 2);
            }

        }

        public Breakdown(global::CreditorRegistry.CreditorRegistryDataSet.CreditorRow row, global::CreditorRegistry.BankContactCollection.ContactRow contact)
        {
            this.Threshold = -1;
            this.Options = contact;
            this.Row = row;
            // Falls back to Status when the first text is empty.
            this.Name = Microsoft.VisualBasic.CompilerServices.Conversions.ToString(Microsoft.VisualBasic.Interaction.IIf((this.Row.e.Length > 0), this.Row.e, this.Row.Status));
            this.Secondary = global::DataAccess.DataSetLoader.GetRowColumns(this.Row)[2];
            // Column 2 is used for every group except Person2, which uses column 1. Secondary
            // always holds column 2.
            if ((this.Options.a != global::App.Data4.RecordHelper.GetEnumGuid(((System.Enum)(global::App.Data4.RecordHelper.CreditorGroup.Person2)))))
            {
                this.Primary = global::DataAccess.DataSetLoader.GetRowColumns(this.Row)[2];
            }
            else
            {
                this.Primary = global::DataAccess.DataSetLoader.GetRowColumns(this.Row)[1];
            }

        }

        public Breakdown(global::CreditorRegistry.BankContactCollection.ContactRow contact)
        {
            this.Threshold = -1;
            this.Options = contact;
            this.Name = global::DataAccess.AddressRepository.FormatWithParts(contact);
            this.Secondary = global::DataAccess.AddressRepository.GetShortAddress(contact.A);
            if ((this.Options.a != global::App.Data4.RecordHelper.GetEnumGuid(((System.Enum)(global::App.Data4.RecordHelper.CreditorGroup.Person2)))))
            {
                this.Primary = this.Secondary;
            }
            else
            {
                // For Person2 contacts, Primary is empty when all three parts are flagged.
                // Otherwise each unflagged part is added with its label and separator.
                if (((contact.Bp() && contact.Bq()) 
                            && contact.Br()))
                {
                    this.Primary = string.Empty;
                }
                else
                {
                    this.Primary = string.Empty;
                    if ((contact.Bp() == false))
                    {
                        this.Primary = (this.Primary + (global::App.Resources.StringTable.aFk() + (contact.u + global::App.Resources.StringTable.LocalText487())));
                    }

                    if ((contact.Bq() == false))
                    {
                        this.Primary = (this.Primary + (global::App.Resources.StringTable.aFL() + (contact.V + global::App.Resources.StringTable.LocalText487())));
                    }

                    if ((contact.Br() == false))
                    {
                        this.Primary = (this.Primary + (global::App.Resources.StringTable.aFl() + (contact.v + global::App.Resources.StringTable.LocalText487())));
                    }

                    // Trailing commas and spaces left by the last separator are removed.
                    this.Primary = this.Primary.TrimEnd(new char[] {
                                ',',
                                ' '});
                }

            }

        }
    }
}
